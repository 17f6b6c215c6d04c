namespace App.Uploads
{
    /// <summary>
    /// Request options of the Wasabi client.
    /// </summary>
    internal class WasabiRequestOptions : RequestOptions
    {
    }

    /// <summary>
    /// Listing entry of the Wasabi client.
    /// </summary>
    internal class WasabiListEntry : ListEntry
    {
    }

    /// <summary>
    /// Part record of the Wasabi client.
    /// </summary>
    internal class WasabiPart : ResponseContext
    {
    }

    /// <summary>
    /// Wasabi client (TransferController provider 7): the S3-compatible client with Wasabi's
    /// provider code 3, plus Wasabi's own rename.
    /// </summary>
    internal sealed class WasabiClient : S3CompatibleClient<WasabiRequestOptions, WasabiListEntry, WasabiPart>
    {
        public WasabiClient(object owner, object context) : base(owner, context, 3)
        {
        }

        /// <summary>
        /// Renames the object key of the current bucket to newName in the same folder: Wasabi's
        /// MOVE request with the new key in its Destination header.
        /// </summary>
        public void RenameObject(string key, string newName)
        {
            RequireBucket();
            TextBuilder url = new TextBuilder();
            BuildObjectUrl(GetBucketName(), key, url);
            AddFormField("Destination", key.Substring(0, key.LastIndexOf('/') + 1) + newName);
            SendText(url.GetString(), 8, "");
        }
    }
}
