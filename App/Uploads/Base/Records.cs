/*
 * Defines plain mutable record classes in App.Uploads that keep values in private fields behind
 * Get, Is and Set methods rather than C# properties. Every string setter shown turns a null
 * argument into an empty string, while int, long and bool setters store the value exactly as
 * given, with no range or sign check. Some classes add a Clear method that writes back the field
 * initializer values, a Reset that only forwards to Clear, a CopyFrom that copies each declared
 * field from another instance, or a Clone built on MemberwiseClone. The classes share no state and
 * need no call order beyond setting a value before reading it; RequestContext and ConfigSection
 * inherit all their members from ListEntry and RequestOptions and add none.
 */
using System;
using System.Collections.Generic;

namespace App.Uploads
{
    /// <summary>Record RemoteItem.</summary>
    internal partial class RemoteItem
    {
        /// <summary>
        /// RemoteItem keeps item values as strings, flags, one int code and a long size; its times
        /// stay as text and are never parsed by these accessors, so ordering two items by
        /// _CreatedTime or _ModifiedTime means parsing the strings first. This flag starts false
        /// and is read through IsCopyRequiresWriterPermission or its Get alias.
        /// </summary>
        private bool _CopyRequiresWriterPermission = false;
        /// <summary>
        /// Holds whatever text SetCreatedTime received, or an empty string if it received null, so
        /// an unset time reads as an empty string rather than null.
        /// </summary>
        private string _CreatedTime = "";
        /// <summary>
        /// SetDescription(null) stores an empty string, so GetDescription returns an empty string
        /// both before any set and after a null set; the two cases cannot be told apart.
        /// </summary>
        private string _Description = "";
        private string _IconLink = "";
        /// <summary>
        /// Empty until SetId runs; because the setter maps null to an empty string, code that tests
        /// for a missing id should check for an empty string rather than for null.
        /// </summary>
        private string _Id = "";
        /// <summary>
        /// A raw int code with no mapping in this class; SetItemType stores any int, negatives
        /// included, and 0 is both the starting value and an ordinary storable value.
        /// </summary>
        private int _ItemType = 0;
        /// <summary>
        /// Stored verbatim; SetMimeType neither lowercases nor checks the text, so two values that
        /// differ only in case stay different.
        /// </summary>
        private string _MimeType = "";
        private string _ModifiedTime = "";
        /// <summary>
        /// SetName does no trimming or path handling, so a value with leading spaces or separator
        /// characters is returned exactly as given.
        /// </summary>
        private string _Name = "";
        /// <summary>
        /// Owner e-mail text is kept as given; no format check runs in SetOwnerEmail, and null
        /// becomes an empty string.
        /// </summary>
        private string _OwnerEmail = "";
        private string _OwnerName = "";
        /// <summary>
        /// A single string, not a collection: whatever joined form the caller passes to SetParents
        /// is stored as one value, with no splitting or joining here.
        /// </summary>
        private string _Parents = "";
        /// <summary>
        /// A 64-bit count, so sizes above 2,147,483,647 fit; SetSize does no sign check, so passing
        /// -1 stores -1 and GetSize returns -1.
        /// </summary>
        private long _Size = 0;
        /// <summary>
        /// Starts false; IsStarred returns the stored flag directly with no dependence on any other
        /// field.
        /// </summary>
        private bool _Starred = false;
        /// <summary>
        /// Independent of every other field: setting it true does not clear _Starred or change
        /// _ParentsId-like values such as _Parents.
        /// </summary>
        private bool _Trashed = false;
        /// <summary>
        /// Stored as given; no link is kept between this value and _Parents or _Id, so callers keep
        /// them consistent.
        /// </summary>
        private string _DriveId = "";
        private string _FullFileExtension = "";
        /// <summary>
        /// Stored as given text; SetMd5Checksum does not compute the checksum or compare it with
        /// _Size or any content.
        /// </summary>
        private string _Md5Checksum = "";
        private string _OriginalFilename = "";
        private bool _ViewedByMe = false;
        /// <summary>
        /// Stored verbatim; SetWebViewLink performs no link syntax check, and null becomes an empty
        /// string.
        /// </summary>
        private string _WebViewLink = "";

        /// <summary>CopyRequiresWriterPermission.</summary>
        public bool IsCopyRequiresWriterPermission() { return _CopyRequiresWriterPermission; }
        /// <summary>
        /// Alias that forwards to IsCopyRequiresWriterPermission, so both names read the same field
        /// and return the same value at every call.
        /// </summary>
        public bool GetCopyRequiresWriterPermission() { return IsCopyRequiresWriterPermission(); }

        /// <summary>Sets CopyRequiresWriterPermission.</summary>
        public void SetCopyRequiresWriterPermission(bool value) { _CopyRequiresWriterPermission = value; }

        /// <summary>CreatedTime.</summary>
        public string GetCreatedTime() { return _CreatedTime; }

        /// <summary>Sets CreatedTime.</summary>
        public void SetCreatedTime(string value) { _CreatedTime = value ?? ""; }

        /// <summary>Description.</summary>
        public string GetDescription() { return _Description; }

        /// <summary>Sets Description.</summary>
        public void SetDescription(string value) { _Description = value ?? ""; }

        /// <summary>IconLink.</summary>
        public string GetIconLink() { return _IconLink; }

        /// <summary>Sets IconLink.</summary>
        public void SetIconLink(string value) { _IconLink = value ?? ""; }

        /// <summary>Id.</summary>
        public string GetId() { return _Id; }

        /// <summary>Sets Id.</summary>
        public void SetId(string value) { _Id = value ?? ""; }

        /// <summary>ItemType.</summary>
        public int GetItemType() { return _ItemType; }

        /// <summary>Sets ItemType.</summary>
        public void SetItemType(int value) { _ItemType = value; }

        /// <summary>MimeType.</summary>
        public string GetMimeType() { return _MimeType; }

        /// <summary>Sets MimeType.</summary>
        public void SetMimeType(string value) { _MimeType = value ?? ""; }

        /// <summary>ModifiedTime.</summary>
        public string GetModifiedTime() { return _ModifiedTime; }

        /// <summary>Sets ModifiedTime.</summary>
        public void SetModifiedTime(string value) { _ModifiedTime = value ?? ""; }

        /// <summary>Name.</summary>
        public string GetName() { return _Name; }

        /// <summary>Sets Name.</summary>
        public void SetName(string value) { _Name = value ?? ""; }

        /// <summary>OwnerEmail.</summary>
        public string GetOwnerEmail() { return _OwnerEmail; }

        /// <summary>Sets OwnerEmail.</summary>
        public void SetOwnerEmail(string value) { _OwnerEmail = value ?? ""; }

        /// <summary>OwnerName.</summary>
        public string GetOwnerName() { return _OwnerName; }

        /// <summary>Sets OwnerName.</summary>
        public void SetOwnerName(string value) { _OwnerName = value ?? ""; }

        /// <summary>Parents.</summary>
        public string GetParents() { return _Parents; }

        /// <summary>Sets Parents.</summary>
        public void SetParents(string value) { _Parents = value ?? ""; }

        /// <summary>Size.</summary>
        public long GetSize() { return _Size; }

        /// <summary>Sets Size.</summary>
        public void SetSize(long value) { _Size = value; }

        /// <summary>Starred.</summary>
        public bool IsStarred() { return _Starred; }

        /// <summary>Sets Starred.</summary>
        public void SetStarred(bool value) { _Starred = value; }

        /// <summary>Trashed.</summary>
        public bool IsTrashed() { return _Trashed; }

        /// <summary>Sets Trashed.</summary>
        public void SetTrashed(bool value) { _Trashed = value; }

        /// <summary>DriveId.</summary>
        public string GetDriveId() { return _DriveId; }

        /// <summary>Sets DriveId.</summary>
        public void SetDriveId(string value) { _DriveId = value ?? ""; }

        /// <summary>Sets FullFileExtension.</summary>
        public void SetFullFileExtension(string value) { _FullFileExtension = value ?? ""; }

        /// <summary>Sets Md5Checksum.</summary>
        public void SetMd5Checksum(string value) { _Md5Checksum = value ?? ""; }

        /// <summary>Sets OriginalFilename.</summary>
        public void SetOriginalFilename(string value) { _OriginalFilename = value ?? ""; }

        /// <summary>Sets ViewedByMe.</summary>
        public void SetViewedByMe(bool value) { _ViewedByMe = value; }

        /// <summary>Sets WebViewLink.</summary>
        public void SetWebViewLink(string value) { _WebViewLink = value ?? ""; }
    }

    /// <summary>Record PermissionEntry.</summary>
    internal partial class PermissionEntry
    {
        /// <summary>
        /// PermissionEntry pairs one flag and three text values with three raw int codes
        /// (_Operation, _PermissionType, _Role); none of the codes is checked or translated by its
        /// setter, and each starts at 0.
        /// </summary>
        private bool _AllowFileDiscovery = false;
        /// <summary>
        /// Text is kept as given, without case folding, so two domains differing only in case stay
        /// distinct values.
        /// </summary>
        private string _Domain = "";
        /// <summary>
        /// SetEmailAddress stores any text, including an empty string, and turns null into an empty
        /// string; no address format check is made.
        /// </summary>
        private string _EmailAddress = "";
        /// <summary>
        /// Separate from _EmailAddress and _Domain; setting one leaves the others unchanged.
        /// </summary>
        private string _Id = "";
        /// <summary>
        /// A raw int stored as given; 0 is the starting value, so a never-set operation and one set
        /// to 0 read the same through GetOperation.
        /// </summary>
        private int _Operation = 0;
        /// <summary>
        /// Stored whole by SetPermissionType with no range check; negative values round-trip
        /// unchanged.
        /// </summary>
        private int _PermissionType = 0;
        /// <summary>
        /// Another raw int code; nothing here relates it to _PermissionType, so any combination of
        /// the two can be stored.
        /// </summary>
        private int _Role = 0;

        /// <summary>AllowFileDiscovery.</summary>
        public bool IsAllowFileDiscovery() { return _AllowFileDiscovery; }
        /// <summary>
        /// Forwards to IsAllowFileDiscovery, so both names read the same flag.
        /// </summary>
        public bool GetAllowFileDiscovery() { return IsAllowFileDiscovery(); }

        /// <summary>Sets AllowFileDiscovery.</summary>
        public void SetAllowFileDiscovery(bool value) { _AllowFileDiscovery = value; }

        /// <summary>Domain.</summary>
        public string GetDomain() { return _Domain; }

        /// <summary>Sets Domain.</summary>
        public void SetDomain(string value) { _Domain = value ?? ""; }

        /// <summary>EmailAddress.</summary>
        public string GetEmailAddress() { return _EmailAddress; }

        /// <summary>Sets EmailAddress.</summary>
        public void SetEmailAddress(string value) { _EmailAddress = value ?? ""; }

        /// <summary>Id.</summary>
        public string GetId() { return _Id; }

        /// <summary>Sets Id.</summary>
        public void SetId(string value) { _Id = value ?? ""; }

        /// <summary>Operation.</summary>
        public int GetOperation() { return _Operation; }

        /// <summary>Sets Operation.</summary>
        public void SetOperation(int value) { _Operation = value; }

        /// <summary>PermissionType.</summary>
        public int GetPermissionType() { return _PermissionType; }

        /// <summary>Sets PermissionType.</summary>
        public void SetPermissionType(int value) { _PermissionType = value; }

        /// <summary>Role.</summary>
        public int GetRole() { return _Role; }

        /// <summary>Sets Role.</summary>
        public void SetRole(int value) { _Role = value; }
    }

