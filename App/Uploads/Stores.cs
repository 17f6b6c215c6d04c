/*
 * Maps slash-separated paths onto three cloud storage clients: blob containers, file shares and
 * buckets. Each public method splits its path into a first part naming the container, share or
 * bucket and a remainder naming an item. It then selects or resolves that first part on the
 * inherited client and issues one client call; an empty remainder usually makes the call act on
 * the container, share or bucket itself. Most listings page until the client's marker or cursor
 * comes back empty, and prefix and delimiter settings made for a listing are reset in a finally
 * block so later calls see no filter. BucketStore keeps a name-to-id cache that its resolver and
 * bucket creation fill and that bucket deletion empties.
 */
using System;
using nsoftware.IPWorksCloud;

namespace App.Uploads
{
	/// <summary>
	/// Wraps BlobClient with path-based operations; every public path is split by PathParser.SplitPath into
	/// a container part and a blob-name part.
	/// </summary>
	internal sealed class AzureBlobStore : BlobClient
	{
		/// <summary>
		/// Set true only while BlobExists probes a blob or DeleteDirectoryRecursive lists a prefix.
		/// </summary>
		public bool IsBusy;
		public AzureBlobStore(object owner, object config) : base(owner, config)
		{
			IsBusy = false;
		}
		/// <summary>
		/// Probes with GetBlobMetadata in the selected container; any ProviderException, whatever
		/// its cause, reads as absent, so a missing blob and a failed request both give false.
		/// </summary>
		private bool BlobExists(string blobName)
		{
			bool exists = false;
			IsBusy = true;
			try
			{
				GetBlobMetadata(blobName);
				exists = true;
			}
			catch (ProviderException)
			{
			}
			IsBusy = false;
			return exists;
		}
		/// <summary>
		/// Rejects an empty container part with code 604 before any request is made, so every
		/// caller fails fast on a path with no container.
		/// </summary>
		private void SelectContainer(TextBuilder container)
		{
			if (container.Length() == 0) throw new ProviderException(604, "RemotePath must be specified.");
			SetContainerName(container.GetString());
		}
		/// <summary>
		/// Deletes the named blob; the path must carry both a container and a name, and either part
		/// being empty raises 604.
		/// </summary>
		public void SetClientRequestId(string path)
		{
			TextBuilder container = new TextBuilder();
			TextBuilder name = new TextBuilder();
			PathParser.SplitPath(path, container, name, true);
			SelectContainer(container);
			if (name.Length() == 0) throw new ProviderException(604, "Invalid file name.");
			DeleteBlob(name.GetString(), 0);
		}
		/// <summary>
		/// Downloads the named blob after the same container and name checks as SetClientRequestId.
		/// </summary>
		public void SetMarker(string path)
		{
			TextBuilder container = new TextBuilder();
			TextBuilder name = new TextBuilder();
			PathParser.SplitPath(path, container, name, true);
			SelectContainer(container);
			if (name.Length() == 0) throw new ProviderException(604, "Invalid file name.");
			DownloadBlob(name.GetString());
		}
		public void PurgeDirectory(string path, bool recursive)
		{
			TextBuilder container = new TextBuilder();
			TextBuilder prefix = new TextBuilder();
			PathParser.SplitPath(path, container, prefix, true);
			// With no container part, the account's containers are listed page by page until
			// GetContainerMarker returns empty text; unlike the other methods, this case raises no
			// 604.
			bool flag = !(container.Length() == 0);
			if (!flag)
			{
				do
				{
					ListContainersPage();
					flag = this.TextLength(this.GetContainerMarker()) > 0;
				}
				while(flag);
			}
			else
			{
				SetContainerName(container.GetString());
				flag = recursive;
				// Non-recursive listings use "/" as the delimiter so that only one level below the
				// prefix comes back.
				if (!flag)
				{
					SetDelimiter("/");
				}
				// A non-empty prefix gets a trailing "/" so it matches only that folder: "docs"
				// becomes "docs/", which no longer matches a sibling blob such as "docs2/a".
				flag = prefix.Length() <= 0;
				if (!flag)
				{
					flag = prefix.EndsWith("/");
					if (!flag)
					{
						prefix.Append("/");
					}
					this.SetPrefix(prefix.GetString());
					this.SetStorePrefixList(true);
				}
				try
				{
					do
					{
						ListBlobs();
						flag = this.TextLength(GetMarker()) > 0;
					}
					while(flag);
				}
				finally
				{
					// Resetting the delimiter, prefix and prefix-list flag here keeps a finished
					// or failed listing from filtering the next call on this client.
					SetDelimiter("");
					this.SetPrefix("");
					this.SetStorePrefixList(false);
				}
			}
		}
		/// <summary>
		/// With no name part, the container itself is created; otherwise a blob whose name ends in
		/// "/" is put as the folder marker, so name part "docs" yields blob "docs/".
		/// </summary>
		public void ClearDirectory(string path)
		{
			TextBuilder container = new TextBuilder();
			TextBuilder name = new TextBuilder();
			PathParser.SplitPath(path, container, name, true);
			SelectContainer(container);
			bool flag = !(name.Length() == 0);
			if (!flag) this.CreateContainer();
			else
			{
				flag = name.EndsWith("/");
				if (!flag)
				{
					name.Append("/");
				}
				this.PutBlob(name.GetString(), 0, -1L);
			}
		}
		/// <summary>
		/// With no directory part, the whole container is deleted; otherwise every blob under the
		/// "/"-terminated prefix is listed, deleted one by one, and the marker blob is deleted
		/// last.
		/// </summary>
		public void DeleteDirectoryRecursive(string path)
		{
			TextBuilder container = new TextBuilder();
			TextBuilder directory = new TextBuilder();
			PathParser.SplitPath(path, container, directory, true);
			SelectContainer(container);
			string blobName;
			int index;
			bool flag = !(directory.Length() == 0);
			if (!flag) DeleteContainer();
			else
			{
				flag = directory.EndsWith("/");
				if (!flag)
				{
					directory.Append("/");
				}
				IsBusy = true;
				try
				{
					// The prefix is set inside try so the finally clears it even when a listing
					// page fails; the loop below reads GetBlobItems only after all pages are done.
					this.SetPrefix(directory.GetString());
					do
					{
						ListBlobs();
						flag = this.TextLength(GetMarker()) > 0;
					}
					while(flag);
				}
				finally
				{
					IsBusy = false;
					this.SetPrefix("");
				}
				for (index = 0; index < this.GetBlobItems().Size(); index++)
				{
					blobName = ((ListingItem)this.GetBlobItems().ItemAt(index)).GetName();
					// The blob equal to the prefix itself, such as "docs/" for name part "docs",
					// is skipped here and removed by the separate call below.
					flag = directory.EqualsText(blobName);
					if (!flag)
					{
						DeleteBlob(blobName, 0);
					}
				}
				// Removes the "/"-terminated marker blob itself; a folder that existed only through the
				// names of its blobs has none.
				try
				{
					DeleteBlob(directory.GetString(), 0);
				}
				catch (ProviderException ex)
				{
					// Only a message containing "[BlobNotFound]" is swallowed; any other failure
					// propagates after the contained blobs are already gone.
					if (!ex.Message.Contains("[BlobNotFound]")) throw;
				}
			}
		}
		public void UploadFile(string path)
		{
			TextBuilder container = new TextBuilder();
			TextBuilder name = new TextBuilder();
			PathParser.SplitPath(path, container, name, true);
			SelectContainer(container);
			bool flag = !(name.Length() == 0);
			if (!flag) throw new ProviderException(604, "Cannot upload files to the root of an AzureBlob account.");
			// Overwrite short-circuits the check, so no metadata request is sent when it is set;
			// otherwise an existing blob raises 608 before PutBlob.
			flag = Overwrite || !BlobExists(name.GetString());
			if (!flag) throw new ProviderException(608, "Item with the same name already exists.");
			this.PutBlob(name.GetString(), 0, -1L);
		}
	}
	/// <summary>
	/// Applies the same path handling as AzureBlobStore to file shares: the first path part selects
	/// a share through UseShare, and the remainder names a file or directory in it.
	/// </summary>
	internal sealed class AzureFileStore : FileStoreBase
	{
		/// <summary>
		/// Set true only while FileExists probes a file.
		/// </summary>
		public bool IsWorking;
		public AzureFileStore(object owner, object config) : base(owner, config)
		{
			IsWorking = false;
		}
		/// <summary>
		/// Any ProviderException from GetFileProperties is read as "file absent".
		/// </summary>
		private bool FileExists(string fileName)
		{
			bool exists = false;
			IsWorking = true;
			try
			{
				this.GetFileProperties(fileName);
				exists = true;
			}
			catch (ProviderException)
			{
			}
			IsWorking = false;
			return exists;
		}
		/// <summary>
		/// An empty share part raises 604 before UseShare is called.
		/// </summary>
		private void SelectShare(TextBuilder share)
		{
			if (share.Length() == 0) throw new ProviderException(604, "RemotePath must be specified.");
			UseShare(share.GetString());
		}
		/// <summary>
		/// Deletes the named share file; a missing share or name raises 604.
		/// </summary>
		public void DeleteFileObject(string path)
		{
			TextBuilder share = new TextBuilder();
			TextBuilder name = new TextBuilder();
			PathParser.SplitPath(path, share, name, true);
			SelectShare(share);
			if (name.Length() == 0) throw new ProviderException(604, "Invalid file name.");
			this.DeleteShareFile(name.GetString());
		}
		/// <summary>
		/// Downloads the named share file after the same share and name checks as DeleteFileObject.
		/// </summary>
		public void RemoveFileObject(string path)
		{
			TextBuilder share = new TextBuilder();
			TextBuilder name = new TextBuilder();
			PathParser.SplitPath(path, share, name, true);
			SelectShare(share);
			if (name.Length() == 0) throw new ProviderException(604, "Invalid file name.");
			this.DownloadShareFile(name.GetString());
		}
		public void PurgeShareDirectory(string path)
		{
			TextBuilder share = new TextBuilder();
			TextBuilder directory = new TextBuilder();
			PathParser.SplitPath(path, share, directory, true);
			// With no share part, shares are listed page by page until GetShareMarker returns empty.
			bool flag = !(share.Length() == 0);
			if (!flag)
			{
				do
				{
					ListShares();
					flag = this.TextLength(this.GetShareMarker()) > 0;
				}
				while(flag);
			}
			else
			{
				// This branch skips SelectShare; the directory part is passed as it stands to each
				// ListShareDirectory page until GetDirectoryMarker returns empty text.
				UseShare(share.GetString());
				do
				{
					ListShareDirectory(directory.GetString());
					flag = this.TextLength(this.GetDirectoryMarker()) > 0;
				}
				while(flag);
			}
		}
		/// <summary>
		/// Creates either the share or a directory in it, as chosen below.
		/// </summary>
		public void DeleteItem(string path)
		{
			TextBuilder share = new TextBuilder();
			TextBuilder name = new TextBuilder();
			PathParser.SplitPath(path, share, name, true);
			SelectShare(share);
			// An empty name part acts on the share itself through CreateShare.
			if (name.Length() == 0) CreateShare();
			else this.CreateShareDirectory(name.GetString());
		}
		/// <summary>
		/// Deletes either the share or one directory in it, as chosen below.
		/// </summary>
		public void DeleteFolder(string path)
		{
			TextBuilder share = new TextBuilder();
			TextBuilder name = new TextBuilder();
			PathParser.SplitPath(path, share, name, true);
			SelectShare(share);
			// An empty name part acts on the share through DeleteShare.
			if (name.Length() == 0) DeleteShare();
			else DeleteShareDirectory(name.GetString());
		}
		public void UploadFileObject(string path)
		{
			TextBuilder share = new TextBuilder();
			TextBuilder name = new TextBuilder();
			PathParser.SplitPath(path, share, name, true);
			SelectShare(share);
			bool flag = !(name.Length() == 0);
			if (!flag) throw new ProviderException(604, "Cannot upload files to the root of an AzureFile account.");
			// When the file already exists, it is removed with DeleteShareFile first if Overwrite is set,
			// otherwise the call fails with 608; UploadShareFile runs only after that.
			flag = !this.FileExists(name.GetString());
			if (!flag)
			{
				flag = !Overwrite;
				if (!flag)
				{
					this.DeleteShareFile(name.GetString());
				}
				else throw new ProviderException(608, "Item with the same name already exists.");
			}
			this.UploadShareFile(name.GetString());
		}
	}
	/// <summary>
	/// Trims slashes at both ends of a bucket path and takes the first part as a bucket name; most
	/// operations turn that name into a bucket id through ResolveBucketId and pass the id to the
	/// client in its place.
	/// </summary>
	internal sealed class BucketStore : B2Client
	{
		/// <summary>
		/// Set true only while PurgeContainer resolves a bucket id.
		/// </summary>
		public bool IsTransferring;
		/// <summary>
		/// A scratch buffer reused by every TrimSlashes call; its content holds only until the next
		/// call.
		/// </summary>
		private TextBuilder pathBuffer = new TextBuilder();
		private DateConverter dateConverter = new DateConverter();
		private TextBuilder timestampBuffer = new TextBuilder();
		/// <summary>
		/// Parallel lists: the id at index i belongs to the name at index i, and both are appended
		/// and removed together.
		/// </summary>
		private StringList bucketIds = new StringList();
		private StringList bucketNames = new StringList();
		public BucketStore(object owner, object config) : base(owner, config)
		{
			IsTransferring = false;
		}
		/// <summary>
		/// Zero returns empty text; any other value is formatted with the pattern shown, and if the
		/// converter throws, the plain decimal digits of the value are returned instead.
		/// </summary>
		public string FormatTimestamp(long timestamp)
		{
			timestampBuffer.Clear();
			if (timestamp == 0L) return timestampBuffer.GetString();
			else
			{
				try
				{
					this.dateConverter.SetMillis(timestamp);
					this.dateConverter.Format(timestampBuffer, "yyyy-MM-ddTHH:mm:ss.xxx'Z'");
				}
				catch (System.Exception)
				{
					timestampBuffer.SetLong(timestamp);
				}
				return timestampBuffer.GetString();
			}
		}
		/// <summary>
		/// Removes at most one leading and one trailing "/": "/media/2020/" becomes "media/2020",
		/// while "//a" becomes "/a".
		/// </summary>
		private string TrimSlashes(string path)
		{
			pathBuffer.Assign(path);
			bool flag = !pathBuffer.StartsWith("/");
			if (!flag) pathBuffer.RemoveStart(1);
			flag = !pathBuffer.EndsWith("/");
			if (!flag) pathBuffer.KeepRange(0, pathBuffer.Length() - 1);
			return pathBuffer.GetString();
		}
		/// <summary>
		/// Empty names and "/" are not cached, and a name already present keeps its first id, so a
		/// second call with another id for the same name changes nothing.
		/// </summary>
		private void CacheBucket(string bucketName, string bucketId)
		{
			bool flag = this.TextLength(bucketName) != 0 && CompareStrings("/", bucketName) != 0;
			if (!flag) return;
			bucketName = TrimSlashes(bucketName);
			flag = bucketNames.IndexOf(bucketName) >= 0;
			if (!flag)
			{
				bucketNames.Append(bucketName);
				bucketIds.Append(bucketId);
			}
		}
		/// <summary>
		/// Looks up by id, not by name; an id not in the cache is ignored.
		/// </summary>
		private void RemoveCachedBucket(string bucketId)
		{
			int index = bucketIds.IndexOf(bucketId);
			if (index > -1)
			{
				bucketNames.RemoveAt(index);
				bucketIds.RemoveAt(index);
			}
		}
		/// <summary>
		/// Returns false without touching bucketId on a miss, and also for empty or "/" names.
		/// </summary>
		private bool TryGetCachedBucketId(string bucketName, TextBuilder bucketId)
		{
			int index;
			bool flag = this.TextLength(bucketName) != 0 && CompareStrings("/", bucketName) != 0;
			if (!flag) return false;
			else
			{
				bucketName = TrimSlashes(bucketName);
				index = bucketNames.IndexOf(bucketName);
				flag = index <= -1;
				if (!flag)
				{
					bucketId.Assign(bucketIds.ItemAt(index));
					return true;
				}
				else return false;
			}
		}
		/// <summary>
		/// A cache hit assigns the cached id with no request; the cache is checked with the whole
		/// trimmed path, while the listing is matched against only its first part. On a miss, one
		/// ListBuckets call is made, and each bucket read up to the match is cached with GetCode as
		/// name and GetCaption as id; later buckets stay uncached. No match clears bucketId and
		/// raises 604. Callers pass one builder as both input and output, so afterwards it holds
		/// the id.
		/// </summary>
		private void ResolveBucketId(string path, TextBuilder bucketId)
		{
			TextBuilder trimmed = new TextBuilder();
			trimmed.Assign(TrimSlashes(path));
			TextBuilder bucketName, rest;
			bool found;
			int index;
			ItemInfo bucket;
			TextBuilder message;
			bool flag = this.TryGetCachedBucketId(trimmed.GetString(), bucketId);
			if (!flag)
			{
				bucketName = new TextBuilder();
				rest = new TextBuilder();
				PathParser.SplitPath(trimmed.GetString(), bucketName, rest, true);
				ListBuckets();
				found = false;
				for (index = 0; index < GetBuckets().Size(); index++)
				{
					bucket = (ItemInfo)GetBuckets().ItemAt(index);
					this.CacheBucket(bucket.GetCode(), bucket.GetCaption());
					flag = !bucketName.EqualsText(bucket.GetCode());
					if (!flag)
					{
						bucketId.Assign(bucket.GetCaption());
						found = true;
						break;
					}
				}
				flag = found;
				if (!flag)
				{
					bucketId.Clear();
					message = new TextBuilder();
					message.Assign("Bucket not found: ");
					message.Append(bucketName.GetString());
					throw new ProviderException(604, message.GetString());
				}
			}
		}
		public void IsDefined(string path)
		{
			TextBuilder bucket = new TextBuilder();
			TextBuilder name = new TextBuilder();
			path = TrimSlashes(path);
			PathParser.SplitPath(path, bucket, name, true);
			// The bucket builder is reused: after this call it holds the bucket id that
			// DeleteFileVersions receives along with the name part.
			this.ResolveBucketId(bucket.GetString(), bucket);
			this.DeleteFileVersions(bucket.GetString(), name.GetString());
		}
		public void DeleteObject(string path)
		{
			TextBuilder bucket = new TextBuilder();
			TextBuilder name = new TextBuilder();
			path = TrimSlashes(path);
			PathParser.SplitPath(path, bucket, name, true);
			// No id lookup is done; DownloadFileByName receives the bucket name part as it stands.
			DownloadFileByName(bucket.GetString(), name.GetString());
		}
		public void PurgeContainer(string path, bool recursive)
		{
			TextBuilder bucket = new TextBuilder();
			TextBuilder prefix = new TextBuilder();
			path = TrimSlashes(path);
			PathParser.SplitPath(path, bucket, prefix, true);
			bool flag = !(bucket.Length() == 0);
			if (!flag)
			{
				// With no bucket part, a single ListBuckets call is made, without paging.
				ListBuckets();
			}
			else
			{
				try
				{
					IsTransferring = true;
					this.ResolveBucketId(bucket.GetString(), bucket);
				}
				finally
				{
					IsTransferring = false;
				}
				flag = recursive;
				if (!flag)
				{
					SetDelimiter("/");
				}
				// As in AzureBlobStore, a non-empty prefix is given a trailing "/" so that only
				// that folder's names match.
				flag = prefix.Length() <= 0;
				if (!flag)
				{
					flag = prefix.EndsWith("/");
					if (!flag)
					{
						prefix.Append("/");
					}
					SetNamePrefix(prefix.GetString());
				}
				try
				{
					do
					{
						ListFileNames(bucket.GetString());
						flag = this.TextLength(GetStartFileName()) > 0;
					}
					while(flag);
				}
				finally
				{
					SetDelimiter("");
					SetNamePrefix("");
					// The base qualifier matters: this class's own IsDefined(string) resolves a
					// bucket and deletes file versions, so an unqualified call here would do that
					// instead.
					base.IsDefined("");
				}
			}
		}
		/// <summary>
		/// With no folder part, a bucket is created under the name part and its returned id is
		/// cached, so the next ResolveBucketId for that name needs no listing; otherwise a
		/// "/"-terminated folder file such as "photos/" is uploaded into the resolved bucket.
		/// </summary>
		public void SetRawResponseHeaders(string path)
		{
			TextBuilder bucket = new TextBuilder();
			TextBuilder folder = new TextBuilder();
			path = TrimSlashes(path);
			PathParser.SplitPath(path, bucket, folder, true);
			string bucketId;
			bool flag = !(folder.Length() == 0);
			if (!flag)
			{
				bucketId = this.CreateBucket(bucket.GetString(), "");
				this.CacheBucket(bucket.GetString(), bucketId);
			}
			else
			{
				flag = folder.EndsWith("/");
				if (!flag)
				{
					folder.Append("/");
				}
				this.ResolveBucketId(bucket.GetString(), bucket);
				UploadFile(bucket.GetString(), folder.GetString());
			}
		}
		public void SetApplicationKeyId(string path)
		{
			TextBuilder bucket = new TextBuilder();
			TextBuilder folder = new TextBuilder();
			path = TrimSlashes(path);
			PathParser.SplitPath(path, bucket, folder, true);
			this.ResolveBucketId(bucket.GetString(), bucket);
			TableInfo file;
			int index;
			bool flag = !(folder.Length() == 0);
			if (!flag)
			{
				do
				{
					ListFileVersions(bucket.GetString());
					flag = this.TextLength(this.GetFileVersionCursor()) > 0;
				}
				while(flag);
				// Walks the files from last to first: an entry whose GetPublisher is "start" goes
				// to CancelLargeFile, any other goes to DeleteFileVersion, both keyed by
				// GetAuthor, so the bucket is emptied before DeleteBucket.
				for (index = GetFiles().Size() - 1; index >= 0; index--)
				{
					file = (TableInfo)GetFiles().ItemAt(index);
					flag = !(CompareStrings("start", file.GetPublisher()) == 0);
					if (!flag)
					{
						CancelLargeFile(file.GetAuthor());
					}
					else
					{
						DeleteFileVersion(file.GetAuthor());
					}
				}
				DeleteBucket(bucket.GetString());
				// The bucket builder now holds the id from ResolveBucketId, which matches
				// RemoveCachedBucket looking up by id.
				RemoveCachedBucket(bucket.GetString());
			}
			else
			{
				flag = folder.EndsWith("/");
				if (!flag)
				{
					folder.Append("/");
				}
				// With a folder part, only DeleteFileVersions runs on the "/"-terminated prefix,
				// and the bucket itself stays.
				this.DeleteFileVersions(bucket.GetString(), folder.GetString());
			}
		}
		public void MoveItem(string path, bool overwrite)
		{
			TextBuilder bucket = new TextBuilder();
			TextBuilder name = new TextBuilder();
			path = TrimSlashes(path);
			PathParser.SplitPath(path, bucket, name, true);
			// The existence check uses the bucket name before resolution, and overwrite true skips
			// it; an existing item without overwrite raises 608 before any bucket lookup or
			// upload.
			if (!(overwrite ? true : !FileExists(bucket.GetString(), name.GetString()))) throw new ProviderException(608, "Item with the same name already exists.");
			this.ResolveBucketId(bucket.GetString(), bucket);
			UploadFile(bucket.GetString(), name.GetString());
		}
	}
}
