/*
 * Provides the object and part info types that StorageClientBase works with for this provider, and
 * owns the three entry lists the base reads back. It refuses a fixed set of config property names
 * and relays fragment and part events to an owner that implements ILinodeListener.
 */
using App.Uploads;

namespace App.Uploads
{
	internal class LinodeStorageBase : StorageClientBase<RequestOptions, ListEntry, ResponseContext>
	{
		private EntryList objectListing = new EntryList();

		private EntryList composeObjects = new EntryList();

		private EntryList defaultObjects = new EntryList();

		private ILinodeListener listener = null;

		public LinodeStorageBase(object owner, object context) : base(owner, context, 9)
		{
			// With any other owner the listener stays null and events are dropped.
			if (owner is ILinodeListener)
			{
				this.listener = (ILinodeListener)owner;
			}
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
			return this.objectListing;
		}

		protected internal override EntryList ComposeObjects()
		{
			return this.composeObjects;
		}

		protected internal override EntryList DefaultObjectList()
		{
			return this.defaultObjects;
		}

		/// <summary>
		/// Raises error 202 for five property names, whether queried or set, before the base
		/// handler sees them. All other names go to the base.
		/// </summary>
		protected internal override string GetAttributeValue(ConfigProperty property)
		{
			bool supported = !property.IsNamed("EnableTransferAcceleration") && !property.IsNamed("UseTransferAcceleration") && !property.IsNamed("ProductToken") && !property.IsNamed("UserToken") && !property.IsNamed("UseServerSideEncryption");
			if (!supported)
			{
				throw new ProviderException(202, "Unknown config property name \"" + property.GetName() + "\".");
			}
			return base.GetAttributeValue(property);
		}

		/// <summary>
		/// The interrupt array is passed on, so the listener can set its flag for the caller.
		/// </summary>
		public override void FireFragmentComplete(int fragmentNumber, int fragmentCount, bool[] interrupt)
		{
			if (this.listener != null)
			{
				this.listener.FireFragmentComplete(fragmentNumber, fragmentCount, interrupt);
			}
		}

		public override void FirePartList(int partNumber, string objectName, string etag, long size, string lastModified, string uploadId, string data)
		{
			if (this.listener != null)
			{
				this.listener.FirePartList(partNumber, objectName, etag, size, lastModified, uploadId, data);
			}
		}
	}
}