    /// <summary>Record ListingItem.</summary>
    internal partial class ListingItem
    {
        /// <summary>
        /// ListingItem is the largest record with a Clear method: twenty-five fields, each of which
        /// Clear writes back to the value its initializer gives here, so a cleared instance reads
        /// the same as a newly created one.
        /// </summary>
        private string _AccessTier = "";
        /// <summary>
        /// Held as text like _CreationTime, _ModifiedDate and _SoftDeleteTime; no parsing happens
        /// on set, so comparisons between these times need the caller to parse them.
        /// </summary>
        private string _AccessTierChangeTime = "";
        /// <summary>
        /// A flag kept separately from _AccessTier; setting the tier text does not change it, and
        /// the reverse holds too.
        /// </summary>
        private bool _AccessTierInferred = false;
        /// <summary>
        /// Stored verbatim; SetArchiveStatus(null) leaves an empty string.
        /// </summary>
        private string _ArchiveStatus = "";
        /// <summary>
        /// A raw int code stored as given by SetBlobType, starting at 0.
        /// </summary>
        private int _BlobType = 0;
        private string _CacheControl = "";
        /// <summary>
        /// The container name is kept as its own string beside _Name; joining the two into one path
        /// is left to callers.
        /// </summary>
        private string _Container = "";
        private string _ContentDisposition = "";
        private string _ContentEncoding = "";
        private string _ContentLanguage = "";
        /// <summary>
        /// A long, so lengths above 2,147,483,647 fit; no check ties this value to _ContentMD5 or
        /// to any content.
        /// </summary>
        private long _ContentLength = 0;
        /// <summary>
        /// Stored as given text; nothing in this class computes it or compares it against content.
        /// </summary>
        private string _ContentMD5 = "";
        private string _ContentType = "";
        private string _CreationTime = "";
        /// <summary>
        /// Stored verbatim, with any surrounding quotes the caller passes kept in place; SetETag
        /// does no trimming.
        /// </summary>
        private string _ETag = "";
        /// <summary>
        /// A raw int code, separate from the _Leased and _InfiniteLease flags; no setter keeps them
        /// in step.
        /// </summary>
        private int _LeaseState = 0;
        private string _ModifiedDate = "";
        private string _Name = "";
        /// <summary>
        /// An int count with no lower bound enforced; SetRetentionDaysLeft(-3) stores -3 and
        /// GetRetentionDaysLeft returns -3.
        /// </summary>
        private int _RetentionDaysLeft = 0;
        /// <summary>
        /// Stored as given text; an empty string is both the starting value and what a null set
        /// produces.
        /// </summary>
        private string _Snapshot = "";
        private string _SoftDeleteTime = "";
        /// <summary>
        /// _Deleted, _Leased and _InfiniteLease are independent flags; setting one never changes
        /// another or _LeaseState.
        /// </summary>
        private bool _Deleted = false;
        private bool _Leased = false;
        /// <summary>
        /// Reset to false by Clear along with every other field; SetInfiniteLease is the accessor
        /// that changes it.
        /// </summary>
        private bool _InfiniteLease = false;
        /// <summary>
        /// A 64-bit value stored as given by SetSequenceNumber and reset to 0 by Clear.
        /// </summary>
        private long _SequenceNumber = 0;

        /// <summary>AccessTier.</summary>
        public string GetAccessTier() { return _AccessTier; }

        /// <summary>Sets AccessTier.</summary>
        public void SetAccessTier(string value) { _AccessTier = value ?? ""; }

        /// <summary>AccessTierChangeTime.</summary>
        public string GetAccessTierChangeTime() { return _AccessTierChangeTime; }

        /// <summary>Sets AccessTierChangeTime.</summary>
        public void SetAccessTierChangeTime(string value) { _AccessTierChangeTime = value ?? ""; }

        /// <summary>AccessTierInferred.</summary>
        public bool IsAccessTierInferred() { return _AccessTierInferred; }
        /// <summary>
        /// Forwards to IsAccessTierInferred, so both names return the same flag.
        /// </summary>
        public bool GetAccessTierInferred() { return IsAccessTierInferred(); }

        /// <summary>Sets AccessTierInferred.</summary>
        public void SetAccessTierInferred(bool value) { _AccessTierInferred = value; }

        /// <summary>ArchiveStatus.</summary>
        public string GetArchiveStatus() { return _ArchiveStatus; }

        /// <summary>Sets ArchiveStatus.</summary>
        public void SetArchiveStatus(string value) { _ArchiveStatus = value ?? ""; }

        /// <summary>BlobType.</summary>
        public int GetBlobType() { return _BlobType; }

        /// <summary>Sets BlobType.</summary>
        public void SetBlobType(int value) { _BlobType = value; }

        /// <summary>CacheControl.</summary>
        public string GetCacheControl() { return _CacheControl; }

        /// <summary>Sets CacheControl.</summary>
        public void SetCacheControl(string value) { _CacheControl = value ?? ""; }

        /// <summary>Container.</summary>
        public string GetContainer() { return _Container; }

        /// <summary>Sets Container.</summary>
        public void SetContainer(string value) { _Container = value ?? ""; }

        /// <summary>ContentDisposition.</summary>
        public string GetContentDisposition() { return _ContentDisposition; }

        /// <summary>Sets ContentDisposition.</summary>
        public void SetContentDisposition(string value) { _ContentDisposition = value ?? ""; }

        /// <summary>ContentEncoding.</summary>
        public string GetContentEncoding() { return _ContentEncoding; }

        /// <summary>Sets ContentEncoding.</summary>
        public void SetContentEncoding(string value) { _ContentEncoding = value ?? ""; }

        /// <summary>ContentLanguage.</summary>
        public string GetContentLanguage() { return _ContentLanguage; }

        /// <summary>Sets ContentLanguage.</summary>
        public void SetContentLanguage(string value) { _ContentLanguage = value ?? ""; }

        /// <summary>ContentLength.</summary>
        public long GetContentLength() { return _ContentLength; }

        /// <summary>Sets ContentLength.</summary>
        public void SetContentLength(long value) { _ContentLength = value; }

        /// <summary>ContentMD5.</summary>
        public string GetContentMD5() { return _ContentMD5; }

        /// <summary>Sets ContentMD5.</summary>
        public void SetContentMD5(string value) { _ContentMD5 = value ?? ""; }

        /// <summary>ContentType.</summary>
        public string GetContentType() { return _ContentType; }

        /// <summary>Sets ContentType.</summary>
        public void SetContentType(string value) { _ContentType = value ?? ""; }

        /// <summary>CreationTime.</summary>
        public string GetCreationTime() { return _CreationTime; }

        /// <summary>Sets CreationTime.</summary>
        public void SetCreationTime(string value) { _CreationTime = value ?? ""; }

        /// <summary>ETag.</summary>
        public string GetETag() { return _ETag; }

        /// <summary>Sets ETag.</summary>
        public void SetETag(string value) { _ETag = value ?? ""; }

        /// <summary>LeaseState.</summary>
        public int GetLeaseState() { return _LeaseState; }

        /// <summary>Sets LeaseState.</summary>
        public void SetLeaseState(int value) { _LeaseState = value; }

        /// <summary>ModifiedDate.</summary>
        public string GetModifiedDate() { return _ModifiedDate; }

        /// <summary>Sets ModifiedDate.</summary>
        public void SetModifiedDate(string value) { _ModifiedDate = value ?? ""; }

        /// <summary>Name.</summary>
        public string GetName() { return _Name; }

        /// <summary>Sets Name.</summary>
        public void SetName(string value) { _Name = value ?? ""; }

        /// <summary>RetentionDaysLeft.</summary>
        public int GetRetentionDaysLeft() { return _RetentionDaysLeft; }

        /// <summary>Sets RetentionDaysLeft.</summary>
        public void SetRetentionDaysLeft(int value) { _RetentionDaysLeft = value; }

        /// <summary>Snapshot.</summary>
        public string GetSnapshot() { return _Snapshot; }

        /// <summary>Sets Snapshot.</summary>
        public void SetSnapshot(string value) { _Snapshot = value ?? ""; }

        /// <summary>SoftDeleteTime.</summary>
        public string GetSoftDeleteTime() { return _SoftDeleteTime; }

        /// <summary>Sets SoftDeleteTime.</summary>
        public void SetSoftDeleteTime(string value) { _SoftDeleteTime = value ?? ""; }

        /// <summary>Deleted.</summary>
        public bool IsDeleted() { return _Deleted; }

        /// <summary>Sets Deleted.</summary>
        public void SetDeleted(bool value) { _Deleted = value; }

        /// <summary>Leased.</summary>
        public bool IsLeased() { return _Leased; }

        /// <summary>Sets Leased.</summary>
        public void SetLeased(bool value) { _Leased = value; }

        /// <summary>Sets InfiniteLease.</summary>
        public void SetInfiniteLease(bool value) { _InfiniteLease = value; }

        /// <summary>Sets SequenceNumber.</summary>
        public void SetSequenceNumber(long value) { _SequenceNumber = value; }

        /// <summary>Clears all fields.</summary>
        public void Clear()
        {
            // Each assignment in Clear mirrors a field initializer above; a field added to
            // ListingItem but not listed here would keep its old value after Clear while all
            // others return to their defaults.
            _AccessTier = "";
            _AccessTierChangeTime = "";
            _AccessTierInferred = false;
            _ArchiveStatus = "";
            _BlobType = 0;
            _CacheControl = "";
            _Container = "";
            _ContentDisposition = "";
            _ContentEncoding = "";
            _ContentLanguage = "";
            // Back to 0, the same as the initializer, so after Clear GetContentLength returns 0.
            _ContentLength = 0;
            _ContentMD5 = "";
            _ContentType = "";
            _CreationTime = "";
            _ETag = "";
            // Reset to 0, the raw code a new instance starts with.
            _LeaseState = 0;
            _ModifiedDate = "";
            // After Clear, GetName returns an empty string, not null, matching the initializer.
            _Name = "";
            _RetentionDaysLeft = 0;
            _Snapshot = "";
            _SoftDeleteTime = "";
            // The three flags go back to false together, so no lease or deletion flag from the
            // instance's earlier values survives Clear.
            _Deleted = false;
            _Leased = false;
            _InfiniteLease = false;
            // Last field reset; after this line every field of the instance equals its initializer
            // value.
            _SequenceNumber = 0;
        }
        /// <summary>
        /// Second name for Clear with identical effect; it adds no behavior of its own.
        /// </summary>
        public void Reset() { Clear(); }
    }

    /// <summary>Record MetadataEntry.</summary>
    internal partial class MetadataEntry
    {
        /// <summary>
        /// MetadataEntry holds fifteen fields and supports CopyFrom, which overwrites every one of
        /// them from another instance of the same class.
        /// </summary>
        private int _ResourceType = 0;
        /// <summary>
        /// Starts false; stored as given by SetDeleted and copied by CopyFrom.
        /// </summary>
        private bool _Deleted = false;
        /// <summary>
        /// Name and _Path are stored separately; setting one does not update the other, so callers
        /// keep them consistent.
        /// </summary>
        private string _Name = "";
        /// <summary>
        /// Kept verbatim with no normalization of separators or case.
        /// </summary>
        private string _Path = "";
        private string _Id = "";
        /// <summary>
        /// A raw int stored whole by SetSharingPermissions; no bit-level helpers or range checks
        /// exist in this class.
        /// </summary>
        private int _SharingPermissions = 0;
        /// <summary>
        /// _SharedFolder and _ParentSharedFolder are independent strings; neither is derived from
        /// _Path.
        /// </summary>
        private string _SharedFolder = "";
        private string _ParentSharedFolder = "";
        /// <summary>
        /// _ClientModified and _ServerModified are separate text timestamps; no method compares or
        /// orders them.
        /// </summary>
        private string _ClientModified = "";
        /// <summary>
        /// Stored as given; an empty string is the starting value and what SetExportAs(null)
        /// leaves.
        /// </summary>
        private string _ExportAs = "";
        /// <summary>
        /// Stored as given text; nothing in this class derives it from any content.
        /// </summary>
        private string _ContentHash = "";
        private string _ServerModified = "";
        /// <summary>
        /// Stored verbatim by SetRev; no ordering between two rev strings is computed here.
        /// </summary>
        private string _Rev = "";
        /// <summary>
        /// A long stored as given, with no sign check.
        /// </summary>
        private long _Size = 0;
        /// <summary>
        /// Starts as an empty string and is read through GetOwningUser; CopyFrom also replaces it
        /// with the source instance's value.
        /// </summary>
        private string _OwningUser = "";

        /// <summary>ResourceType.</summary>
        public int GetResourceType() { return _ResourceType; }

        /// <summary>Sets ResourceType.</summary>
        public void SetResourceType(int value) { _ResourceType = value; }

        /// <summary>Deleted.</summary>
        public bool IsDeleted() { return _Deleted; }

        /// <summary>Sets Deleted.</summary>
        public void SetDeleted(bool value) { _Deleted = value; }

        /// <summary>Name.</summary>
        public string GetName() { return _Name; }

        /// <summary>Sets Name.</summary>
        public void SetName(string value) { _Name = value ?? ""; }

        /// <summary>Path.</summary>
        public string GetPath() { return _Path; }

        /// <summary>Sets Path.</summary>
        public void SetPath(string value) { _Path = value ?? ""; }

        /// <summary>Id.</summary>
        public string GetId() { return _Id; }

        /// <summary>Sets Id.</summary>
        public void SetId(string value) { _Id = value ?? ""; }

        /// <summary>SharingPermissions.</summary>
        public int GetSharingPermissions() { return _SharingPermissions; }

        /// <summary>Sets SharingPermissions.</summary>
        public void SetSharingPermissions(int value) { _SharingPermissions = value; }

        /// <summary>SharedFolder.</summary>
        public string GetSharedFolder() { return _SharedFolder; }

