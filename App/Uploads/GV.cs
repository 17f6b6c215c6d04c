namespace App.Uploads
{
    /// <summary>
    /// DigitalOcean Spaces client (TransferController provider 8): the S3-compatible client with
    /// DigitalOcean's provider code 1.
    /// </summary>
    internal sealed class GV : S3CompatibleClient<RequestOptions, ListEntry, ResponseContext>
    {
        public GV(object owner, object context) : base(owner, context, 1)
        {
        }
    }
}
