namespace App.Uploads
{
    /// <summary>
    /// DigitalOcean Spaces client (TransferController provider 8): the S3-compatible client with
    /// DigitalOcean's provider code 1.
    /// </summary>
    internal sealed class GV : StorageClientBase<RequestOptions, ListEntry, ResponseContext>
    {
        private EntryList objectListing = new EntryList();
        private EntryList composeObjects = new EntryList();
        private EntryList defaultObjects = new EntryList();

        public GV(object owner, object context) : base(owner, context, 1)
        {
        }

        protected internal override RequestOptions CreateObjectInfo()
        {
            return new RequestOptions();
        }

        protected internal override ListEntry CreateObjectInfoFromListing()
        {
            return new ListEntry();
        }

        protected internal override ResponseContext CreatePartInfo()
        {
            return new ResponseContext();
        }

        protected internal override EntryList ObjectListing()
        {
            return objectListing;
        }

        protected internal override EntryList ComposeObjects()
        {
            return composeObjects;
        }

        protected internal override EntryList DefaultObjectList()
        {
            return defaultObjects;
        }

        public override void FirePartList(int partNumber, string objectName, string etag, long size, string lastModified, string uploadId, string data)
        {
        }
    }
}