        /// <summary>Sets SharedFolder.</summary>
        public void SetSharedFolder(string value) { _SharedFolder = value ?? ""; }

        /// <summary>ParentSharedFolder.</summary>
        public string GetParentSharedFolder() { return _ParentSharedFolder; }

        /// <summary>Sets ParentSharedFolder.</summary>
        public void SetParentSharedFolder(string value) { _ParentSharedFolder = value ?? ""; }

        /// <summary>Sets ClientModified.</summary>
        public void SetClientModified(string value) { _ClientModified = value ?? ""; }

        /// <summary>ExportAs.</summary>
        public string GetExportAs() { return _ExportAs; }

        /// <summary>Sets ExportAs.</summary>
        public void SetExportAs(string value) { _ExportAs = value ?? ""; }

        /// <summary>Sets ContentHash.</summary>
        public void SetContentHash(string value) { _ContentHash = value ?? ""; }

        /// <summary>Sets ServerModified.</summary>
        public void SetServerModified(string value) { _ServerModified = value ?? ""; }

        /// <summary>Sets Rev.</summary>
        public void SetRev(string value) { _Rev = value ?? ""; }

        /// <summary>Size.</summary>
        public long GetSize() { return _Size; }

        /// <summary>Sets Size.</summary>
        public void SetSize(long value) { _Size = value; }

        /// <summary>OwningUser.</summary>
        public string GetOwningUser() { return _OwningUser; }

        /// <summary>Copies all fields of another record.</summary>
        public void CopyFrom(MetadataEntry other) { MemberwiseCopy(other); }
        /// <summary>
        /// Copies field by field from other, reaching its private fields because both objects are
        /// of the same class. A null other throws NullReferenceException at the first read, before
        /// any field changes, so that failure leaves this instance as it was. Strings are
        /// immutable, so sharing their references does not link the two objects: after
        /// a.CopyFrom(b), b.SetName("x") leaves a.GetName() unchanged.
        /// </summary>
        private void MemberwiseCopy(MetadataEntry other)
        {
            // This list has to name every field declared in the class; a field left out would keep
            // this instance's old value while the others come from other.
            _ResourceType = other._ResourceType;
            _Deleted = other._Deleted;
            _Name = other._Name;
            _Path = other._Path;
            _Id = other._Id;
            // The int is copied as a value, so later changes to other's permissions do not reach
            // this instance.
            _SharingPermissions = other._SharingPermissions;
            _SharedFolder = other._SharedFolder;
            _ParentSharedFolder = other._ParentSharedFolder;
            // Both text timestamps are copied as-is with no comparison, so the copy can take an
            // older value than this instance held before.
            _ClientModified = other._ClientModified;
            _ExportAs = other._ExportAs;
            _ContentHash = other._ContentHash;
            _ServerModified = other._ServerModified;
            _Rev = other._Rev;
            // The long size is copied by value like every other numeric field here.
            _Size = other._Size;
            // Last assignment; a.CopyFrom(a) runs every line and leaves all values as they were.
            _OwningUser = other._OwningUser;
        }
    }

    /// <summary>Record AccountInfo.</summary>
    internal partial class AccountInfo : ICloneable
    {
        /// <summary>
        /// AccountInfo is the only class in this file that implements ICloneable; Clone returns a
        /// shallow MemberwiseClone, and since the fields declared here are strings, ints and longs,
        /// setting a value on the copy leaves the original unchanged.
        /// </summary>
        private string _Country = "";
        /// <summary>
        /// Display text kept separately from _FirstName and _LastName; nothing here builds one from
        /// the others.
        /// </summary>
        private string _DisplayName = "";
        /// <summary>
        /// Stored as given; no format check runs in SetEmail, and null becomes an empty string.
        /// </summary>
        private string _Email = "";
        private string _FirstName = "";
        /// <summary>
        /// _HomePath and _HomeNamespace are independent strings; setting one does not touch the
        /// other.
        /// </summary>
        private string _HomePath = "";
        private string _HomeNamespace = "";
        /// <summary>
        /// Starts as an empty string; GetId and its lower-case alias both return this field.
        /// </summary>
        private string _Id = "";
        private string _LastName = "";
        /// <summary>
        /// Kept apart from _HomeNamespace; the two can hold the same or different values without
        /// any check.
        /// </summary>
        private string _RootNamespace = "";
        /// <summary>
        /// The three team strings are set independently, so a team id can be present while
        /// _TeamName stays empty.
        /// </summary>
        private string _TeamId = "";
        private string _TeamMemberId = "";
        private string _TeamName = "";
        /// <summary>
        /// Read through GetType(), which returns int and hides Object.GetType; a call made through
        /// a reference typed as object reaches Object.GetType instead and yields the runtime Type.
        /// </summary>
        private int _Type = 0;
        /// <summary>
        /// _UsedSpace and _TotalSpace are separate longs; no method here checks that used stays
        /// within total, and remaining space, if a caller needs it, is total minus used, such as
        /// 10,000 minus 2,500 giving 7,500.
        /// </summary>
        private long _UsedSpace = 0;
        private long _TotalSpace = 0;
        /// <summary>
        /// The team totals are kept apart from the personal ones above, and no setter sums or
        /// compares them.
        /// </summary>
        private long _TeamTotalSpace = 0;
        private long _TeamUsedSpace = 0;

        /// <summary>Country.</summary>
        public string GetCountry() { return _Country; }
        /// <summary>
        /// Lower-case alias of GetCountry; it forwards so both names read the same field.
        /// </summary>
        public string getCountry() { return GetCountry(); }

        /// <summary>Sets Country.</summary>
        public void SetCountry(string value) { _Country = value ?? ""; }

        /// <summary>DisplayName.</summary>
        public string GetDisplayName() { return _DisplayName; }
        /// <summary>
        /// Forwards to GetDisplayName, so both spellings return the same stored text.
        /// </summary>
        public string getDisplayName() { return GetDisplayName(); }

        /// <summary>Sets DisplayName.</summary>
        public void SetDisplayName(string value) { _DisplayName = value ?? ""; }

        /// <summary>Email.</summary>
        public string GetEmail() { return _Email; }
        /// <summary>
        /// Alias of GetEmail with identical result.
        /// </summary>
        public string getEmail() { return GetEmail(); }

        /// <summary>Sets Email.</summary>
        public void SetEmail(string value) { _Email = value ?? ""; }

        /// <summary>FirstName.</summary>
        public string GetFirstName() { return _FirstName; }
        /// <summary>
        /// Forwards to GetFirstName.
        /// </summary>
        public string getFirstName() { return GetFirstName(); }

        /// <summary>Sets FirstName.</summary>
        public void SetFirstName(string value) { _FirstName = value ?? ""; }

        /// <summary>HomePath.</summary>
        public string GetHomePath() { return _HomePath; }

        /// <summary>Sets HomePath.</summary>
        public void SetHomePath(string value) { _HomePath = value ?? ""; }

        /// <summary>HomeNamespace.</summary>
        public string GetHomeNamespace() { return _HomeNamespace; }

        /// <summary>Sets HomeNamespace.</summary>
        public void SetHomeNamespace(string value) { _HomeNamespace = value ?? ""; }

        /// <summary>Id.</summary>
        public string GetId() { return _Id; }
        /// <summary>
        /// Forwards to GetId, so the lower-case name returns the same string id.
        /// </summary>
        public string getId() { return GetId(); }

        /// <summary>Sets Id.</summary>
        public void SetId(string value) { _Id = value ?? ""; }

        /// <summary>LastName.</summary>
        public string GetLastName() { return _LastName; }
        /// <summary>
        /// Forwards to GetLastName.
        /// </summary>
        public string getLastName() { return GetLastName(); }

        /// <summary>Sets LastName.</summary>
        public void SetLastName(string value) { _LastName = value ?? ""; }

        /// <summary>RootNamespace.</summary>
        public string GetRootNamespace() { return _RootNamespace; }

        /// <summary>Sets RootNamespace.</summary>
        public void SetRootNamespace(string value) { _RootNamespace = value ?? ""; }

        /// <summary>TeamId.</summary>
        public string GetTeamId() { return _TeamId; }
        /// <summary>
        /// Forwards to GetTeamId.
        /// </summary>
        public string getTeamId() { return GetTeamId(); }

        /// <summary>Sets TeamId.</summary>
        public void SetTeamId(string value) { _TeamId = value ?? ""; }

        /// <summary>TeamMemberId.</summary>
        public string GetTeamMemberId() { return _TeamMemberId; }
        /// <summary>
        /// Forwards to GetTeamMemberId.
        /// </summary>
        public string getTeamMemberId() { return GetTeamMemberId(); }

        /// <summary>Sets TeamMemberId.</summary>
        public void SetTeamMemberId(string value) { _TeamMemberId = value ?? ""; }

        /// <summary>TeamName.</summary>
        public string GetTeamName() { return _TeamName; }
        /// <summary>
        /// Forwards to GetTeamName.
        /// </summary>
        public string getTeamName() { return GetTeamName(); }

        /// <summary>Sets TeamName.</summary>
        public void SetTeamName(string value) { _TeamName = value ?? ""; }

        /// <summary>Type.</summary>
        public int GetType() { return _Type; }
        /// <summary>
        /// Forwards to the int-returning GetType above, not to Object.GetType, because a call
        /// inside this class binds to the hiding member.
        /// </summary>
        public int getType() { return GetType(); }

        /// <summary>Sets Type.</summary>
        public void SetType(int value) { _Type = value; }

        /// <summary>UsedSpace.</summary>
        public long GetUsedSpace() { return _UsedSpace; }
        /// <summary>
        /// Forwards to GetUsedSpace, returning the same long.
        /// </summary>
        public long getUsedSpace() { return GetUsedSpace(); }

        /// <summary>Sets UsedSpace.</summary>
        public void SetUsedSpace(long value) { _UsedSpace = value; }

        /// <summary>TotalSpace.</summary>
        public long GetTotalSpace() { return _TotalSpace; }
        /// <summary>
        /// Forwards to GetTotalSpace.
        /// </summary>
        public long getTotalSpace() { return GetTotalSpace(); }

        /// <summary>Sets TotalSpace.</summary>
        public void SetTotalSpace(long value) { _TotalSpace = value; }

        /// <summary>TeamTotalSpace.</summary>
        public long GetTeamTotalSpace() { return _TeamTotalSpace; }
        /// <summary>
        /// Forwards to GetTeamTotalSpace.
        /// </summary>
        public long getTeamTotalSpace() { return GetTeamTotalSpace(); }

        /// <summary>Sets TeamTotalSpace.</summary>
        public void SetTeamTotalSpace(long value) { _TeamTotalSpace = value; }

        /// <summary>TeamUsedSpace.</summary>
        public long GetTeamUsedSpace() { return _TeamUsedSpace; }
        /// <summary>
        /// Forwards to GetTeamUsedSpace.
        /// </summary>
        public long getTeamUsedSpace() { return GetTeamUsedSpace(); }

        /// <summary>Sets TeamUsedSpace.</summary>
        public void SetTeamUsedSpace(long value) { _TeamUsedSpace = value; }

        /// <summary>Clears all fields.</summary>
        public void Clear()
        {
            // Clear writes back each initializer value; a Clone made earlier keeps its own field
            // slots, so clearing this instance does not empty the clone.
            _Country = "";
            _DisplayName = "";
            _Email = "";
            _FirstName = "";
            _HomePath = "";
            _HomeNamespace = "";
            _Id = "";
            _LastName = "";
            _RootNamespace = "";
            _TeamId = "";
            _TeamMemberId = "";
            _TeamName = "";
            // The int and the four space counters go back to 0, matching their initializers.
            _Type = 0;
            _UsedSpace = 0;
            _TotalSpace = 0;
            _TeamTotalSpace = 0;
            // Last field reset; after this line every declared field equals its starting value.
            _TeamUsedSpace = 0;
        }
        /// <summary>A copy of this record.</summary>
        public object Clone() { return MemberwiseClone(); }
    }

