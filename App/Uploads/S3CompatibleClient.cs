namespace App.Uploads
{
    /// <summary>
    /// The S3-compatible client with a provider code and its callers' record types, and no config
    /// or events of its own: the common body of the DigitalOcean (DigitalOceanClient) and Wasabi (WasabiClient) clients.
    /// </summary>
    internal abstract class S3CompatibleClient<TBucket, TEntry, TPart> : StorageClientBase<TBucket, TEntry, TPart>
        where TBucket : RequestOptions, new()
        where TEntry : ListEntry, new()
        where TPart : ResponseContext, new()
    {
        private EntryList objectListing = new EntryList();
        private EntryList composeObjects = new EntryList();
        private EntryList defaultObjects = new EntryList();

        protected S3CompatibleClient(object owner, object context, int provider) : base(owner, context, provider)
        {
        }

        protected internal override TBucket CreateObjectInfo()
        {
            return new TBucket();
        }

        protected internal override TEntry CreateObjectInfoFromListing()
        {
            return new TEntry();
        }

        protected internal override TPart CreatePartInfo()
        {
            return new TPart();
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
