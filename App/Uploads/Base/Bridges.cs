/*
 * Routes the callbacks of each cloud storage client to one TransferController. ProviderBridge
 * passes transfer, progress, log, error and SSL callbacks to the controller unchanged, and turns
 * listing callbacks into AddDirListItem calls. ObjectStoreBridge maps S3-style object, prefix and
 * bucket listings. Each sealed subclass either supplies the listing prefix from its own client or
 * filters its own client's listings. A bridge is built with the controller, and SetClient must run
 * before any listing callback reaches a bridge that reads its client, because those callbacks
 * dereference the stored client. Callbacks a bridge has no use for have empty bodies.
 */
using System;

namespace App.Uploads
{
    /// <summary>
    /// Owner of a provider client on behalf of a TransferController: passes the client's transfer,
    /// log and error events on to the controller, and its listing events as directory entries.
    /// </summary>
    internal abstract class ProviderBridge : IApiParameters, ISslEventSink
    {
        /// <summary>The controller the events go to.</summary>
        protected readonly TransferController controller;

        /// <summary>
        /// The controller is fixed at construction, and every forwarding method below writes to it.
        /// </summary>
        protected ProviderBridge(TransferController controller) { this.controller = controller; }

        /// <summary>
        /// Each transfer callback passes its arguments straight to the matching controller method,
        /// in the same order, with no filtering or translation.
        /// </summary>
        public void FireEndTransfer(int direction) { controller.NotifyEndTransfer(direction); }
        public void FireError(int errorCode, string description) { controller.NotifyError(errorCode, description); }
        /// <summary>
        /// Header callbacks satisfy the interface but are dropped, so response headers never reach
        /// the controller through this bridge.
        /// </summary>
        public void FireHeader(string field, string value) { }
        public void FireLog(int logLevel, string message, string logType) { controller.NotifyLog(logLevel, message, logType); }
        public void FireProgress(int direction, long bytesTransferred, long totalBytes, int percentDone) { controller.NotifyProgress(direction, bytesTransferred, totalBytes, percentDone); }
        public void FireStartTransfer(int direction) { controller.NotifyStartTransfer(direction); }
        public void FireTransfer(int direction, long bytesTransferred, int percentDone, byte[] text) { controller.NotifyTransfer(direction, bytesTransferred, percentDone, text); }

        /// <summary>
        /// The accept array is passed on as the same array object, so whatever the controller
        /// writes into it is what the client reads once the callback returns.
        /// </summary>
        public void FireSSLServerAuthentication(byte[] certEncoded, string certSubject, string certIssuer, string status, bool[] accept) { controller.NotifySslServerAuthentication(certEncoded, certSubject, certIssuer, status, accept); }
        public void FireSSLStatus(string message) { controller.NotifySslStatus(message); }

        /// <summary>
        /// Fragment completions are dropped and cancel is left untouched, so this bridge never asks
        /// to cancel a fragmented transfer.
        /// </summary>
        public void FireFragmentComplete(int fragment, int fragmentCount, bool[] cancel) { }

        /// <summary>
        /// Adds an entry named relative to the listed prefix; the prefix's own marker is skipped
        /// and a name ending in "/" is a folder.
        /// </summary>
        protected void AddRelative(string fullName, string prefix, bool isDir, long size, string time, string id)
        {
            // A null name is treated as empty, and the length check below then discards it.
            string name = fullName ?? "";
            // The prefix is stripped only when the name really starts with it, compared ordinally;
            // with prefix "docs/", the key "docs/a.txt" gives "a.txt", while "other/a.txt" is kept
            // whole.
            if (!string.IsNullOrEmpty(prefix) && name.StartsWith(prefix, StringComparison.Ordinal)) name = name.Substring(prefix.Length);
            // A trailing slash marks a folder even when the caller passed isDir false; "docs/sub/"
            // under prefix "docs/" becomes the folder "sub". TrimEnd removes every trailing slash,
            // so "sub//" also gives "sub".
            if (name.EndsWith("/")) { isDir = true; name = name.TrimEnd('/'); }
            // The marker of the listed prefix itself ("docs/" under prefix "docs/") shrinks to an
            // empty name here and is not listed.
            if (name.Length == 0) return;
            controller.AddDirListItem(name, isDir, size, time, id);
        }
    }