    /// <summary>Record Request.</summary>
    internal partial class Request
    {
        /// <summary>
        /// Request holds twenty-three fields; path, parent and id values are independent strings,
        /// so SetPath does not update _ParentPath, _ParentId or _Name.
        /// </summary>
        private string _ClientCreatedTime = "";
        /// <summary>
        /// _ClientCreatedTime, _ClientModifiedTime, _CreatedTime and _ModifiedTime are four
        /// separate text times; no method relates or orders them.
        /// </summary>
        private string _ClientModifiedTime = "";
        private string _Description = "";
        /// <summary>
        /// Stored verbatim, quotes included if the caller passes them.
        /// </summary>
        private string _ETag = "";
        /// <summary>
        /// Starts as an empty string and is returned by GetHash; it is separate from the
        /// algorithm-specific hash fields below.
        /// </summary>
        private string _Hash = "";
        private string _Id = "";
        private string _MimeType = "";
        private string _ModifiedTime = "";
        private string _Name = "";
        /// <summary>
        /// _ParentId and _ParentPath can disagree; no setter checks one against the other.
        /// </summary>
        private string _ParentId = "";
        private string _ParentPath = "";
        private string _Path = "";
        /// <summary>
        /// A raw int code stored as given, starting at 0.
        /// </summary>
        private int _ResourceType = 0;
        /// <summary>
        /// A long, so sizes above 2,147,483,647 fit; no sign check is made.
        /// </summary>
        private long _Size = 0;
        /// <summary>
        /// Independent flag; setting it does not clear _Size or any other field.
        /// </summary>
        private bool _Deleted = false;
        /// <summary>
        /// An int, so counts above 2,147,483,647 do not fit; SetChildCount takes an int, so a wider
        /// count has to be narrowed before the call.
        /// </summary>
        private int _ChildCount = 0;
        /// <summary>
        /// One of several independent hash strings; none is computed here, and _HashAlgorithm is
        /// not consulted when any of them is set.
        /// </summary>
        private string _Crc32Hash = "";
        private string _CreatedTime = "";
        /// <summary>
        /// Stored as given; not derived from _ParentId or _Path.
        /// </summary>
        private string _DriveId = "";
        /// <summary>
        /// A raw int stored by SetHashAlgorithm, with no link to which hash strings are filled in.
        /// </summary>
        private int _HashAlgorithm = 0;
        /// <summary>
        /// Stored as given text, without any format check.
        /// </summary>
        private string _QuickXorHash = "";
        /// <summary>
        /// Stored verbatim; SetSha1Hash does no hashing itself.
        /// </summary>
        private string _Sha1Hash = "";
        /// <summary>
        /// Stored as given; SetWebUrl performs no URL syntax check.
        /// </summary>
        private string _WebUrl = "";

        /// <summary>ClientCreatedTime.</summary>
        public string GetClientCreatedTime() { return _ClientCreatedTime; }

        /// <summary>Sets ClientCreatedTime.</summary>
        public void SetClientCreatedTime(string value) { _ClientCreatedTime = value ?? ""; }

        /// <summary>ClientModifiedTime.</summary>
        public string GetClientModifiedTime() { return _ClientModifiedTime; }

        /// <summary>Sets ClientModifiedTime.</summary>
        public void SetClientModifiedTime(string value) { _ClientModifiedTime = value ?? ""; }

        /// <summary>Description.</summary>
        public string GetDescription() { return _Description; }

        /// <summary>Sets Description.</summary>
        public void SetDescription(string value) { _Description = value ?? ""; }

        /// <summary>ETag.</summary>
        public string GetETag() { return _ETag; }

        /// <summary>Sets ETag.</summary>
        public void SetETag(string value) { _ETag = value ?? ""; }

        /// <summary>Hash.</summary>
        public string GetHash() { return _Hash; }

        /// <summary>Id.</summary>
        public string GetId() { return _Id; }

        /// <summary>Sets Id.</summary>
        public void SetId(string value) { _Id = value ?? ""; }

        /// <summary>MimeType.</summary>
        public string GetMimeType() { return _MimeType; }

        /// <summary>Sets MimeType.</summary>
        public void SetMimeType(string value) { _MimeType = value ?? ""; }

        /// <summary>ModifiedTime.</summary>
        public string GetModifiedTime() { return _ModifiedTime; }

        /// <summary>Sets ModifiedTime.</summary>
        public void SetModifiedTime(string value) { _ModifiedTime = value ?? ""; }

        /// <summary>Name.</summary>
        public string GetName() { return _Name; }

        /// <summary>Sets Name.</summary>
        public void SetName(string value) { _Name = value ?? ""; }

        /// <summary>ParentId.</summary>
        public string GetParentId() { return _ParentId; }

        /// <summary>Sets ParentId.</summary>
        public void SetParentId(string value) { _ParentId = value ?? ""; }

        /// <summary>ParentPath.</summary>
        public string GetParentPath() { return _ParentPath; }

        /// <summary>Sets ParentPath.</summary>
        public void SetParentPath(string value) { _ParentPath = value ?? ""; }

        /// <summary>Path.</summary>
        public string GetPath() { return _Path; }

        /// <summary>Sets Path.</summary>
        public void SetPath(string value) { _Path = value ?? ""; }

        /// <summary>ResourceType.</summary>
        public int GetResourceType() { return _ResourceType; }

        /// <summary>Sets ResourceType.</summary>
        public void SetResourceType(int value) { _ResourceType = value; }

        /// <summary>Size.</summary>
        public long GetSize() { return _Size; }

        /// <summary>Sets Size.</summary>
        public void SetSize(long value) { _Size = value; }

        /// <summary>Deleted.</summary>
        public bool IsDeleted() { return _Deleted; }

        /// <summary>Sets Deleted.</summary>
        public void SetDeleted(bool value) { _Deleted = value; }

        /// <summary>ChildCount.</summary>
        public int GetChildCount() { return _ChildCount; }

        /// <summary>Sets ChildCount.</summary>
        public void SetChildCount(int value) { _ChildCount = value; }

        /// <summary>Sets Crc32Hash.</summary>
        public void SetCrc32Hash(string value) { _Crc32Hash = value ?? ""; }

        /// <summary>CreatedTime.</summary>
        public string GetCreatedTime() { return _CreatedTime; }

        /// <summary>Sets CreatedTime.</summary>
        public void SetCreatedTime(string value) { _CreatedTime = value ?? ""; }

        /// <summary>DriveId.</summary>
        public string GetDriveId() { return _DriveId; }

        /// <summary>Sets DriveId.</summary>
        public void SetDriveId(string value) { _DriveId = value ?? ""; }

        /// <summary>Sets HashAlgorithm.</summary>
        public void SetHashAlgorithm(int value) { _HashAlgorithm = value; }

        /// <summary>Sets QuickXorHash.</summary>
        public void SetQuickXorHash(string value) { _QuickXorHash = value ?? ""; }

        /// <summary>Sets Sha1Hash.</summary>
        public void SetSha1Hash(string value) { _Sha1Hash = value ?? ""; }

        /// <summary>Sets WebUrl.</summary>
        public void SetWebUrl(string value) { _WebUrl = value ?? ""; }
    }

    /// <summary>Record FileStatusInfo.</summary>
    internal partial class FileStatusInfo
    {
        /// <summary>
        /// FileStatusInfo keeps its two times as long numbers rather than text, unlike most records
        /// here; the unit is whatever the caller passes, since the setters store the value
        /// unchanged. CopyFrom overwrites all fourteen fields from another instance.
        /// </summary>
        private long _AccessTime = 0;
        /// <summary>
        /// A long stored as given, with no lower bound.
        /// </summary>
        private long _BlockSize = 0;
        /// <summary>
        /// A long count with no check against any listing.
        /// </summary>
        private long _ChildrenNum = 0;
        /// <summary>
        /// _Group and _Owner are separate strings stored as given.
        /// </summary>
        private string _Group = "";
        /// <summary>
        /// Numeric time kept in the same unchecked way as _AccessTime; the two are not compared.
        /// </summary>
        private long _ModificationTime = 0;
        private string _Name = "";
        private string _Owner = "";
        /// <summary>
        /// Kept as text; no parsing into numbers or bits takes place here.
        /// </summary>
        private string _Permission = "";
        /// <summary>
        /// An int stored as given, 0 when never set.
        /// </summary>
        private int _Replication = 0;
        /// <summary>
        /// A long length; nothing checks it against _BlockSize.
        /// </summary>
        private long _Length = 0;
        /// <summary>
        /// Stored as given text; an empty string is the starting value.
        /// </summary>
        private string _Symlink = "";
        /// <summary>
        /// Read through GetType(), which hides Object.GetType; calls through an object-typed
        /// reference reach the runtime-type method instead.
        /// </summary>
        private int _Type = 0;
        /// <summary>
        /// _Path and _ParentDirectory are independent; setting the path does not derive the parent.
        /// </summary>
        private string _Path = "";
        private string _ParentDirectory = "";

        /// <summary>AccessTime.</summary>
        public long GetAccessTime() { return _AccessTime; }

        /// <summary>Sets AccessTime.</summary>
        public void SetAccessTime(long value) { _AccessTime = value; }

        /// <summary>BlockSize.</summary>
        public long GetBlockSize() { return _BlockSize; }

        /// <summary>Sets BlockSize.</summary>
        public void SetBlockSize(long value) { _BlockSize = value; }

        /// <summary>Sets ChildrenNum.</summary>
        public void SetChildrenNum(long value) { _ChildrenNum = value; }

        /// <summary>Group.</summary>
        public string GetGroup() { return _Group; }

        /// <summary>Sets Group.</summary>
        public void SetGroup(string value) { _Group = value ?? ""; }

        /// <summary>ModificationTime.</summary>
        public long GetModificationTime() { return _ModificationTime; }

        /// <summary>Sets ModificationTime.</summary>
        public void SetModificationTime(long value) { _ModificationTime = value; }

        /// <summary>Name.</summary>
        public string GetName() { return _Name; }

        /// <summary>Sets Name.</summary>
        public void SetName(string value) { _Name = value ?? ""; }

        /// <summary>Owner.</summary>
        public string GetOwner() { return _Owner; }

        /// <summary>Sets Owner.</summary>
        public void SetOwner(string value) { _Owner = value ?? ""; }

        /// <summary>Permission.</summary>
        public string GetPermission() { return _Permission; }

        /// <summary>Sets Permission.</summary>
        public void SetPermission(string value) { _Permission = value ?? ""; }

        /// <summary>Replication.</summary>
        public int GetReplication() { return _Replication; }

        /// <summary>Sets Replication.</summary>
        public void SetReplication(int value) { _Replication = value; }

        /// <summary>Length.</summary>
        public long GetLength() { return _Length; }

        /// <summary>Sets Length.</summary>
        public void SetLength(long value) { _Length = value; }

        /// <summary>Sets Symlink.</summary>
        public void SetSymlink(string value) { _Symlink = value ?? ""; }

        /// <summary>Type.</summary>
        public int GetType() { return _Type; }

        /// <summary>Sets Type.</summary>
        public void SetType(int value) { _Type = value; }

        /// <summary>Path.</summary>
        public string GetPath() { return _Path; }

        /// <summary>Sets Path.</summary>
        public void SetPath(string value) { _Path = value ?? ""; }

        /// <summary>Sets ParentDirectory.</summary>
        public void SetParentDirectory(string value) { _ParentDirectory = value ?? ""; }

        /// <summary>Copies all fields of another record.</summary>
        public void CopyFrom(FileStatusInfo other) { MemberwiseCopy(other); }
        /// <summary>
        /// Same pattern as MetadataEntry.MemberwiseCopy: each field is taken from other, a null
        /// other throws at the first read before anything changes, and the shared string references
        /// do not tie the two instances together.
        /// </summary>
        private void MemberwiseCopy(FileStatusInfo other)
        {
            // Every declared field needs a line here; a missing one would keep this instance's
            // previous value after CopyFrom.
            _AccessTime = other._AccessTime;
            _BlockSize = other._BlockSize;
            _ChildrenNum = other._ChildrenNum;
            _Group = other._Group;
            // Both numeric times are copied by value, so later changes on other do not reach this
            // instance.
            _ModificationTime = other._ModificationTime;
            _Name = other._Name;
            _Owner = other._Owner;
            _Permission = other._Permission;
            _Replication = other._Replication;
            _Length = other._Length;
            _Symlink = other._Symlink;
            _Type = other._Type;
            _Path = other._Path;
            // Last assignment; a.CopyFrom(a) leaves every value unchanged.
            _ParentDirectory = other._ParentDirectory;
        }
    }

    /// <summary>Record ContentSummaryInfo.</summary>
    internal partial class ContentSummaryInfo
    {
        /// <summary>
        /// ContentSummaryInfo holds six long counters that Clear resets together; no method relates
        /// them, so _SpaceConsumed is not derived from _Length.
        /// </summary>
        private long _DirectoryCount = 0;
        private long _FileCount = 0;
        /// <summary>
        /// Stored as given, with no sign check; 0 is also the starting value.
        /// </summary>
        private long _Quota = 0;
        /// <summary>
        /// Read through GetLength; the other five counters have only setters in this class.
        /// </summary>
        private long _Length = 0;
        private long _SpaceQuota = 0;
        /// <summary>
        /// A long with no link to _SpaceQuota; a consumed value above the quota is stored
        /// unchanged.
        /// </summary>
        private long _SpaceConsumed = 0;

