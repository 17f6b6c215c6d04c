/*
 * Specializes StorageClientBase for uploads by supplying factories for its three info types and
 * three EntryList instances, and by forwarding fragment and part-list events to the host when the
 * host implements IUploadListener. It also maps the StorageClass configuration property between a
 * numeric index and the text held in the inherited storageClassBuffer, while other properties go
 * to the base class.
 */
namespace App.Uploads {
	internal sealed class PartUploadHandler : StorageClientBase<RequestOptions, ListEntry, ResponseContext> {
	
		private EntryList objectListing = new EntryList();
		private EntryList composeList = new EntryList();
		private EntryList defaultList = new EntryList();
		private IUploadListener listener = null;

		public PartUploadHandler(object host, object context) : base(host, context, 0) {
			// If the host is not an IUploadListener, listener stays null and both Fire methods
			// below do nothing.
			if (host is IUploadListener) listener = (IUploadListener)host;
		}

		protected internal override RequestOptions CreateObjectInfo() {
			return new RequestOptions();
		}

		protected internal override ListEntry CreateObjectInfoFromListing() {
			return new ListEntry();
		}

		protected internal override ResponseContext CreatePartInfo() {
			return new ResponseContext();
		}

		protected internal override EntryList ObjectListing() {
			return objectListing;
		}

		protected internal override EntryList ComposeObjects() {
			return composeList;
		}

		protected internal override EntryList DefaultObjectList() {
			return defaultList;
		}
	
		/// <summary>
		/// A query returns the current index as text, while any other call applies the property's
		/// integer and returns an empty string; for example, a buffer holding GLACIER queries as
		/// "6".
		/// </summary>
		protected internal override string GetAttributeValue(ConfigProperty property) {
			if (property.IsNamed("StorageClass")) {
				if (property.IsQuery()) {
					return GetStorageClassIndex().ToString();
				}
				SetStorageClassIndex(property.GetIntValue());
			} else {
				return base.GetAttributeValue(property);
			}
			return "";
		}

		private int GetStorageClassIndex() {
			if (storageClassBuffer.EqualsText("REDUCED_REDUNDANCY")) {
				return 2;
			}
			if (storageClassBuffer.EqualsText("STANDARD_IA")) {
				return 3;
			}
			if (storageClassBuffer.EqualsText("ONEZONE_IA")) {
				return 4;
			}
			if (storageClassBuffer.EqualsText("INTELLIGENT_TIERING")) {
				return 5;
			}
			if (storageClassBuffer.EqualsText("GLACIER")) {
				return 6;
			}
			if (storageClassBuffer.EqualsText("DEEP_ARCHIVE")) {
				return 7;
			}
			// Any text not listed above, including an empty buffer, maps to 1.
			return 1;
		}

		private void SetStorageClassIndex(int storageClass) {
			switch(storageClass) {
			case 2:
				storageClassBuffer.Assign("REDUCED_REDUNDANCY");
				break;
			case 3:
				storageClassBuffer.Assign("STANDARD_IA");
				break;
			case 4:
				storageClassBuffer.Assign("ONEZONE_IA");
				break;
			case 5:
				storageClassBuffer.Assign("INTELLIGENT_TIERING");
				break;
			case 6:
				storageClassBuffer.Assign("GLACIER");
				break;
			case 7:
				storageClassBuffer.Assign("DEEP_ARCHIVE");
				break;
			// Index 1 and every unknown number clear the buffer, which then reads back as 1.
			default:
				storageClassBuffer.Clear();
				break;
			}
		}
	
		public override void FireFragmentComplete(int fragment, int fragmentCount, bool[] interrupt) {
			if (listener != null) {
				listener.FireFragmentComplete(fragment,fragmentCount,interrupt);
			}
		}

		public override void FirePartList(int partNumber, string eTag, string lastModified, long size, string checksum, string ownerId, string ownerName) {
			if (listener != null) {
				listener.FirePartList(partNumber,eTag,lastModified,size,checksum,ownerId,ownerName);
			}
		}
	}
}