    /// <summary>Bridge of the S3-compatible clients: objects, folders (common prefixes) and buckets.</summary>
    internal abstract class ObjectStoreBridge : ProviderBridge, BucketListener
    {
        protected ObjectStoreBridge(TransferController controller) : base(controller) { }

        /// <summary>The prefix being listed.</summary>
        protected abstract string ListPrefix();

        /// <summary>
        /// Buckets are always listed as folders with size 0 and an empty id; the creation date
        /// fills the time, and the owner values are dropped.
        /// </summary>
        public void FireBucketList(string name, string creationDate, string ownerName, string ownerId) { controller.AddDirListItem(name, true, 0, creationDate, ""); }
        public void FireMetadataList(string name, string value) { }
        /// <summary>
        /// Objects go through AddRelative as files with the last-modified time and an empty id; a
        /// key ending in "/" still becomes a folder there. ListPrefix is called for every object,
        /// so the client must already be set.
        /// </summary>
        public void FireObjectList(string bucket, string key, long size, string lastModified, string storageClass, string owner, string objectKey, string versionId, bool isLatest, bool deleteMarker) { AddRelative(key, ListPrefix(), false, size, lastModified, ""); }
        /// <summary>
        /// Common prefixes arrive as full paths and are listed as folders, trimmed against the same
        /// prefix as objects.
        /// </summary>
        public void FirePrefixList(string prefix) { AddRelative(prefix, ListPrefix(), true, 0, "", ""); }
        /// <summary>
        /// Part listings are ignored.
        /// </summary>
        public void FirePartList(int partNumber, string a, string b, long size, string c, string d, string e) { }
    }

    /// <summary>Bridge of Amazon S3.</summary>
    internal sealed class S3Bridge : ObjectStoreBridge, IUploadListener
    {
        private PartUploadHandler client;
        public S3Bridge(TransferController controller) : base(controller) { }
        public void SetClient(PartUploadHandler value) { client = value; }
        /// <summary>
        /// The prefix is read from the client's GetMaxObjects value, so SetClient must have run
        /// before the first listing callback.
        /// </summary>
        protected override string ListPrefix() { return client.GetMaxObjects(); }
    }

    /// <summary>Bridge of DigitalOcean Spaces.</summary>
    internal sealed class DigitalOceanBridge : ObjectStoreBridge
    {
        private DigitalOceanClient client;
        public DigitalOceanBridge(TransferController controller) : base(controller) { }
        public void SetClient(DigitalOceanClient value) { client = value; }
        /// <summary>
        /// Same prefix source as the S3 bridge, read from this bridge's own client type.
        /// </summary>
        protected override string ListPrefix() { return client.GetMaxObjects(); }
    }

    /// <summary>Bridge of Wasabi.</summary>
    internal sealed class WasabiBridge : ObjectStoreBridge
    {
        private WasabiClient client;
        public WasabiBridge(TransferController controller) : base(controller) { }
        public void SetClient(WasabiClient value) { client = value; }
        /// <summary>
        /// Same prefix source as the S3 bridge, read from this bridge's own client type.
        /// </summary>
        protected override string ListPrefix() { return client.GetMaxObjects(); }
    }

    /// <summary>Bridge of Google Cloud Storage.</summary>
    internal sealed class GoogleStorageBridge : ObjectStoreBridge
    {
        private GoogleStorageClient client;
        public GoogleStorageBridge(TransferController controller) : base(controller) { }
        public void SetClient(GoogleStorageClient value) { client = value; }
        /// <summary>
        /// Same prefix source as the S3 bridge, read from this bridge's own client type.
        /// </summary>
        protected override string ListPrefix() { return client.GetMaxObjects(); }
    }

    /// <summary>Bridge of IBM Cloud Object Storage.</summary>
    internal sealed class IbmBridge : ObjectStoreBridge, IStorageListener
    {
        private IbmStorageClient client;
        public IbmBridge(TransferController controller) : base(controller) { }
        public void SetClient(IbmStorageClient value) { client = value; }
        /// <summary>
        /// Same prefix source as the S3 bridge, read from this bridge's own client type.
        /// </summary>
        protected override string ListPrefix() { return client.GetMaxObjects(); }
    }

    /// <summary>Bridge of Linode Object Storage.</summary>
    internal sealed class LinodeBridge : ObjectStoreBridge, ILinodeListener
    {
        private LinodeStorageClient client;
        public LinodeBridge(TransferController controller) : base(controller) { }
        public void SetClient(LinodeStorageClient value) { client = value; }
        /// <summary>
        /// Same prefix source as the S3 bridge, read from this bridge's own client type.
        /// </summary>
        protected override string ListPrefix() { return client.GetMaxObjects(); }
    }