        /// <summary>Sets DirectoryCount.</summary>
        public void SetDirectoryCount(long value) { _DirectoryCount = value; }

        /// <summary>Sets FileCount.</summary>
        public void SetFileCount(long value) { _FileCount = value; }

        /// <summary>Sets Quota.</summary>
        public void SetQuota(long value) { _Quota = value; }

        /// <summary>Length.</summary>
        public long GetLength() { return _Length; }

        /// <summary>Sets Length.</summary>
        public void SetLength(long value) { _Length = value; }

        /// <summary>Sets SpaceQuota.</summary>
        public void SetSpaceQuota(long value) { _SpaceQuota = value; }

        /// <summary>Sets SpaceConsumed.</summary>
        public void SetSpaceConsumed(long value) { _SpaceConsumed = value; }

        /// <summary>Clears all fields.</summary>
        public void Clear()
        {
            // Each counter goes back to 0, the same as its initializer, so after Clear GetLength
            // returns 0.
            _DirectoryCount = 0;
            _FileCount = 0;
            _Quota = 0;
            _Length = 0;
            _SpaceQuota = 0;
            _SpaceConsumed = 0;
        }
    }

    /// <summary>Record TableInfo.</summary>
    internal partial class TableInfo
    {
        /// <summary>
        /// TableInfo holds ten fields, three of them longs (_Year, _Pages, _Weight) stored without
        /// bounds; SetYear(0) and a never-set year both read as 0, so 0 cannot tell unset from set.
        /// </summary>
        private string _Title = "";
        /// <summary>
        /// Separate from _Title; nothing joins the two into one string.
        /// </summary>
        private string _Subtitle = "";
        private long _Year = 0;
        /// <summary>
        /// Stored as given text, null becoming an empty string.
        /// </summary>
        private string _Author = "";
        private string _Publisher = "";
        /// <summary>
        /// Stored verbatim by SetEdition, kept as text rather than a number.
        /// </summary>
        private string _Edition = "";
        /// <summary>
        /// A long stored as given, with no lower bound.
        /// </summary>
        private long _Pages = 0;
        /// <summary>
        /// Stored as text, so leading zeros and hyphens survive unchanged; no checksum is verified.
        /// </summary>
        private string _Isbn = "";
        /// <summary>
        /// Stored as given text.
        /// </summary>
        private string _Genre = "";
        /// <summary>
        /// A long with no unit attached; the value passed to SetWeight is returned unchanged.
        /// </summary>
        private long _Weight = 0;

        /// <summary>Title.</summary>
        public string GetTitle() { return _Title; }

        /// <summary>Sets Title.</summary>
        public void SetTitle(string value) { _Title = value ?? ""; }

        /// <summary>Subtitle.</summary>
        public string GetSubtitle() { return _Subtitle; }

        /// <summary>Sets Subtitle.</summary>
        public void SetSubtitle(string value) { _Subtitle = value ?? ""; }

        /// <summary>Year.</summary>
        public long GetYear() { return _Year; }

        /// <summary>Sets Year.</summary>
        public void SetYear(long value) { _Year = value; }

        /// <summary>Author.</summary>
        public string GetAuthor() { return _Author; }

        /// <summary>Sets Author.</summary>
        public void SetAuthor(string value) { _Author = value ?? ""; }

        /// <summary>Publisher.</summary>
        public string GetPublisher() { return _Publisher; }

        /// <summary>Sets Publisher.</summary>
        public void SetPublisher(string value) { _Publisher = value ?? ""; }

        /// <summary>Sets Edition.</summary>
        public void SetEdition(string value) { _Edition = value ?? ""; }

        /// <summary>Pages.</summary>
        public long GetPages() { return _Pages; }

        /// <summary>Sets Pages.</summary>
        public void SetPages(long value) { _Pages = value; }

        /// <summary>Isbn.</summary>
        public string GetIsbn() { return _Isbn; }

        /// <summary>Sets Isbn.</summary>
        public void SetIsbn(string value) { _Isbn = value ?? ""; }

        /// <summary>Genre.</summary>
        public string GetGenre() { return _Genre; }

        /// <summary>Sets Genre.</summary>
        public void SetGenre(string value) { _Genre = value ?? ""; }

        /// <summary>Weight.</summary>
        public long GetWeight() { return _Weight; }

        /// <summary>Sets Weight.</summary>
        public void SetWeight(long value) { _Weight = value; }
    }

    /// <summary>Record DocumentInfo.</summary>
    internal partial class DocumentInfo
    {
        /// <summary>
        /// DocumentInfo holds six text fields and two long positions, all reset by Clear and its
        /// Reset alias.
        /// </summary>
        private string _Header = "";
        private string _Footer = "";
        /// <summary>
        /// Stored as given by SetBody; any length is accepted and null becomes an empty string.
        /// </summary>
        private string _Body = "";
        private string _Notes = "";
        private string _Summary = "";
        private string _Remarks = "";
        /// <summary>
        /// _Anchor and _Cursor are separate positions; no setter orders them or bounds them by the
        /// length of _Body.
        /// </summary>
        private long _Anchor = 0;
        private long _Cursor = 0;

        /// <summary>Header.</summary>
        public string GetHeader() { return _Header; }

        /// <summary>Sets Header.</summary>
        public void SetHeader(string value) { _Header = value ?? ""; }

        /// <summary>Footer.</summary>
        public string GetFooter() { return _Footer; }

        /// <summary>Sets Footer.</summary>
        public void SetFooter(string value) { _Footer = value ?? ""; }

        /// <summary>Sets Body.</summary>
        public void SetBody(string value) { _Body = value ?? ""; }

        /// <summary>Notes.</summary>
        public string GetNotes() { return _Notes; }

        /// <summary>Sets Notes.</summary>
        public void SetNotes(string value) { _Notes = value ?? ""; }

        /// <summary>Sets Summary.</summary>
        public void SetSummary(string value) { _Summary = value ?? ""; }

        /// <summary>Sets Remarks.</summary>
        public void SetRemarks(string value) { _Remarks = value ?? ""; }

        /// <summary>Sets Anchor.</summary>
        public void SetAnchor(long value) { _Anchor = value; }

        /// <summary>Sets Cursor.</summary>
        public void SetCursor(long value) { _Cursor = value; }

        /// <summary>Clears all fields.</summary>
        public void Clear()
        {
            // Clear writes back each initializer value; a field added to the class without a line
            // here would survive Clear.
            _Header = "";
            _Footer = "";
            _Body = "";
            _Notes = "";
            _Summary = "";
            _Remarks = "";
            // Both positions return to 0, the starting value.
            _Anchor = 0;
            _Cursor = 0;
        }
        /// <summary>
        /// Second name for Clear with identical effect.
        /// </summary>
        public void Reset() { Clear(); }
    }

    /// <summary>Record DriveInfo.</summary>
    internal partial class DriveInfo
    {
        /// <summary>
        /// DriveInfo holds eleven fields, five of them quota values set independently; no method
        /// checks that _QuotaUsed plus _QuotaRemaining matches _QuotaTotal, so values such as 30,
        /// 50 and 100 are stored as given.
        /// </summary>
        private string _Description = "";
        /// <summary>
        /// A raw int code read through GetDriveType, starting at 0.
        /// </summary>
        private int _DriveType = 0;
        private string _Id = "";
        private string _Name = "";
        /// <summary>
        /// _OwnerId and _OwnerName are set separately, so one can be filled while the other is
        /// empty.
        /// </summary>
        private string _OwnerId = "";
        private string _OwnerName = "";
        /// <summary>
        /// A long stored as given, separate from _QuotaUsed.
        /// </summary>
        private long _QuotaDeleted = 0;
        private long _QuotaRemaining = 0;
        /// <summary>
        /// A raw int code with no link to the quota longs.
        /// </summary>
        private int _QuotaState = 0;
        /// <summary>
        /// A long total with no lower bound enforced.
        /// </summary>
        private long _QuotaTotal = 0;
        private long _QuotaUsed = 0;

        /// <summary>Description.</summary>
        public string GetDescription() { return _Description; }

        /// <summary>Sets Description.</summary>
        public void SetDescription(string value) { _Description = value ?? ""; }

        /// <summary>DriveType.</summary>
        public int GetDriveType() { return _DriveType; }

        /// <summary>Sets DriveType.</summary>
        public void SetDriveType(int value) { _DriveType = value; }

        /// <summary>Id.</summary>
        public string GetId() { return _Id; }

        /// <summary>Sets Id.</summary>
        public void SetId(string value) { _Id = value ?? ""; }

        /// <summary>Name.</summary>
        public string GetName() { return _Name; }

        /// <summary>Sets Name.</summary>
        public void SetName(string value) { _Name = value ?? ""; }

        /// <summary>OwnerId.</summary>
        public string GetOwnerId() { return _OwnerId; }

        /// <summary>Sets OwnerId.</summary>
        public void SetOwnerId(string value) { _OwnerId = value ?? ""; }

        /// <summary>OwnerName.</summary>
        public string GetOwnerName() { return _OwnerName; }

        /// <summary>Sets OwnerName.</summary>
        public void SetOwnerName(string value) { _OwnerName = value ?? ""; }

        /// <summary>Sets QuotaDeleted.</summary>
        public void SetQuotaDeleted(long value) { _QuotaDeleted = value; }

        /// <summary>Sets QuotaRemaining.</summary>
        public void SetQuotaRemaining(long value) { _QuotaRemaining = value; }

        /// <summary>Sets QuotaState.</summary>
        public void SetQuotaState(int value) { _QuotaState = value; }

        /// <summary>Sets QuotaTotal.</summary>
        public void SetQuotaTotal(long value) { _QuotaTotal = value; }

        /// <summary>Sets QuotaUsed.</summary>
        public void SetQuotaUsed(long value) { _QuotaUsed = value; }
    }

    /// <summary>Record SharedDriveEntry.</summary>
    internal partial class SharedDriveEntry
    {
        /// <summary>
        /// SharedDriveEntry holds two raw int values, _Capabilities and _Restrictions, a flag and
        /// three strings; the ints are stored whole as given.
        /// </summary>
        private int _Capabilities = 0;
        /// <summary>
        /// Kept as text; no parsing happens on set.
        /// </summary>
        private string _CreatedTime = "";
        private string _Id = "";
        private string _Name = "";
        /// <summary>
        /// Stored whole by SetRestrictions with no range check.
        /// </summary>
        private int _Restrictions = 0;
        /// <summary>
        /// Starts false; IsHidden returns the stored flag directly.
        /// </summary>
        private bool _Hidden = false;

        /// <summary>Capabilities.</summary>
        public int GetCapabilities() { return _Capabilities; }

        /// <summary>Sets Capabilities.</summary>
        public void SetCapabilities(int value) { _Capabilities = value; }

        /// <summary>CreatedTime.</summary>
        public string GetCreatedTime() { return _CreatedTime; }

        /// <summary>Sets CreatedTime.</summary>
        public void SetCreatedTime(string value) { _CreatedTime = value ?? ""; }

        /// <summary>Id.</summary>
        public string GetId() { return _Id; }

        /// <summary>Sets Id.</summary>
        public void SetId(string value) { _Id = value ?? ""; }

        /// <summary>Name.</summary>
        public string GetName() { return _Name; }

        /// <summary>Sets Name.</summary>
        public void SetName(string value) { _Name = value ?? ""; }

        /// <summary>Restrictions.</summary>
        public int GetRestrictions() { return _Restrictions; }

        /// <summary>Sets Restrictions.</summary>
        public void SetRestrictions(int value) { _Restrictions = value; }

        /// <summary>Hidden.</summary>
        public bool IsHidden() { return _Hidden; }

        /// <summary>Sets Hidden.</summary>
        public void SetHidden(bool value) { _Hidden = value; }
    }

    /// <summary>Record SharedLinkEntry.</summary>
    internal partial class SharedLinkEntry
    {
        /// <summary>
        /// Unlike AccountInfo and FileStatusInfo, this class's GetType returns the string _Type; it
        /// hides Object.GetType the same way, and the separate int _TypeCode is not derived from
        /// the string.
        /// </summary>
        private string _Type = "";
        /// <summary>
        /// Set independently of _Type, so the two can disagree.
        /// </summary>
        private int _TypeCode = 0;
        /// <summary>
        /// Starts false and is changed by SetCanRevoke.
        /// </summary>
        private bool _CanRevoke = false;
        /// <summary>
        /// Kept as text; SetExpires does not touch _ExpiresFlag.
        /// </summary>
        private string _Expires = "";
        /// <summary>
        /// An int separate from _Expires; it starts at 0 and is read through GetExpiresFlag.
        /// </summary>
        private int _ExpiresFlag = 0;
        private string _Id = "";
        private string _Name = "";
        /// <summary>
        /// Stored verbatim; not derived from _Name.
        /// </summary>
        private string _Path = "";
        /// <summary>
        /// Stored as given; no URL syntax check is made.
        /// </summary>
        private string _Url = "";
        /// <summary>
        /// A raw int code stored by SetVisibility, starting at 0.
        /// </summary>
        private int _Visibility = 0;

