namespace App.Uploads
{
    /// <summary>
    /// DigitalOcean Spaces client (TransferController provider 8): the S3-compatible client with
    /// DigitalOcean's provider code 1.
    /// </summary>
    internal sealed class DigitalOceanClient : S3CompatibleClient<RequestOptions, ListEntry, ResponseContext>
    {
        public DigitalOceanClient(object owner, object context) : base(owner, context, 1)
        {
        }
    }
}