    /// <summary>Bridge of Azure Blob storage; listings made while the adapter is busy are its own.</summary>
    internal sealed class AzureBlobBridge : ProviderBridge, IBlobListener
    {
        private AzureBlobStore client;
        public AzureBlobBridge(TransferController controller) : base(controller) { }
        public void SetClient(AzureBlobStore value) { client = value; }

        public void FireBlobList(string name, string container, int blobType, string snapshotId, long contentLength, string contentType, string creationTime, string modifiedDate, string etag, bool deleted, bool leased, int leaseState)
        {
            // Blobs are listed only while the store is not busy, so listings the store runs for
            // its own work stay out of the controller. Names are trimmed by the store's current
            // prefix.
            if (!client.IsBusy) AddRelative(name, client.GetPrefix(), false, contentLength, modifiedDate, "");
        }
        /// <summary>
        /// The same busy check applies here; virtual directories are listed as folders.
        /// </summary>
        public void FirePrefixList(string value) { if (!client.IsBusy) AddRelative(value, client.GetPrefix(), true, 0, "", ""); }
        /// <summary>
        /// Containers are listed as folders without any prefix trimming.
        /// </summary>
        public void FireContainerList(string name, string etag, string modifiedDate, bool leased, int publicAccess) { if (!client.IsBusy) controller.AddDirListItem(name, true, 0, modifiedDate, ""); }
        /// <summary>
        /// Block and metadata listings are dropped.
        /// </summary>
        public void FireBlockList(string id, int blockType, int size) { }
        public void FireMetadataList(string container, string blob, string snapshotId, string name, string value) { }
    }

    /// <summary>Bridge of Azure Files; listings made while the adapter works are its own.</summary>
    internal sealed class AzureFilesBridge : ProviderBridge, IFileStoreListener
    {
        private AzureFileStore client;
        public AzureFilesBridge(TransferController controller) : base(controller) { }
        public void SetClient(AzureFileStore value) { client = value; }
        /// <summary>
        /// Names go to the controller as given, with no prefix trimming. The directory flag comes
        /// from the store, and entries are skipped while the store is working.
        /// </summary>
        public void FireFileList(string name, bool isDirectory, long size, string lastModified) { if (!client.IsWorking) controller.AddDirListItem(name, isDirectory, size, lastModified, ""); }
    }

    /// <summary>Bridge of Backblaze B2; bucket-id lookups inside a listing are skipped.</summary>
    internal sealed class B2Bridge : ProviderBridge, IFileEventSink
    {
        private BucketStore client;
        public B2Bridge(TransferController controller) : base(controller) { }
        public void SetClient(BucketStore value) { client = value; }

        // B2Client passes (id, name, bucket id, length, type, upload time, ...) in that order (B2Client.ParseFiles).
        public void FireFileList(string fileId, string fileName, string bucketId, long contentLength, string contentType, long uploadTimestamp, long timeCreated, string action, string sha1)
        {
            // The B2 file id becomes the entry id. The upload timestamp is formatted by the client
            // before listing, and names are trimmed by the client's name prefix.
            if (!client.IsTransferring) AddRelative(fileName, client.GetNamePrefix(), false, contentLength, client.FormatTimestamp(uploadTimestamp), fileId);
        }
        /// <summary>
        /// Buckets become folders whose id is the bucket id, with no time.
        /// </summary>
        public void FireBucketList(string bucketId, string bucketName, string bucketType, long revision) { if (!client.IsTransferring) controller.AddDirListItem(bucketName, true, 0, "", bucketId); }
        /// <summary>
        /// Application key, metadata and part listings are dropped.
        /// </summary>
        public void FireAppKeyList(string applicationKeyId, string accountId, string capabilities, string action, string applicationKey, long expirationTime) { }
        public void FireMetadataList(string fileId, string fileName, string key, string value) { }
        public void FirePartList(int partNumber, string sha1, long uploadTimestamp, long size, string md5) { }
    }