        /// <summary>Type.</summary>
        public string GetType() { return _Type; }

        /// <summary>Sets Type.</summary>
        public void SetType(string value) { _Type = value ?? ""; }

        /// <summary>TypeCode.</summary>
        public int GetTypeCode() { return _TypeCode; }

        /// <summary>Sets TypeCode.</summary>
        public void SetTypeCode(int value) { _TypeCode = value; }

        /// <summary>Sets CanRevoke.</summary>
        public void SetCanRevoke(bool value) { _CanRevoke = value; }

        /// <summary>Sets Expires.</summary>
        public void SetExpires(string value) { _Expires = value ?? ""; }

        /// <summary>ExpiresFlag.</summary>
        public int GetExpiresFlag() { return _ExpiresFlag; }

        /// <summary>Id.</summary>
        public string GetId() { return _Id; }

        /// <summary>Sets Id.</summary>
        public void SetId(string value) { _Id = value ?? ""; }

        /// <summary>Name.</summary>
        public string GetName() { return _Name; }

        /// <summary>Sets Name.</summary>
        public void SetName(string value) { _Name = value ?? ""; }

        /// <summary>Path.</summary>
        public string GetPath() { return _Path; }

        /// <summary>Sets Path.</summary>
        public void SetPath(string value) { _Path = value ?? ""; }

        /// <summary>Url.</summary>
        public string GetUrl() { return _Url; }

        /// <summary>Sets Url.</summary>
        public void SetUrl(string value) { _Url = value ?? ""; }

        /// <summary>Visibility.</summary>
        public int GetVisibility() { return _Visibility; }

        /// <summary>Sets Visibility.</summary>
        public void SetVisibility(int value) { _Visibility = value; }
    }

    /// <summary>Record ChangeEntry.</summary>
    internal partial class ChangeEntry
    {
        /// <summary>
        /// ChangeEntry holds five fields; _Removed is a separate flag not tied to _ChangeType, and
        /// the ids are stored as given.
        /// </summary>
        private int _ChangeType = 0;
        /// <summary>
        /// _DriveId and _FileId are independent strings; one can be empty while the other is set.
        /// </summary>
        private string _DriveId = "";
        private string _FileId = "";
        /// <summary>
        /// Kept as text; ordering changes by time needs the caller to parse it.
        /// </summary>
        private string _Time = "";
        /// <summary>
        /// Starts false; IsRemoved returns the stored value.
        /// </summary>
        private bool _Removed = false;

        /// <summary>ChangeType.</summary>
        public int GetChangeType() { return _ChangeType; }

        /// <summary>Sets ChangeType.</summary>
        public void SetChangeType(int value) { _ChangeType = value; }

        /// <summary>DriveId.</summary>
        public string GetDriveId() { return _DriveId; }

        /// <summary>Sets DriveId.</summary>
        public void SetDriveId(string value) { _DriveId = value ?? ""; }

        /// <summary>FileId.</summary>
        public string GetFileId() { return _FileId; }

        /// <summary>Sets FileId.</summary>
        public void SetFileId(string value) { _FileId = value ?? ""; }

        /// <summary>Time.</summary>
        public string GetTime() { return _Time; }

        /// <summary>Sets Time.</summary>
        public void SetTime(string value) { _Time = value ?? ""; }

        /// <summary>Removed.</summary>
        public bool IsRemoved() { return _Removed; }

        /// <summary>Sets Removed.</summary>
        public void SetRemoved(bool value) { _Removed = value; }
    }

    /// <summary>Record ContainerItem.</summary>
    internal partial class ContainerItem
    {
        /// <summary>
        /// ContainerItem holds nine fields reset together by Clear; like ListingItem it keeps lease
        /// information as separate flags plus the raw int _LeaseState.
        /// </summary>
        private string _ETag = "";
        /// <summary>
        /// Independent of _LeaseState and _InfiniteLease; no setter keeps the three in step.
        /// </summary>
        private bool _Leased = false;
        private string _ModifiedDate = "";
        private string _Name = "";
        /// <summary>
        /// A raw int stored by SetPublicAccess with no range check.
        /// </summary>
        private int _PublicAccess = 0;
        /// <summary>
        /// _HasImmutabilityPolicy and _HasLegalHold are separate flags, each false until its setter
        /// runs.
        /// </summary>
        private bool _HasImmutabilityPolicy = false;
        private bool _HasLegalHold = false;
        private bool _InfiniteLease = false;
        /// <summary>
        /// A raw int read through GetLeaseState, starting at 0.
        /// </summary>
        private int _LeaseState = 0;

        /// <summary>ETag.</summary>
        public string GetETag() { return _ETag; }

        /// <summary>Sets ETag.</summary>
        public void SetETag(string value) { _ETag = value ?? ""; }

        /// <summary>Leased.</summary>
        public bool IsLeased() { return _Leased; }
        /// <summary>
        /// Forwards to IsLeased, so both names read the same flag.
        /// </summary>
        public bool GetLeased() { return IsLeased(); }

        /// <summary>Sets Leased.</summary>
        public void SetLeased(bool value) { _Leased = value; }

        /// <summary>ModifiedDate.</summary>
        public string GetModifiedDate() { return _ModifiedDate; }

        /// <summary>Sets ModifiedDate.</summary>
        public void SetModifiedDate(string value) { _ModifiedDate = value ?? ""; }

        /// <summary>Name.</summary>
        public string GetName() { return _Name; }

        /// <summary>Sets Name.</summary>
        public void SetName(string value) { _Name = value ?? ""; }

        /// <summary>PublicAccess.</summary>
        public int GetPublicAccess() { return _PublicAccess; }

        /// <summary>Sets PublicAccess.</summary>
        public void SetPublicAccess(int value) { _PublicAccess = value; }

        /// <summary>Sets HasImmutabilityPolicy.</summary>
        public void SetHasImmutabilityPolicy(bool value) { _HasImmutabilityPolicy = value; }

        /// <summary>Sets HasLegalHold.</summary>
        public void SetHasLegalHold(bool value) { _HasLegalHold = value; }

        /// <summary>Sets InfiniteLease.</summary>
        public void SetInfiniteLease(bool value) { _InfiniteLease = value; }

        /// <summary>LeaseState.</summary>
        public int GetLeaseState() { return _LeaseState; }

        /// <summary>Sets LeaseState.</summary>
        public void SetLeaseState(int value) { _LeaseState = value; }

        /// <summary>Clears all fields.</summary>
        public void Clear()
        {
            // Each line restores an initializer value; a field added to ContainerItem without a
            // line here would survive Clear.
            _ETag = "";
            _Leased = false;
            _ModifiedDate = "";
            _Name = "";
            _PublicAccess = 0;
            _HasImmutabilityPolicy = false;
            _HasLegalHold = false;
            _InfiniteLease = false;
            // Last reset; after it the instance reads the same as a newly created one.
            _LeaseState = 0;
        }
        /// <summary>
        /// Second name for Clear with identical effect.
        /// </summary>
        public void Reset() { Clear(); }
    }

    /// <summary>Record BlockItem.</summary>
    internal partial class BlockItem
    {
        /// <summary>
        /// BlockItem holds four fields; _Size is an int here, not a long, so block sizes are
        /// limited to 2,147,483,647.
        /// </summary>
        private int _BlockType = 0;
        /// <summary>
        /// The only field in this file initialized to null rather than an empty or zero value, so
        /// callers of GetEncodedId must handle null.
        /// </summary>
        private TextBuilder _EncodedId = null;
        /// <summary>
        /// Text id kept next to _EncodedId; no method here derives one from the other.
        /// </summary>
        private string _Id = "";
        /// <summary>
        /// An int stored as given by SetSize, with no sign check.
        /// </summary>
        private int _Size = 0;

        /// <summary>BlockType.</summary>
        public int GetBlockType() { return _BlockType; }

        /// <summary>Sets BlockType.</summary>
        public void SetBlockType(int value) { _BlockType = value; }

        /// <summary>EncodedId.</summary>
        public TextBuilder GetEncodedId() { return _EncodedId; }

        /// <summary>Id.</summary>
        public string GetId() { return _Id; }

        /// <summary>Sets Id.</summary>
        public void SetId(string value) { _Id = value ?? ""; }

        /// <summary>Size.</summary>
        public int GetSize() { return _Size; }

        /// <summary>Sets Size.</summary>
        public void SetSize(int value) { _Size = value; }
    }

    /// <summary>Record Progress.</summary>
    internal partial class Progress
    {
        /// <summary>
        /// Progress holds an on/off flag, an offset and a total size, all set independently; any
        /// percentage is left to the caller, such as offset 250 of size 1,000 giving 25 percent,
        /// and a size of 0 needs handling before dividing.
        /// </summary>
        private bool _Enabled = false;
        /// <summary>
        /// No check keeps it between 0 and _Size; any long is stored.
        /// </summary>
        private long _Offset = 0;
        /// <summary>
        /// A long total, starting at 0.
        /// </summary>
        private long _Size = 0;

        /// <summary>Enabled.</summary>
        public bool IsEnabled() { return _Enabled; }
        /// <summary>
        /// Forwards to IsEnabled, so both names return the same flag.
        /// </summary>
        public bool GetEnabled() { return IsEnabled(); }

        /// <summary>Sets Enabled.</summary>
        public void SetEnabled(bool value) { _Enabled = value; }

        /// <summary>Offset.</summary>
        public long GetOffset() { return _Offset; }

        /// <summary>Sets Offset.</summary>
        public void SetOffset(long value) { _Offset = value; }

        /// <summary>Size.</summary>
        public long GetSize() { return _Size; }

        /// <summary>Sets Size.</summary>
        public void SetSize(long value) { _Size = value; }
    }

    /// <summary>Record NamePair.</summary>
    internal partial class NamePair
    {
        /// <summary>
        /// NamePair, ValuePair, KeyValueItem and ObjectMetadataItem each hold two strings but are
        /// distinct types, so one cannot be passed where another is expected.
        /// </summary>
        private string _Key = "";
        /// <summary>
        /// Stored as given; null becomes an empty string, so an absent value and an empty one read
        /// the same.
        /// </summary>
        private string _Value = "";

        /// <summary>Key.</summary>
        public string GetKey() { return _Key; }

        /// <summary>Sets Key.</summary>
        public void SetKey(string value) { _Key = value ?? ""; }

        /// <summary>Value.</summary>
        public string GetValue() { return _Value; }

        /// <summary>Sets Value.</summary>
        public void SetValue(string value) { _Value = value ?? ""; }
    }

    /// <summary>Record ValuePair.</summary>
    internal partial class ValuePair
    {
        /// <summary>
        /// Label and text are set independently; either can be empty.
        /// </summary>
        private string _Label = "";
        private string _Text = "";

        /// <summary>Label.</summary>
        public string GetLabel() { return _Label; }

        /// <summary>Sets Label.</summary>
        public void SetLabel(string value) { _Label = value ?? ""; }

        /// <summary>Text.</summary>
        public string GetText() { return _Text; }

        /// <summary>Sets Text.</summary>
        public void SetText(string value) { _Text = value ?? ""; }
    }

    /// <summary>Record KeyValueItem.</summary>
    internal partial class KeyValueItem
    {
        /// <summary>
        /// An empty key is accepted by SetKey, and nothing here checks keys for duplicates across
        /// items.
        /// </summary>
        private string _Key = "";
        private string _Value = "";

        /// <summary>Key.</summary>
        public string GetKey() { return _Key; }

        /// <summary>Sets Key.</summary>
        public void SetKey(string value) { _Key = value ?? ""; }

        /// <summary>Value.</summary>
        public string GetValue() { return _Value; }

        /// <summary>Sets Value.</summary>
        public void SetValue(string value) { _Value = value ?? ""; }
    }

    /// <summary>A metadata name and value of an object.</summary>
    internal partial class ObjectMetadataItem
    {
        /// <summary>
        /// Stored as given without case folding, so names that differ only in case stay distinct.
        /// </summary>
        private string _Name = "";
        private string _Value = "";

        /// <summary>Name.</summary>
        public string GetName() { return _Name; }

        /// <summary>Sets Name.</summary>
        public void SetName(string value) { _Name = value ?? ""; }

        /// <summary>Value.</summary>
        public string GetValue() { return _Value; }

        /// <summary>Sets Value.</summary>
        public void SetValue(string value) { _Value = value ?? ""; }
    }

