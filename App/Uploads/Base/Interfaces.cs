/*
 * Declares sets of callbacks. Code holding one of these interfaces uses them to pass events to
 * whatever class implements it, and none of the types has a body, so every call goes straight to
 * the implementer. Each method returns void. A value can come back to the caller only through a
 * bool[] parameter: arrays are references, so anything the implementer stores in one is visible to
 * the caller after the call returns. Many signatures repeat across interfaces with the same
 * parameter types, so a class implementing several interfaces can satisfy each repeated member
 * with one public method.
 */
using System;

namespace App.Uploads
{
    /// <summary>Event sink of a client's owner.</summary>
    internal interface IApiParameters
    {
        /// <summary>
        /// Every member here except FireHeader has a member in ITransferEvents with the same
        /// parameter types, so one implementation can serve both interfaces. If a type changes in
        /// one interface, the other must change with it, or the shared implementation breaks.
        /// </summary>
        void FireEndTransfer(int direction);
        void FireError(int errorCode, string description);
        void FireHeader(string field, string value);
        void FireLog(int logLevel, string message, string logType);
        void FireProgress(int direction, long bytesTransferred, long totalBytes, int percentDone);
        void FireStartTransfer(int direction);
        void FireTransfer(int direction, long bytesTransferred, int percentDone, byte[] text);
    }

    /// <summary>Event sink of a client's owner.</summary>
    internal interface ITransferEvents
    {
        void FireDirList(string fileName, bool isDir, long fileSize, string fileTime);
        void FireEndTransfer(int direction);
        void FireError(int code, string description);
        void FireLog(int level, string message, string type);
        void FireProgress(int direction, long bytesTransferred, long totalBytes, int percentDone);
        /// <summary>
        /// Because the method returns void, accept is the only way it can hand a decision back. The
        /// implementer writes into the array, and the caller sees that value once the call returns.
        /// </summary>
        void FireSSLServerAuthentication(byte[] certEncoded, string certSubject, string certIssuer, string status, bool[] accept);
        void FireSSLStatus(string message);
        void FireStartTransfer(int direction);
        void FireTransfer(int direction, long bytesTransferred, int percentDone, byte[] text);
    }

    /// <summary>Event sink of a client's owner.</summary>
    internal interface IBlobListener
    {
        /// <summary>
        /// This takes twelve positional parameters, and several strings sit side by side
        /// (contentType, creationTime, modifiedDate, etag). A call with two of them swapped still
        /// compiles, so callers and implementers must keep to this exact order.
        /// </summary>
        void FireBlobList(string name, string container, int blobType, string snapshotId, long contentLength, string contentType, string creationTime, string modifiedDate, string etag, bool deleted, bool leased, int leaseState);
        void FireBlockList(string id, int blockType, int size);
        void FireContainerList(string name, string etag, string modifiedDate, bool leased, int publicAccess);
        /// <summary>
        /// The int, int, bool[] shape matches FireFragmentComplete in IDriveEventListener,
        /// IDropboxEvents, IFileEventSink, ILinodeListener, IStorageListener, IUploadListener and
        /// IOneDrive. A class implementing several of these interfaces can serve them all with one
        /// public method.
        /// </summary>
        void FireFragmentComplete(int fragment, int fragmentCount, bool[] cancel);
        void FireMetadataList(string container, string blob, string snapshotId, string name, string value);
        void FirePrefixList(string value);
    }

    /// <summary>Event sink of a client's owner.</summary>
    internal interface IDriveEventListener
    {
        void FireChangeList(string fileId, string driveId, bool removed, string time, int changeType);
        void FireFragmentComplete(int p1, int p2, bool[] p3);
        void FirePermissionList(string id, int role, int permissionType, string emailAddress, string domain, bool allowFileDiscovery);
        /// <summary>
        /// createdTime and modifiedTime arrive as strings rather than parsed values, while size
        /// arrives as a long.
        /// </summary>
        void FireResourceList(string id, string name, string ownerName, string description, int itemType, string ownerEmail, string createdTime, string modifiedTime, long size, bool trashed);
        void FireSharedDriveList(string id, string name, string createdTime, bool hidden, int capabilities, int restrictions);
    }

    /// <summary>Event sink of a client's owner.</summary>
    internal interface IDropboxEvents
    {
        void FireFragmentComplete(int iUploadID, int iPercentDone, bool[] bCancel);
        void FireResourceList(string sPath, string sName, string sID, int iResourceType, string sOwningUser, long lSize, int iSharingPermissions, string sSharedFolder, string sParentSharedFolder, bool bReadOnly);
        void FireSharedLinkList(string sType, string sID, string sName, string sPath, int iVisbility, int iExpires, string sURL);
    }