    /// <summary>Bridge of Box.</summary>
    internal sealed class BoxBridge : ProviderBridge, IBoxListener
    {
        public BoxBridge(TransferController controller) : base(controller) { }
        /// <summary>
        /// The client is not kept, because item callbacks carry everything this bridge passes on.
        /// </summary>
        public void SetClient(BoxClient value) { }
        /// <summary>
        /// The provider's item id becomes the entry id.
        /// </summary>
        public void FireItemList(string id, string name, bool isFolder, long size, string modifiedAt) { controller.AddDirListItem(name, isFolder, size, modifiedAt, id); }
    }

    /// <summary>Bridge of Dropbox.</summary>
    internal sealed class DropboxBridge : ProviderBridge, IDropboxEvents
    {
        public DropboxBridge(TransferController controller) : base(controller) { }
        public void SetClient(DropboxAdapter value) { }
        public void FireResourceList(string path, string name, string id, int resourceType, string owningUser, long size, int sharingPermissions, string sharedFolder, string parentSharedFolder, bool readOnly)
        {
            // Only resourceType 1 counts as a folder; every other type is listed as a file, with
            // no time.
            controller.AddDirListItem(name, resourceType == 1, size, "", id);
        }
        public void FireSharedLinkList(string type, string id, string name, string path, int visibility, int expires, string url) { }
    }

    /// <summary>Bridge of Google Drive: the fifth value is the item's normalized file name.</summary>
    internal sealed class GoogleDriveBridge : ProviderBridge, IDriveEventListener
    {
        private RemotePathResolver client;
        public GoogleDriveBridge(TransferController controller) : base(controller) { }
        public void SetClient(RemotePathResolver value) { client = value; }

        public void FireResourceList(string id, string name, string ownerName, string description, int itemType, string ownerEmail, string createdTime, string modifiedTime, long size, bool trashed)
        {
            // While the resolver is resolving a path, the listing callbacks belong to it and are
            // not shown.
            if (client.Resolving) return;
            EntryList items = client.GetResourceItems();
            // last is the index of the newest item in the resolver's list, or -1 when the list is
            // empty.
            int last = items.Count() - 1;
            string normalized = name;
            // The normalized name is looked up only when the newest item is the one this callback
            // reports. For example, with three items and a matching id, NormalizedFileName[2] is
            // read; otherwise the raw name is used.
            if (last >= 0 && ((RemoteItem)items.Get(last)).GetId() == id)
                normalized = client.GetAttributeValue(new ConfigProperty("NormalizedFileName[" + last + "]"));
            // The normalized name goes in the id argument, while the displayed name stays the raw
            // one.
            controller.AddDirListItem(name, itemType == 1, size, modifiedTime, normalized);
        }
        /// <summary>
        /// Change, permission and shared-drive listings are dropped.
        /// </summary>
        public void FireChangeList(string fileId, string driveId, bool removed, string time, int changeType) { }
        public void FirePermissionList(string id, int role, int permissionType, string emailAddress, string domain, bool allowFileDiscovery) { }
        public void FireSharedDriveList(string id, string name, string createdTime, bool hidden, int capabilities, int restrictions) { }
    }

    /// <summary>Bridge of HDFS.</summary>
    internal sealed class HdfsBridge : ProviderBridge, IResourceListener
    {
        private HdfsSyncClient client;
        public HdfsBridge(TransferController controller) : base(controller) { }
        public void SetClient(HdfsSyncClient value) { client = value; }

        public void FireResourceList(string name, string path, int resourceType, long size, long modifiedTime, long accessTime, string owner, string group, string permission, int replication)
        {
            // The modified time arrives as a number and is formatted by the client; type 1 is a
            // folder, and no id is passed.
            controller.AddDirListItem(name, resourceType == 1, size, client.FormatTimestamp(modifiedTime), "");
        }
    }

    /// <summary>Bridge of OneDrive.</summary>
    internal sealed class OneDriveBridge : ProviderBridge, IOneDrive
    {
        public OneDriveBridge(TransferController controller) : base(controller) { }
        /// <summary>
        /// The client is not kept; resource callbacks carry everything needed.
        /// </summary>
        public void SetClient(SessionCommand value) { }
        public void FireResourceList(string id, string name, string path, string description, int resourceType, string modifiedTime, string mimeType, long size, string eTag, bool deleted)
        {
            // Type 1 is a folder, and the OneDrive id becomes the entry id.
            controller.AddDirListItem(name, resourceType == 1, size, modifiedTime, id);
        }
        /// <summary>
        /// Drive listings are dropped.
        /// </summary>
        public void FireDriveList(string id, string name, string description, int driveType, string ownerId, string ownerName) { }
    }
}