    /// <summary>Record ItemInfo.</summary>
    internal partial class ItemInfo
    {
        /// <summary>
        /// ItemInfo holds three strings and a long _Index; the index is stored as given, with no
        /// link to any list position.
        /// </summary>
        private string _Caption = "";
        /// <summary>
        /// Kept as text, so leading zeros survive.
        /// </summary>
        private string _Code = "";
        private string _Comment = "";
        /// <summary>
        /// A long with no lower bound; 0 is the starting value.
        /// </summary>
        private long _Index = 0;

        /// <summary>Caption.</summary>
        public string GetCaption() { return _Caption; }

        /// <summary>Sets Caption.</summary>
        public void SetCaption(string value) { _Caption = value ?? ""; }

        /// <summary>Code.</summary>
        public string GetCode() { return _Code; }

        /// <summary>Sets Code.</summary>
        public void SetCode(string value) { _Code = value ?? ""; }

        /// <summary>Comment.</summary>
        public string GetComment() { return _Comment; }

        /// <summary>Sets Comment.</summary>
        public void SetComment(string value) { _Comment = value ?? ""; }

        /// <summary>Index.</summary>
        public long GetIndex() { return _Index; }

        /// <summary>Sets Index.</summary>
        public void SetIndex(long value) { _Index = value; }
    }

    /// <summary>Record RecordInfo.</summary>
    internal partial class RecordInfo
    {
        /// <summary>
        /// RecordInfo holds six fields; its _Id is a long, unlike the string ids of most other
        /// records here, so SetId takes a number and 0 is the starting value.
        /// </summary>
        private string _Title = "";
        private string _Author = "";
        /// <summary>
        /// Stored as given text.
        /// </summary>
        private string _Category = "";
        private long _Id = 0;
        /// <summary>
        /// A single string; SetTags stores it verbatim without splitting into separate tags.
        /// </summary>
        private string _Tags = "";
        private string _Description = "";

        /// <summary>Title.</summary>
        public string GetTitle() { return _Title; }

        /// <summary>Sets Title.</summary>
        public void SetTitle(string value) { _Title = value ?? ""; }

        /// <summary>Author.</summary>
        public string GetAuthor() { return _Author; }

        /// <summary>Sets Author.</summary>
        public void SetAuthor(string value) { _Author = value ?? ""; }

        /// <summary>Category.</summary>
        public string GetCategory() { return _Category; }

        /// <summary>Sets Category.</summary>
        public void SetCategory(string value) { _Category = value ?? ""; }

        /// <summary>Id.</summary>
        public long GetId() { return _Id; }

        /// <summary>Sets Id.</summary>
        public void SetId(long value) { _Id = value; }

        /// <summary>Tags.</summary>
        public string GetTags() { return _Tags; }

        /// <summary>Sets Tags.</summary>
        public void SetTags(string value) { _Tags = value ?? ""; }

        /// <summary>Description.</summary>
        public string GetDescription() { return _Description; }

        /// <summary>Sets Description.</summary>
        public void SetDescription(string value) { _Description = value ?? ""; }
    }

    /// <summary>Record VaultInfo.</summary>
    internal partial class VaultInfo
    {
        /// <summary>
        /// VaultInfo holds six fields; dates are text and _Size is a long, while _ArchiveCount is
        /// an int.
        /// </summary>
        private string _CreationDate = "";
        private string _LastInventoryDate = "";
        /// <summary>
        /// An int count stored as given, with no sign check.
        /// </summary>
        private int _ArchiveCount = 0;
        private long _Size = 0;
        /// <summary>
        /// Stored verbatim; the same field name appears in JobInfo, UploadInfo and PartInfo, but
        /// each instance keeps its own value with no link between them.
        /// </summary>
        private string _VaultArn = "";
        /// <summary>
        /// Kept separately from _VaultArn; neither is derived from the other.
        /// </summary>
        private string _VaultName = "";

        /// <summary>CreationDate.</summary>
        public string GetCreationDate() { return _CreationDate; }

        /// <summary>Sets CreationDate.</summary>
        public void SetCreationDate(string value) { _CreationDate = value ?? ""; }

        /// <summary>LastInventoryDate.</summary>
        public string GetLastInventoryDate() { return _LastInventoryDate; }

        /// <summary>Sets LastInventoryDate.</summary>
        public void SetLastInventoryDate(string value) { _LastInventoryDate = value ?? ""; }

        /// <summary>ArchiveCount.</summary>
        public int GetArchiveCount() { return _ArchiveCount; }

        /// <summary>Sets ArchiveCount.</summary>
        public void SetArchiveCount(int value) { _ArchiveCount = value; }

        /// <summary>Size.</summary>
        public long GetSize() { return _Size; }

        /// <summary>Sets Size.</summary>
        public void SetSize(long value) { _Size = value; }

        /// <summary>VaultArn.</summary>
        public string GetVaultArn() { return _VaultArn; }

        /// <summary>Sets VaultArn.</summary>
        public void SetVaultArn(string value) { _VaultArn = value ?? ""; }

        /// <summary>VaultName.</summary>
        public string GetVaultName() { return _VaultName; }

        /// <summary>Sets VaultName.</summary>
        public void SetVaultName(string value) { _VaultName = value ?? ""; }
    }

    /// <summary>Record JobInfo.</summary>
    internal partial class JobInfo
    {
        /// <summary>
        /// JobInfo holds sixteen fields; _Completed is a separate flag that no setter ties to
        /// _CompletionDate or _StatusCode, so a job can be stored as completed with an empty
        /// completion date.
        /// </summary>
        private int _Action = 0;
        /// <summary>
        /// Stored as given text, separate from _JobId.
        /// </summary>
        private string _ArchiveId = "";
        /// <summary>
        /// _ArchiveSize and _InventorySize are independent longs stored without bounds.
        /// </summary>
        private long _ArchiveSize = 0;
        /// <summary>
        /// _ArchiveTreeHash and _TreeHash are two distinct hash strings, each stored as given;
        /// nothing here computes or compares them.
        /// </summary>
        private string _ArchiveTreeHash = "";
        private bool _Completed = false;
        /// <summary>
        /// Kept as text, separate from _CreationDate; no ordering between the two is checked.
        /// </summary>
        private string _CompletionDate = "";
        private string _CreationDate = "";
        private long _InventorySize = 0;
        private string _Description = "";
        private string _JobId = "";
        /// <summary>
        /// Held as one string and read through GetRetrievalByteRange; no parsing into start and end
        /// numbers happens here.
        /// </summary>
        private string _RetrievalByteRange = "";
        private string _TreeHash = "";
        private string _SnsTopic = "";
        /// <summary>
        /// A raw int stored by SetStatusCode, with no link to _StatusMessage.
        /// </summary>
        private int _StatusCode = 0;
        /// <summary>
        /// Stored as given text, null becoming an empty string.
        /// </summary>
        private string _StatusMessage = "";
        private string _VaultArn = "";

        /// <summary>Action.</summary>
        public int GetAction() { return _Action; }

        /// <summary>Sets Action.</summary>
        public void SetAction(int value) { _Action = value; }

        /// <summary>ArchiveId.</summary>
        public string GetArchiveId() { return _ArchiveId; }

        /// <summary>Sets ArchiveId.</summary>
        public void SetArchiveId(string value) { _ArchiveId = value ?? ""; }

        /// <summary>ArchiveSize.</summary>
        public long GetArchiveSize() { return _ArchiveSize; }

        /// <summary>Sets ArchiveSize.</summary>
        public void SetArchiveSize(long value) { _ArchiveSize = value; }

        /// <summary>ArchiveTreeHash.</summary>
        public string GetArchiveTreeHash() { return _ArchiveTreeHash; }

        /// <summary>Sets ArchiveTreeHash.</summary>
        public void SetArchiveTreeHash(string value) { _ArchiveTreeHash = value ?? ""; }

        /// <summary>Completed.</summary>
        public bool IsCompleted() { return _Completed; }

        /// <summary>Sets Completed.</summary>
        public void SetCompleted(bool value) { _Completed = value; }

        /// <summary>CompletionDate.</summary>
        public string GetCompletionDate() { return _CompletionDate; }

        /// <summary>Sets CompletionDate.</summary>
        public void SetCompletionDate(string value) { _CompletionDate = value ?? ""; }

        /// <summary>CreationDate.</summary>
        public string GetCreationDate() { return _CreationDate; }

        /// <summary>Sets CreationDate.</summary>
        public void SetCreationDate(string value) { _CreationDate = value ?? ""; }

        /// <summary>InventorySize.</summary>
        public long GetInventorySize() { return _InventorySize; }

        /// <summary>Sets InventorySize.</summary>
        public void SetInventorySize(long value) { _InventorySize = value; }

        /// <summary>Description.</summary>
        public string GetDescription() { return _Description; }

        /// <summary>Sets Description.</summary>
        public void SetDescription(string value) { _Description = value ?? ""; }

        /// <summary>JobId.</summary>
        public string GetJobId() { return _JobId; }

        /// <summary>Sets JobId.</summary>
        public void SetJobId(string value) { _JobId = value ?? ""; }

        /// <summary>RetrievalByteRange.</summary>
        public string GetRetrievalByteRange() { return _RetrievalByteRange; }

        /// <summary>TreeHash.</summary>
        public string GetTreeHash() { return _TreeHash; }

        /// <summary>Sets TreeHash.</summary>
        public void SetTreeHash(string value) { _TreeHash = value ?? ""; }

        /// <summary>SnsTopic.</summary>
        public string GetSnsTopic() { return _SnsTopic; }

        /// <summary>Sets SnsTopic.</summary>
        public void SetSnsTopic(string value) { _SnsTopic = value ?? ""; }

        /// <summary>StatusCode.</summary>
        public int GetStatusCode() { return _StatusCode; }

        /// <summary>Sets StatusCode.</summary>
        public void SetStatusCode(int value) { _StatusCode = value; }

        /// <summary>StatusMessage.</summary>
        public string GetStatusMessage() { return _StatusMessage; }

        /// <summary>Sets StatusMessage.</summary>
        public void SetStatusMessage(string value) { _StatusMessage = value ?? ""; }

        /// <summary>VaultArn.</summary>
        public string GetVaultArn() { return _VaultArn; }

        /// <summary>Sets VaultArn.</summary>
        public void SetVaultArn(string value) { _VaultArn = value ?? ""; }
    }

    /// <summary>Record UploadInfo.</summary>
    internal partial class UploadInfo
    {
        /// <summary>
        /// UploadInfo holds five fields; _PartSizeMb is an int stored as given, with no conversion
        /// to any other unit here.
        /// </summary>
        private string _Description = "";
        private string _CreationDate = "";
        /// <summary>
        /// Stored verbatim; the same name in PartInfo and ListEntry holds a separate value per
        /// instance.
        /// </summary>
        private string _UploadId = "";
        private string _VaultArn = "";
        /// <summary>
        /// No lower bound is enforced; SetPartSizeMb(0) and a never-set value both read as 0.
        /// </summary>
        private int _PartSizeMb = 0;

        /// <summary>Description.</summary>
        public string GetDescription() { return _Description; }

        /// <summary>Sets Description.</summary>
        public void SetDescription(string value) { _Description = value ?? ""; }

        /// <summary>CreationDate.</summary>
        public string GetCreationDate() { return _CreationDate; }

        /// <summary>Sets CreationDate.</summary>
        public void SetCreationDate(string value) { _CreationDate = value ?? ""; }

        /// <summary>UploadId.</summary>
        public string GetUploadId() { return _UploadId; }

        /// <summary>Sets UploadId.</summary>
        public void SetUploadId(string value) { _UploadId = value ?? ""; }

        /// <summary>VaultArn.</summary>
        public string GetVaultArn() { return _VaultArn; }

        /// <summary>Sets VaultArn.</summary>
        public void SetVaultArn(string value) { _VaultArn = value ?? ""; }

        /// <summary>PartSizeMb.</summary>
        public int GetPartSizeMb() { return _PartSizeMb; }

        /// <summary>Sets PartSizeMb.</summary>
        public void SetPartSizeMb(int value) { _PartSizeMb = value; }
    }

    /// <summary>Record PartInfo.</summary>
    internal partial class PartInfo
    {
        /// <summary>
        /// PartInfo holds seven fields; _Start and _Length are independent longs and no method
        /// computes the end of the range, which for start 1,048,576 and length 1,048,576 would be
        /// byte 2,097,151 inclusive.
        /// </summary>
        private string _Description = "";
        private string _CreationDate = "";
        private string _UploadId = "";
        /// <summary>
        /// A long with no sign check, read through GetLength.
        /// </summary>
        private long _Length = 0;
        /// <summary>
        /// Set by SetStart; no check keeps it non-negative.
        /// </summary>
        private long _Start = 0;
        private string _VaultArn = "";
        /// <summary>
        /// Stored as given text; not computed from any content here.
        /// </summary>
        private string _TreeHash = "";

