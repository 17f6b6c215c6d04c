/*
 * Maps remote paths of the form bucket/object onto the storage base. Each method splits the path
 * with PathParser.SplitPath, selects the bucket and then deletes, fetches, lists, creates or
 * removes. An empty bucket part raises 604 through SelectBucket, except in MakeDirectories, which
 * calls ConfigureServiceProvider instead. Renaming is refused with 601.
 */
using App.Uploads;

namespace App.Uploads
{
	internal sealed class IbmStorageClient : IbmStorageBase
	{
		private TransferController controller;

		public IbmStorageClient(object owner, object context, TransferController controller) : base(owner, context)
		{
			this.controller = controller;
		}

		/// <summary>
		/// Any ProviderException from the metadata request counts as "absent".
		/// </summary>
		private bool ObjectExists(string objectName)
		{
			bool exists;
			try
			{
				this.GetObjectMetadata(objectName);
				exists = true;
			}
			catch (ProviderException)
			{
				exists = false;
			}
			return exists;
		}

		private void SelectBucket(TextBuilder bucket)
		{
			if (bucket.Length() == 0)
			{
				throw new ProviderException(604, "RemotePath must be specified.");
			}
			this.SetBucketName(bucket.GetString());
		}

		public void SetIfMatch(string remotePath)
		{
			TextBuilder bucket = new TextBuilder();
			TextBuilder objectName = new TextBuilder();
			PathParser.SplitPath(remotePath, bucket, objectName, true);
			this.SelectBucket(bucket);
			this.DeleteObject(objectName.GetString());
		}

		public void SetAccessKey(string remotePath)
		{
			TextBuilder bucket = new TextBuilder();
			TextBuilder objectName = new TextBuilder();
			PathParser.SplitPath(remotePath, bucket, objectName, true);
			this.SelectBucket(bucket);
			this.GetObject(objectName.GetString());
		}

		public void MakeDirectories(string remotePath, bool recursive)
		{
			TextBuilder bucket = new TextBuilder();
			TextBuilder prefix = new TextBuilder();
			PathParser.SplitPath(remotePath, bucket, prefix, true);
			// An empty bucket part means the whole service is addressed, not one bucket.
			if (bucket.Length() == 0)
			{
				this.ConfigureServiceProvider();
			}
			else
			{
				this.SetBucketName(bucket.GetString());
				if (!recursive)
				{
					// The base qualifier is needed because this class's own SetIfMatch deletes an
					// object.
					base.SetIfMatch("/");
				}
				// The prefix gets a trailing slash, so "bucket/photos" lists under "photos/".
				if (prefix.Length() > 0)
				{
					if (!prefix.EndsWith("/"))
					{
						prefix.Append("/");
					}
					this.SetMaxObjects(prefix.GetString());
					this.SetStorePrefixList(true);
				}
				try
				{
					bool hasMore;
					// ListUploads repeats until GetIncludeContentMd5 returns empty text. The
					// finally block clears all four settings, even after a failure, so later calls
					// start fresh.
					do
					{
						this.ListUploads();
						hasMore = this.TextLength(this.GetIncludeContentMd5()) > 0;
					}
					while (hasMore);
				}
				finally
				{
					base.SetIfMatch("");
					this.SetMaxObjects("");
					this.SetIncludeContentMd5("");
					this.SetStorePrefixList(false);
				}
			}
		}

		public void RemoveEmptyFolder(string remotePath)
		{
			TextBuilder bucket = new TextBuilder();
			TextBuilder objectName = new TextBuilder();
			PathParser.SplitPath(remotePath, bucket, objectName, true);
			this.SelectBucket(bucket);
			// A path that names only the bucket creates the bucket. Otherwise an object ending in
			// '/' is put, so "b/dir" creates "dir/".
			if (objectName.Length() == 0)
			{
				this.CreateBucket();
			}
			else
			{
				if (!objectName.EndsWith("/"))
				{
					objectName.Append("/");
				}
				this.PutObject(objectName.GetString());
			}
		}

		public void ClearFolder(string remotePath)
		{
			TextBuilder bucket = new TextBuilder();
			TextBuilder objectName = new TextBuilder();
			PathParser.SplitPath(remotePath, bucket, objectName, true);
			this.SelectBucket(bucket);
			if (objectName.Length() == 0)
			{
				// Deletes every listed ComposeObjects key, page by page until GetIncludeContentMd5
				// is empty, and then deletes the bucket.
				do
				{
				this.ListUploads();
				for (int i = 0; i < this.ComposeObjects().Size(); i++)
				{
					ListEntry entry = (ListEntry)this.ComposeObjects().ItemAt(i);
					this.DeleteObject(entry.GetKey());
				}
				}
				while (this.TextLength(this.GetIncludeContentMd5()) > 0);
				this.DeleteBucket();
			}
			else
			{
				if (!objectName.EndsWith("/"))
				{
					objectName.Append("/");
				}
				// Only the "name/" marker object is deleted. Objects under it are not touched.
				this.DeleteObject(objectName.GetString());
			}
		}

		public void InitiateUpload(string fromPath, string toPath)
		{
			throw new ProviderException(601, "RenameFile is not supported for IBMStorage.");
		}

		public void CreateFileNoOverwrite(string remotePath, bool overwrite)
		{
			TextBuilder bucket = new TextBuilder();
			TextBuilder objectName = new TextBuilder();
			PathParser.SplitPath(remotePath, bucket, objectName, true);
			this.SelectBucket(bucket);
			// The existence check costs one extra metadata request and runs only when overwrite is
			// false. A clash raises 608.
			if (!overwrite && this.ObjectExists(objectName.GetString()))
			{
				throw new ProviderException(608, "Item with the same name already exists.");
			}
			this.PutObject(objectName.GetString());
		}
	}
}
