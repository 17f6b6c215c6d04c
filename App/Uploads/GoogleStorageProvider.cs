/*
 * Adapts the generic storage client base to one object-storage service by supplying its own
 * info-object factories and three listing collections. Configuration goes through
 * GetAttributeValue, which handles the access key, secret key and storage class itself. It rejects
 * a fixed set of names with code 202 and hands any other name to the base class. The storage class
 * is held as text and exposed as a numeric code through the paired private converters.
 */
namespace App.Uploads {
/// <summary>
/// Object-storage provider; it supplies its own listing types and maps storage classes to numeric
/// codes.
/// </summary>
internal class GoogleStorageProvider : StorageClientBase <ConfigSection, RequestContext, ResponseContext>
{
	internal static byte[] ChunkBuffer;
	/// <summary>
	/// Each list is created once per instance, and its accessor below returns that same object on
	/// every call, so callers see whatever earlier operations left in it.
	/// </summary>
	private EntryList objectListing = new EntryList();
	private EntryList composeList = new EntryList();
	private EntryList defaultList = new EntryList();
	public GoogleStorageProvider(object owner, object settings): base(owner, settings, 2)
	{
	}
	protected internal override ConfigSection CreateObjectInfo()
	{
		return new ConfigSection();
	}
	protected internal override RequestContext CreateObjectInfoFromListing()
	{
		return new RequestContext();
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
		return composeList;
	}
	protected internal override EntryList DefaultObjectList()
	{
		return defaultList;
	}
    protected internal override string GetAttributeValue(ConfigProperty property)
	{
		if (property.IsNamed("AccessKey"))
		{
			// Each named property is read when it carries no value and written when it does; a
			// write falls through to return an empty string.
			if (property.IsQuery()) return GetAccessKey();
			SetAccessKey(property.GetValue());
		}
		else if (property.IsNamed("SecretKey"))
		{
			if (property.IsQuery()) return GetSessionToken();
			SetSessionToken(property.GetValue());
		}
		else if (property.IsNamed("StorageClass"))
		{
			// A query returns the numeric code as text; for example, a stored "NEARLINE" reads
			// back as "4".
			if (property.IsQuery()) return "" + GetStorageClass();
			this.SetStorageClass(property.GetIntValue());
		}
		else if (property.IsNamed("CopyPartRange") || property.IsNamed("EnableTransferAcceleration") || property.IsNamed("IncludePartMD5") || property.IsNamed("MaxParts") || property.IsNamed("PartNumberMarker") || property.IsNamed("ProductToken") || property.IsNamed("ResponseCacheControl") || property.IsNamed("ResponseContentDisposition") || property.IsNamed("ResponseContentEncoding") || property.IsNamed("ResponseContentLanguage") || property.IsNamed("ResponseContentType") || property.IsNamed("ResponseExpires") || property.IsNamed("SessionToken") || property.IsNamed("SimpleUploadLimit") || property.IsNamed("UserToken") || property.IsNamed("UseServerSideEncryption") || property.IsNamed("UseTransferAcceleration"))
		{
			throw new ProviderException(202, "Unknown config property name \"" + property.GetName() + "\".");
		}
		else
		{
			return base.GetAttributeValue(property);
		}
		return "";
	}
	private
	int GetStorageClass()
	{
		// Unrecognised or empty classes read as 1, matching the default branch of SetStorageClass,
		// which clears the value.
		if (storageClassBuffer.EqualsText("MULTI_REGIONAL")) return 2;
		if (storageClassBuffer.EqualsText("REGIONAL")) return 3;
		if (storageClassBuffer.EqualsText("NEARLINE")) return 4;
		if (storageClassBuffer.EqualsText("COLDLINE")) return 5;
		return 1;
	}
	private
	void SetStorageClass(int storageClass)
	{
		// Only codes 2 to 5 round-trip; writing 1, 0 or 9 clears the buffer, which then reads back
		// as 1.
		switch (storageClass)
		{
			case 2:
				storageClassBuffer.Assign("MULTI_REGIONAL");
				break;
			case 3:
				storageClassBuffer.Assign("REGIONAL");
				break;
			case 4:
				storageClassBuffer.Assign("NEARLINE");
				break;
			case 5:
				storageClassBuffer.Assign("COLDLINE");
				break;
			default :
				storageClassBuffer.Clear();
				break;
		}
	}
	/// <summary>
	/// Part-list events are ignored: the empty body discards every argument.
	/// </summary>
	public override void FirePartList(int partNumber, string objectName, string eTag, long size, string lastModified, string uploadId, string checksum)
	{
	}

}
}