        /// <summary>Description.</summary>
        public string GetDescription() { return _Description; }

        /// <summary>Sets Description.</summary>
        public void SetDescription(string value) { _Description = value ?? ""; }

        /// <summary>CreationDate.</summary>
        public string GetCreationDate() { return _CreationDate; }

        /// <summary>Sets CreationDate.</summary>
        public void SetCreationDate(string value) { _CreationDate = value ?? ""; }

        /// <summary>UploadId.</summary>
        public string GetUploadId() { return _UploadId; }

        /// <summary>Sets UploadId.</summary>
        public void SetUploadId(string value) { _UploadId = value ?? ""; }

        /// <summary>Length.</summary>
        public long GetLength() { return _Length; }

        /// <summary>Sets Length.</summary>
        public void SetLength(long value) { _Length = value; }

        /// <summary>Sets Start.</summary>
        public void SetStart(long value) { _Start = value; }

        /// <summary>VaultArn.</summary>
        public string GetVaultArn() { return _VaultArn; }

        /// <summary>Sets VaultArn.</summary>
        public void SetVaultArn(string value) { _VaultArn = value ?? ""; }

        /// <summary>TreeHash.</summary>
        public string GetTreeHash() { return _TreeHash; }

        /// <summary>Sets TreeHash.</summary>
        public void SetTreeHash(string value) { _TreeHash = value ?? ""; }
    }

    /// <summary>Record NotificationConfig.</summary>
    internal partial class NotificationConfig
    {
        /// <summary>
        /// NotificationConfig holds two fields that Clear resets together; _Events is a single raw
        /// int, stored whole by SetEvents.
        /// </summary>
        private string _SnsTopic = "";
        /// <summary>
        /// Any int value round-trips unchanged through SetEvents and GetEvents.
        /// </summary>
        private int _Events = 0;

        /// <summary>SnsTopic.</summary>
        public string GetSnsTopic() { return _SnsTopic; }

        /// <summary>Sets SnsTopic.</summary>
        public void SetSnsTopic(string value) { _SnsTopic = value ?? ""; }

        /// <summary>Events.</summary>
        public int GetEvents() { return _Events; }

        /// <summary>Sets Events.</summary>
        public void SetEvents(int value) { _Events = value; }

        /// <summary>Clears all fields.</summary>
        public void Clear()
        {
            // Both fields return to their initializer values, so after Clear GetSnsTopic returns
            // an empty string and GetEvents returns 0.
            _SnsTopic = "";
            _Events = 0;
        }
    }

    /// <summary>Record AboutInfo.</summary>
    internal partial class AboutInfo
    {
        /// <summary>
        /// AboutInfo holds eight fields with a Clear and Reset; the usage longs are independent, so
        /// nothing checks that _UsageInDrive plus _UsageInDriveTrash stays within _Usage or _Limit.
        /// </summary>
        private bool _CanCreateDrives = false;
        /// <summary>
        /// Stored as given, separate from _EmailAddress.
        /// </summary>
        private string _DisplayName = "";
        private string _EmailAddress = "";
        /// <summary>
        /// A long stored as given by SetLimit, with no sign check.
        /// </summary>
        private long _Limit = 0;
        private string _PermissionId = "";
        /// <summary>
        /// _Usage, _UsageInDrive and _UsageInDriveTrash are set separately and never summed here.
        /// </summary>
        private long _Usage = 0;
        private long _UsageInDrive = 0;
        private long _UsageInDriveTrash = 0;

        /// <summary>Sets CanCreateDrives.</summary>
        public void SetCanCreateDrives(bool value) { _CanCreateDrives = value; }

        /// <summary>DisplayName.</summary>
        public string GetDisplayName() { return _DisplayName; }

        /// <summary>Sets DisplayName.</summary>
        public void SetDisplayName(string value) { _DisplayName = value ?? ""; }

        /// <summary>EmailAddress.</summary>
        public string GetEmailAddress() { return _EmailAddress; }

        /// <summary>Sets EmailAddress.</summary>
        public void SetEmailAddress(string value) { _EmailAddress = value ?? ""; }

        /// <summary>Sets Limit.</summary>
        public void SetLimit(long value) { _Limit = value; }

        /// <summary>Sets PermissionId.</summary>
        public void SetPermissionId(string value) { _PermissionId = value ?? ""; }

        /// <summary>Sets Usage.</summary>
        public void SetUsage(long value) { _Usage = value; }

        /// <summary>Sets UsageInDrive.</summary>
        public void SetUsageInDrive(long value) { _UsageInDrive = value; }

        /// <summary>Sets UsageInDriveTrash.</summary>
        public void SetUsageInDriveTrash(long value) { _UsageInDriveTrash = value; }

        /// <summary>Clears all fields.</summary>
        public void Clear()
        {
            // Each line restores an initializer value; a field added to AboutInfo without a line
            // here would survive Clear.
            _CanCreateDrives = false;
            _DisplayName = "";
            _EmailAddress = "";
            _Limit = 0;
            _PermissionId = "";
            _Usage = 0;
            _UsageInDrive = 0;
            // Last reset; after it every declared field equals its starting value.
            _UsageInDriveTrash = 0;
        }
        /// <summary>
        /// Second name for Clear with identical effect.
        /// </summary>
        public void Reset() { Clear(); }
    }

    /// <summary>Record ListEntry.</summary>
    internal partial class ListEntry
    {
        /// <summary>
        /// ListEntry holds eleven fields; the bool _IsLatest is read through IsIsLatest, the Is
        /// prefix followed by the field's own name. RequestContext derives from this class with no
        /// members of its own, so each RequestContext carries exactly these fields and accessors.
        /// </summary>
        private string _Key = "";
        /// <summary>
        /// Stored verbatim, quotes included if passed.
        /// </summary>
        private string _ETag = "";
        /// <summary>
        /// Kept as text; no parsing happens on set.
        /// </summary>
        private string _LastModified = "";
        /// <summary>
        /// A long size with no sign check.
        /// </summary>
        private long _Size = 0;
        private string _StorageClass = "";
        private string _OwnerName = "";
        private string _OwnerId = "";
        /// <summary>
        /// Stored as given; an empty string is both the starting value and what a null set
        /// produces.
        /// </summary>
        private string _UploadId = "";
        /// <summary>
        /// Independent of _DeleteMarker and _VersionId; no setter keeps them consistent.
        /// </summary>
        private bool _IsLatest = false;
        private string _VersionId = "";
        /// <summary>
        /// Starts false; IsDeleteMarker returns the stored flag directly.
        /// </summary>
        private bool _DeleteMarker = false;

        /// <summary>Key.</summary>
        public string GetKey() { return _Key; }

        /// <summary>Sets Key.</summary>
        public void SetKey(string value) { _Key = value ?? ""; }

        /// <summary>ETag.</summary>
        public string GetETag() { return _ETag; }

        /// <summary>Sets ETag.</summary>
        public void SetETag(string value) { _ETag = value ?? ""; }

        /// <summary>LastModified.</summary>
        public string GetLastModified() { return _LastModified; }

        /// <summary>Sets LastModified.</summary>
        public void SetLastModified(string value) { _LastModified = value ?? ""; }

        /// <summary>Size.</summary>
        public long GetSize() { return _Size; }

        /// <summary>Sets Size.</summary>
        public void SetSize(long value) { _Size = value; }

        /// <summary>StorageClass.</summary>
        public string GetStorageClass() { return _StorageClass; }

        /// <summary>Sets StorageClass.</summary>
        public void SetStorageClass(string value) { _StorageClass = value ?? ""; }

        /// <summary>OwnerName.</summary>
        public string GetOwnerName() { return _OwnerName; }

        /// <summary>Sets OwnerName.</summary>
        public void SetOwnerName(string value) { _OwnerName = value ?? ""; }

        /// <summary>OwnerId.</summary>
        public string GetOwnerId() { return _OwnerId; }

        /// <summary>Sets OwnerId.</summary>
        public void SetOwnerId(string value) { _OwnerId = value ?? ""; }

        /// <summary>UploadId.</summary>
        public string GetUploadId() { return _UploadId; }

        /// <summary>Sets UploadId.</summary>
        public void SetUploadId(string value) { _UploadId = value ?? ""; }

        /// <summary>IsLatest.</summary>
        public bool IsIsLatest() { return _IsLatest; }

        /// <summary>Sets IsLatest.</summary>
        public void SetIsLatest(bool value) { _IsLatest = value; }

        /// <summary>VersionId.</summary>
        public string GetVersionId() { return _VersionId; }

        /// <summary>Sets VersionId.</summary>
        public void SetVersionId(string value) { _VersionId = value ?? ""; }

        /// <summary>DeleteMarker.</summary>
        public bool IsDeleteMarker() { return _DeleteMarker; }

        /// <summary>Sets DeleteMarker.</summary>
        public void SetDeleteMarker(bool value) { _DeleteMarker = value; }
    }

    /// <summary>Record RequestOptions.</summary>
    internal partial class RequestOptions
    {
        /// <summary>
        /// RequestOptions holds four strings; ConfigSection derives from it and adds nothing, so a
        /// ConfigSection can be passed wherever a RequestOptions is expected and uses these same
        /// setters.
        /// </summary>
        private string _Name = "";
        private string _CreationDate = "";
        private string _OwnerName = "";
        /// <summary>
        /// _OwnerId and _OwnerName are set separately and can disagree.
        /// </summary>
        private string _OwnerId = "";

        /// <summary>Name.</summary>
        public string GetName() { return _Name; }

        /// <summary>Sets Name.</summary>
        public void SetName(string value) { _Name = value ?? ""; }

        /// <summary>CreationDate.</summary>
        public string GetCreationDate() { return _CreationDate; }

        /// <summary>Sets CreationDate.</summary>
        public void SetCreationDate(string value) { _CreationDate = value ?? ""; }

        /// <summary>OwnerName.</summary>
        public string GetOwnerName() { return _OwnerName; }

        /// <summary>Sets OwnerName.</summary>
        public void SetOwnerName(string value) { _OwnerName = value ?? ""; }

        /// <summary>OwnerId.</summary>
        public string GetOwnerId() { return _OwnerId; }

        /// <summary>Sets OwnerId.</summary>
        public void SetOwnerId(string value) { _OwnerId = value ?? ""; }
    }

    /// <summary>Record ResponseContext.</summary>
    internal partial class ResponseContext
    {
        /// <summary>
        /// ResponseContext holds seven fields; _PartNumber is an int stored as given, with no lower
        /// bound, and the other six reuse names from ListEntry but belong to a separate type with
        /// no shared base.
        /// </summary>
        private int _PartNumber = 0;
        private string _ETag = "";
        private string _LastModified = "";
        /// <summary>
        /// A long stored as given, with no sign check.
        /// </summary>
        private long _Size = 0;
        private string _Key = "";
        private string _OwnerName = "";
        /// <summary>
        /// Stored as given; null becomes an empty string.
        /// </summary>
        private string _OwnerId = "";

        /// <summary>PartNumber.</summary>
        public int GetPartNumber() { return _PartNumber; }

        /// <summary>Sets PartNumber.</summary>
        public void SetPartNumber(int value) { _PartNumber = value; }

        /// <summary>ETag.</summary>
        public string GetETag() { return _ETag; }

        /// <summary>Sets ETag.</summary>
        public void SetETag(string value) { _ETag = value ?? ""; }

        /// <summary>LastModified.</summary>
        public string GetLastModified() { return _LastModified; }

        /// <summary>Sets LastModified.</summary>
        public void SetLastModified(string value) { _LastModified = value ?? ""; }

        /// <summary>Size.</summary>
        public long GetSize() { return _Size; }

        /// <summary>Sets Size.</summary>
        public void SetSize(long value) { _Size = value; }

        /// <summary>Key.</summary>
        public string GetKey() { return _Key; }

        /// <summary>Sets Key.</summary>
        public void SetKey(string value) { _Key = value ?? ""; }

        /// <summary>OwnerName.</summary>
        public string GetOwnerName() { return _OwnerName; }

        /// <summary>Sets OwnerName.</summary>
        public void SetOwnerName(string value) { _OwnerName = value ?? ""; }

        /// <summary>OwnerId.</summary>
        public string GetOwnerId() { return _OwnerId; }

        /// <summary>Sets OwnerId.</summary>
        public void SetOwnerId(string value) { _OwnerId = value ?? ""; }
    }

    /// <summary>Record RequestContext.</summary>
    internal partial class RequestContext : ListEntry
    {
    }

    /// <summary>Record ConfigSection.</summary>
    internal partial class ConfigSection : RequestOptions
    {
    }

}
