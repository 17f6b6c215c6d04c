/*
 * Maps remote paths made of a bucket and an object name onto calls of the inherited storage
 * provider. Each public method splits its path with PathParser.SplitPath, selects the bucket on
 * the shared provider state, then calls the provider on the object part. UploadFolder sets listing
 * options on that shared state and clears them again in a finally block.
 */
namespace App.Uploads {
internal sealed class GoogleStorageClient : GoogleStorageProvider
{
	private TransferController controller;
	public GoogleStorageClient(object owner, object settings, TransferController transferController): base(owner, settings)
	{
		controller = transferController;
	}
	/// <summary>
	/// Any ProviderException from the metadata read is taken as "absent", so errors other than a
	/// missing object also yield false.
	/// </summary>
	private
	bool ObjectExists(string objectName)
	{
		try
		{
			GetObjectMetadata(objectName);
			return true;
		}
		catch (ProviderException)
		{
		}
		return false;
	}

	private
	void SelectBucket(TextBuilder bucket)
	{
		// An empty bucket part is rejected with code 604 before the provider's bucket name is
		// changed.
		if (bucket.Length() == 0) throw new ProviderException(604, "RemotePath must be specified.");
		this.SetBucketName(bucket.GetString());
	}

	public
	void DeleteFile(string remotePath)
	{
		TextBuilder bucket = new TextBuilder();
		TextBuilder objectName = new TextBuilder();
		PathParser.SplitPath(remotePath, bucket, objectName, true);
		SelectBucket(bucket);
		DeleteObject(objectName.GetString());
	}

	public
	void DeleteFolder(string remotePath)
	{
		TextBuilder bucket = new TextBuilder();
		TextBuilder objectName = new TextBuilder();
		PathParser.SplitPath(remotePath, bucket, objectName, true);
		SelectBucket(bucket);
		GetObject(objectName.GetString());
	}

	public
	void UploadFolder(string remotePath, bool recursive)
	{
		TextBuilder bucket = new TextBuilder();
		TextBuilder prefix = new TextBuilder();
		PathParser.SplitPath(remotePath, bucket, prefix, true);
		if (bucket.Length() == 0)
		{
			ConfigureServiceProvider();
		}
		else 
		{
			this.SetBucketName(bucket.GetString());
			if (!recursive)
			{
				SetIfMatch("/");
			}
			if (prefix.Length() > 0)
			{
				// The prefix is made to end in a slash, so 'photos' becomes 'photos/'.
				if (!prefix.EndsWith("/"))
				{
					prefix.Append("/");
				}
				SetMaxObjects(prefix.GetString());
				SetStorePrefixList(true);
			}
			try
			{
				// ListUploads repeats as long as GetIncludeContentMd5 still returns text, so the
				// loop ends only once a call leaves that value empty.
				do
				{
					ListUploads();
				}while (this.TextLength(this.GetIncludeContentMd5()) > 0);
			}
			finally
			{
				// Runs even when a listing call throws, so the separator, prefix and flag do not
				// carry over into later calls.
				SetIfMatch("");
				SetMaxObjects("");
				SetIncludeContentMd5("");
				SetStorePrefixList(false);
			}
		}
	}

	public
	void RemoveFolder(string remotePath)
	{
		TextBuilder bucket = new TextBuilder();
		TextBuilder folder = new TextBuilder();
		PathParser.SplitPath(remotePath, bucket, folder, true);
		SelectBucket(bucket);
		// An empty folder part acts on the bucket itself; otherwise one key ending in a slash is
		// written.
		if (folder.Length() == 0)
		{
			CreateBucket();
		}
		else 
		{
			if (!folder.EndsWith("/"))
			{
				folder.Append("/");
			}
			PutObject(folder.GetString());
		}
	}

	public
	void ListObjects(string remotePath)
	{
		TextBuilder bucket = new TextBuilder();
		TextBuilder folder = new TextBuilder();
		PathParser.SplitPath(remotePath, bucket, folder, true);
		SelectBucket(bucket);
		if (folder.Length() == 0)
		{
			// With no folder part, the objects of every listed page are deleted first and then the bucket.
			do
			{
			ListUploads();
			for (int index = 0; index < this.ComposeObjects().Size(); index++)
			{
				DeleteObject(((ListEntry)this.ComposeObjects().ItemAt(index)).GetKey());
			}
			}
			while (TextLength(GetIncludeContentMd5()) > 0);
			DeleteBucket();
		}
		else 
		{
			if (!folder.EndsWith("/"))
			{
				folder.Append("/");
			}
			// Only the single key ending in a slash is deleted here, with no listing as in the
			// bucket branch.
			DeleteObject(folder.GetString());
		}
	}

	public
	void RenameFile(string remoteFile, string newName)
	{
		throw new ProviderException(601, "RenameFile is not supported for GoogleStorage.");
	}

    public
	void CopyFile(string remotePath, bool overwrite)
	{
		TextBuilder bucket = new TextBuilder();
		TextBuilder objectName = new TextBuilder();
		PathParser.SplitPath(remotePath, bucket, objectName, true);
		SelectBucket(bucket);
		// With overwrite set, the existence check is skipped; otherwise an existing object aborts
		// with code 608 and nothing is written.
		if (overwrite ? true : !this.ObjectExists(objectName.GetString()))
		{
			PutObject(objectName.GetString());
		}
		else 
		{
			throw new ProviderException(608, "Item with the same name already exists.");
		}
	}

}
}