    /// <summary>Event sink of a client's owner.</summary>
    internal interface IFileEventSink
    {
        void FireAppKeyList(string applicationKeyId, string accountId, string capabilities, string action, string applicationKey, long expirationTime);
        void FireBucketList(string bucketId, string bucketName, string bucketType, long revision);
        /// <summary>
        /// This mixes long timestamps (uploadTimestamp, timeCreated) with the md5 and sha1 strings.
        /// The two hash strings are adjacent, so arguments must follow this declared order to land
        /// in the right place.
        /// </summary>
        void FireFileList(string bucketId, string fileName, string contentType, long uploadTimestamp, string fileId, long contentLength, long timeCreated, string md5, string sha1);
        void FireFragmentComplete(int index, int count, bool[] restart);
        void FireMetadataList(string fileId, string fileName, string key, string value);
        void FirePartList(int partNumber, string sha1, long uploadTimestamp, long size, string md5);
    }

    /// <summary>Event sink of a client's owner.</summary>
    internal interface ILinodeListener
    {
        /// <summary>
        /// Each member here has the same signature as its counterpart in IStorageListener, so a
        /// single class can implement both interfaces with one method per pair.
        /// </summary>
        void FireFragmentComplete(int p1, int p2, bool[] p3);
        void FirePartList(int partNumber, string objectName, string etag, long size, string lastModified, string uploadId, string data);
    }

    /// <summary>Event sink of a client's owner.</summary>
    internal interface IStorageListener
    {
        void FireFragmentComplete(int p1, int p2, bool[] p3);
        void FirePartList(int partNumber, string objectName, string etag, long size, string lastModified, string uploadId, string data);
    }

    /// <summary>Event sink of a client's owner.</summary>
    internal interface IUploadListener
    {
        void FireFragmentComplete(int fragment, int fragmentCount, bool[] interrupt);
        void FirePartList(int partNumber, string eTag, string lastModified, long size, string checksum, string ownerId, string ownerName);
    }

    /// <summary>Event sink of a client's owner.</summary>
    internal interface IOneDrive
    {
        void FireDriveList(string id, string name, string description, int driveType, string ownerId, string ownerName);
        void FireFragmentComplete(int p1, int p2, bool[] p3);
        void FireResourceList(string id, string name, string path, string description, int resourceType, string modifiedTime, string mimeType, long size, string eTag, bool deleted);
    }

    /// <summary>Event sink of a client's owner.</summary>
    internal interface IResourceListener
    {
        /// <summary>
        /// modifiedTime and accessTime are longs here, unlike the string times passed by
        /// ITransferEvents.FireDirList or IOneDrive.FireResourceList.
        /// </summary>
        void FireResourceList(string name, string path, int resourceType, long size, long modifiedTime, long accessTime, string owner, string group, string permission, int replication);
    }

    /// <summary>Event sink of a client's owner.</summary>
    internal interface BucketListener
    {
        void FireBucketList(string p1, string p2, string p3, string p4);
        void FireMetadataList(string p1, string p2);
        void FireObjectList(string bucket, string key, long p1, string p2, string p3, string p4, string p5, string p6, bool p7, bool p8);
        void FirePrefixList(string p1);
    }

    /// <summary>Event sink of a client's owner.</summary>
    internal interface GlacierEventListener
    {
        /// <summary>
        /// This takes fifteen positional parameters, with runs of adjacent strings such as
        /// completionDate, creationDate, description and jobId. A swapped pair compiles silently,
        /// so callers and implementers must follow this order exactly.
        /// </summary>
        void FireJobList(int action, string archiveId, long archiveSize, string archiveTreeHash, bool completed, string completionDate, string creationDate, string description, string jobId, string retrievalByteRange, string treeHash, int statusCode, string statusMessage, string vaultArn, long inventorySize);
        void FireMultipartUploadList(string description, string uploadId, string vaultArn, string creationDate, int partSizeMb);
        void FirePartList(string creationDate, string uploadId, string treeHash, long length, long start, string vaultArn, string description);
        void FireVaultList(string vaultArn, string vaultName, string creationDate, string lastInventoryDate, int archiveCount, long size);
    }

    /// <summary>Marker of the transfer clients.</summary>
    internal interface IFileTransferClient
    {
    }
}
