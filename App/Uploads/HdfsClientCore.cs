/*
 * Wraps the WebHDFS REST interface over an inherited HTTP and JSON layer. Each public operation
 * calls BuildOperationPath to join the base path and the encoded remote path and to queue the op
 * field, adds its own extra fields, and sends the request with a method code. SendData, the
 * override used for sending, passes the URL through BuildRequestUrl, which turns the queued
 * fields, custom params and any existing query string into the final query. Replies are read by
 * selecting JSON paths and filling FileStatusInfo or ContentSummaryInfo objects. Listings are kept
 * in fileStatuses and reported to the owner's listener. Uploads first ask the name node for a
 * Location, then send the body there.
 */
using App.Uploads;
using System;
using System.IO;

namespace App.Uploads
{
	internal class HdfsClientCore : JsonXPathAdapter, IResourceListener, IApiParameters, IFileTransferClient
	{
		/// <summary>
		/// Chooses the scheme that ApplyAuthMechanism sets. SetAuthMechanism accepts only 0 to 5,
		/// and value 1 also makes BuildRequestUrl add a user.name field.
		/// </summary>
		private int authMechanism;

		/// <summary>
		/// Only values above -1 are sent as the length field of an OPEN request, so the default of
		/// -1 reads to the end.
		/// </summary>
		private long readLength;

		/// <summary>
		/// Sent as the recursive field on every DeleteDirectory call. It is read and set through
		/// the RecursiveDelete config property.
		/// </summary>
		private bool recursiveDelete;

		/// <summary>
		/// True while UploadContent sends to the data-node Location. BuildRequestUrl then only
		/// trims that URL and adds no fields. FinishTransfer clears it.
		/// </summary>
		private bool usingDataNodeUrl;

		private ContentSummaryInfo contentSummary = new ContentSummaryInfo();

		/// <summary>
		/// Name/value pairs from AddParam. BuildRequestUrl sets them as extra fields on every
		/// request that does not go to a data-node URL.
		/// </summary>
		private EntryList customParams = new EntryList();

		/// <summary>
		/// Holds the results of the last GetFileStatus or ListDirectory. DownloadFile looks here
		/// before asking the server for a status.
		/// </summary>
		private EntryList fileStatuses = new EntryList();

		/// <summary>
		/// Optional permission sent with MKDIRS and CREATE. It is read and set through the
		/// CreatePermission config property.
		/// </summary>
		private TextBuilder createPermission = new TextBuilder();

		/// <summary>
		/// Used only by mechanism 5, as the Authorization value.
		/// </summary>
		private TextBuilder authToken = new TextBuilder();

		private TextBuilder authPassword = new TextBuilder();

		/// <summary>
		/// Server URL kept by SetBasePath with no trailing slash and ending in /webhdfs/v1. It
		/// prefixes every operation URL.
		/// </summary>
		private TextBuilder basePath = new TextBuilder();

		private TextBuilder authUser = new TextBuilder();

		/// <summary>
		/// Serves both as the in-memory upload source and as the download target.
		/// </summary>
		private ByteBuffer dataBuffer = new ByteBuffer();

		private IResourceListener listener = null;

		public HdfsClientCore(object owner, object context) : base(owner, context)
		{
			// When the owner is not an IResourceListener, the listener stays null and resource
			// events are dropped.
			if (owner is IResourceListener)
			{
				this.listener = (IResourceListener)owner;
			}
			this.InitializeState();
		}

		/// <summary>
		/// Restores every setting to its default. The constructor and ResetTransfer both call it.
		/// </summary>
		private void InitializeState()
		{
			this.usingDataNodeUrl = false;
			this.authMechanism = 0;
			this.readLength = -1;
			this.recursiveDelete = true;
			// Scheme 3 is the one ApplyAuthMechanism picks for mechanisms 0 and 1, which matches
			// the default authMechanism of 0.
			base.SetAuthScheme(3);
			this.createPermission.Clear();
			this.contentSummary.Clear();
			this.authToken.Clear();
			this.authPassword.Clear();
			this.basePath.Clear();
			this.authUser.Clear();
			this.dataBuffer.Clear();
			this.customParams.Clear();
			this.fileStatuses.Clear();
		}

		public string GetNodes()
		{
			return this.authToken.GetString();
		}

		public void ContainsName(string value)
		{
			// Auth is reapplied only when the token really changes, so assigning the same value
			// twice does nothing.
			if (!this.authToken.EqualsText(value))
			{
				this.authToken.Assign(value);
				this.ApplyAuthMechanism();
			}
		}

		public int GetChildCount()
		{
			return this.authMechanism;
		}

		public void SetAuthMechanism(int value)
		{
			// The range is checked before the value is compared, so an out-of-range value throws
			// error 202 even if nothing would change.
			if (value < 0 || value > 5)
			{
				throw new ProviderException(202, "AuthMechanism must be set to 0, 1, 2, 3, 4, or 5.");
			}
			if (this.authMechanism != value)
			{
				this.authMechanism = value;
				this.ApplyAuthMechanism();
			}
		}

		public ContentSummaryInfo GetName()
		{
			// Returns the field itself. FetchContentSummary clears and refills this same object.
			return this.contentSummary;
		}

		public string GetParent()
		{
			return this.authPassword.GetString();
		}

		public void SetGroup(string value)
		{
			if (!this.authPassword.EqualsText(value))
			{
				this.authPassword.Assign(value);
				this.ApplyAuthMechanism();
			}
		}

		public EntryList GetPath()
		{
			return this.customParams;
		}

		public long GetSubTree()
		{
			return this.readLength;
		}

		public void SetReadLength(long value)
		{
			this.readLength = value;
		}

		public byte[] GetText()
		{
			return this.dataBuffer.ToArray();
		}

		public void SetBuffer(byte[] value)
		{
			this.dataBuffer.Set(value);
		}

		public EntryList IsJson()
		{
			return this.fileStatuses;
		}

		public string SetupWriter()
		{
			return this.basePath.GetString();
		}

		public void SetBasePath(string value)
		{
			this.basePath.Assign(value);
			bool isEmpty = this.basePath.Length() <= 0;
			if (!isEmpty)
			{
				bool check = !this.basePath.EndsWith("/");
				if (!check)
				{
					this.basePath.KeepRange(0, this.basePath.Length() - 1);
				}
				check = this.basePath.Contains("/webhdfs/v1");
				if (!check)
				{
					this.basePath.Append("/webhdfs/v1");
				}
			}
		}

		public string SetupJsonWriter()
		{
			return this.authUser.GetString();
		}

		public void SetAuthUser(string value)
		{
			if (!this.authUser.EqualsText(value))
			{
				this.authUser.Assign(value);
				this.ApplyAuthMechanism();
			}
		}

		public override void ResetTransfer()
		{
			// The base state is reset first, then this class's defaults.
			base.ResetTransfer();
			this.InitializeState();
		}

		/// <summary>
		/// Handles three property names. A query returns the current value, and any other use
		/// stores the property's value and returns "". All other names go to the base handler.
		/// </summary>
		protected internal override string GetAttributeValue(ConfigProperty property)
		{
			bool skip = !property.IsNamed("CreatePermission");
			if (!skip)
			{
				skip = !property.IsQuery();
				if (!skip)
				{
					return this.createPermission.GetString();
				}
				this.createPermission.Assign(property.GetValue());
			}
			else
			{
				// HomeDir answers only queries, and each query makes a GETHOMEDIRECTORY request. A
				// HomeDir property that is not a query fails the RecursiveDelete test and so ends
				// in the base handler.
				skip = !property.IsNamed("HomeDir") || !property.IsQuery();
				if (!skip)
				{
					this.ReadHomeDirectory(this.ScratchBuffer);
					return this.ScratchBuffer.GetString();
				}
				skip = !property.IsNamed("RecursiveDelete");
				if (!skip)
				{
					skip = !property.IsQuery();
					if (!skip)
					{
						return this.recursiveDelete ? "True" : "False";
					}
					this.recursiveDelete = property.GetBoolValue();
				}
				else
				{
					return base.GetAttributeValue(property);
				}
			}
			return "";
		}

		public void AddParam(string name, string value)
		{
			base.AddEntry(this.customParams, name, value, false);
		}

		public void AppendFile(string filePath)
		{
			this.RequireNonEmpty(filePath, "FilePath must be specified when calling this method.", true);
			// Passing append as true makes GetWriteLocation ask for APPEND, and UploadContent then
			// uses the append method code.
			this.UploadContent(filePath, true, false);
		}

		public void DeleteDirectory(string path)
		{
			this.RequireNonEmpty(path, "Path must be specified when calling this method.", true);
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath("DELETE", path, url);
			// The recursive field is sent on every delete, taking its value from RecursiveDelete.
			this.SetExtraField("recursive", this.recursiveDelete ? "true" : "false");
			base.SendText(url.GetString(), 6, "");
		}

		public void DownloadFile(string filePath)
		{
			this.RequireNonEmpty(filePath, "FilePath must be specified when calling this method.", true);
			FileStatusInfo status = new FileStatusInfo();
			// Looks in the cached listing first and calls GETFILESTATUS only on a miss. Type 1 is
			// the code ParseFileStatus gives a DIRECTORY.
			this.ResolveFileStatus(filePath, status);
			if (status.GetType() == 1)
			{
				throw new ProviderException(607, "The specified resource is a folder and cannot be downloaded");
			}
			this.DownloadContent(filePath);
		}

		public void ExecuteOperation(string httpMethod, string path, string operation)
		{
			this.RequireNonEmpty(operation, "Op must be specified when calling this method.");
			// Only the parsed codes 1, 2, 5 and 6 get past the switch below.
			int method = this.ParseHttpMethod(httpMethod, 1);
			bool isValid;
			switch (method)
			{
				case 1:
				case 2:
				case 5:
				case 6:
					isValid = true;
					break;
				default:
					isValid = false;
					break;
			}
			if (!isValid)
			{
				throw new ProviderException(202, "HttpMethod must be GET, POST, PUT, or DELETE.");
			}
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath(operation, path, url);
			base.SendText(url.GetString(), method, "");
			// A JSON reply is copied out through WriteContent. Other replies are not copied out
			// here.
			if (base.IsJson())
			{
				TextBuilder response = new TextBuilder();
				base.GetResponseText(response);
				this.WriteContent(response);
			}
		}

		public void FetchContentSummary(string path)
		{
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath("GETCONTENTSUMMARY", path, url);
			base.SendText(url.GetString(), 1, "");
			// The old summary is cleared only after the request returns, so if SendText throws,
			// the previous values remain.
			this.contentSummary.Clear();
			this.ParseContentSummary(this.contentSummary);
		}

		public void GetFileStatus(string path)
		{
			// The cache is replaced by this single entry, and exactly one resource event is fired.
			this.fileStatuses.Clear();
			FileStatusInfo status = new FileStatusInfo();
			this.FetchFileStatus(path, status);
			this.fileStatuses.Add(status);
			this.FireResourceList(status.GetName(), status.GetPath(), status.GetType(), status.GetLength(), status.GetModificationTime(), status.GetAccessTime(), status.GetOwner(), status.GetGroup(), status.GetPermission(), status.GetReplication());
		}

		public void WriteRaw(string targetFilePath, string sourceFilePaths)
		{
			this.RequireNonEmpty(targetFilePath, "TargetFilePath must be specified when calling this method", true);
			this.RequireNonEmpty(sourceFilePaths, "SourceFilePaths must be specified when calling this method", true);
			TextBuilder target = new TextBuilder();
			StringList sources = new StringList();
			// Both target and sources get a leading slash when they lack one. For example,
			// "dir/a,/dir/b" becomes the sources field "/dir/a,/dir/b".
			if (this.ComparePrefix("/", targetFilePath, 1) != 0)
			{
				target.AppendChar('/');
			}
			target.Append(targetFilePath);
			this.SplitList(sourceFilePaths, ",", sources, true, false, true);
			// Error 202 is raised when splitting yields no items.
			if (sources.Size() == 0)
			{
				throw new ProviderException(202, "Invalid SourceFilePaths value; must contain at least one non-empty path.");
			}
			for (int i = 0; i < sources.Size(); i++)
			{
				if (this.ComparePrefix("/", sources.ItemAt(i), 1) != 0)
				{
					this.ScratchBuffer.Assign("/");
					this.ScratchBuffer.Append(sources.ItemAt(i));
					sources.SetAt(i, this.ScratchBuffer.GetString());
				}
			}
			// ScratchBuffer is reused: the loop above uses it per item, so the join must come
			// after the loop.
			this.JoinList(sources, ",", this.ScratchBuffer);
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath("CONCAT", target.GetString(), url);
			this.SetExtraField("sources", this.ScratchBuffer.GetString());
			base.SendText(url.GetString(), 2, "");
		}

		public void ListDirectory(string path)
		{
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath("LISTSTATUS", path, url);
			base.SendText(url.GetString(), 1, "");
			// The cache is cleared only after the LISTSTATUS request returns.
			this.fileStatuses.Clear();
			this.ParseDirectoryListing(path);
		}

		public string CreateDirectory(string newDirPath)
		{
			this.RequireNonEmpty(newDirPath, "NewDirPath must be specified when calling this method.", true);
			// The normalized path is both sent and returned. For example, "data/logs/" becomes
			// "/data/logs".
			this.NormalizePath(newDirPath, this.ScratchBuffer);
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath("MKDIRS", this.ScratchBuffer.GetString(), url);
			this.SetExtraFieldIfSet("permission", this.createPermission.GetString());
			base.SendText(url.GetString(), 5, "");
			this.EnsureSuccess();
			return this.ScratchBuffer.GetString();
		}

		public void RenameFile(string fromPath, string toPath)
		{
			this.RequireNonEmpty(fromPath, "FromPath must be specified when calling this method.", true);
			this.RequireNonEmpty(toPath, "ToPath must be specified when calling this method.", true);
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath("RENAME", fromPath, url);
			// The destination is passed raw. BuildRequestUrl encodes it when it writes the query.
			this.SetExtraField("destination", toPath);
			base.SendText(url.GetString(), 5, "");
			this.EnsureSuccess();
		}

		public void SetReplication(string filePath, int replication)
		{
			this.RequireNonEmpty(filePath, "FilePath must be specified when calling this method.", true);
			if (replication < 0 || replication > 32767)
			{
				throw new ProviderException(202, "Replication must be a value in the range 0-32767 (inclusive).");
			}
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath("SETREPLICATION", filePath, url);
			// Zero passes the range check but sends no replication field.
			if (replication > 0)
			{
				this.SetExtraField("replication", replication);
			}
			base.SendText(url.GetString(), 5, "");
			this.EnsureSuccess();
		}

		public void SetOwnerGroup(string path, string owner, string group)
		{
			this.RequireNonEmpty(path, "Path must be specified when calling this method.", true);
			// When both owner and group are empty, no request is made.
			if (this.TextLength(owner) == 0 && this.TextLength(group) == 0)
			{
				return;
			}
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath("SETOWNER", path, url);
			this.SetExtraFieldIfSet("owner", owner);
			this.SetExtraFieldIfSet("group", group);
			base.SendText(url.GetString(), 5, "");
		}

		public void SetPermission(string path, string permission)
		{
			this.RequireNonEmpty(path, "Path must be specified when calling this method.", true);
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath("SETPERMISSION", path, url);
			this.SetExtraFieldIfSet("permission", permission);
			base.SendText(url.GetString(), 5, "");
		}

		public void SetTimes(string path, long modificationTime, long accessTime)
		{
			this.RequireNonEmpty(path, "Path must be specified when calling this method.", true);
			// A negative time means "leave unchanged", and if both are negative no request is
			// sent. For example, (1000, -1) sends only modificationtime=1000.
			if (modificationTime < 0 && accessTime < 0)
			{
				return;
			}
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath("SETTIMES", path, url);
			if (modificationTime >= 0)
			{
				this.SetExtraField("modificationtime", modificationTime);
			}
			if (accessTime >= 0)
			{
				this.SetExtraField("accesstime", accessTime);
			}
			base.SendText(url.GetString(), 5, "");
		}

		public bool Truncate(string filePath, long newSize)
		{
			this.RequireNonEmpty(filePath, "FilePath must be specified when calling this method.", true);
			if (newSize < 0)
			{
				throw new ProviderException(202, "NewSize must be greater than or equal to 0.");
			}
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath("TRUNCATE", filePath, url);
			this.SetExtraField("newlength", newSize);
			base.SendText(url.GetString(), 2, "");
			base.SetPath("/json/boolean");
			// Returns the server's boolean as it is. Unlike EnsureSuccess, false is returned here,
			// not thrown.
			return base.IsTrueLiteral();
		}

		public string CreateFile(string newFilePath)
		{
			this.RequireNonEmpty(newFilePath, "NewFilePath must be specified when calling this method.", true);
			this.NormalizePath(newFilePath, this.ScratchBuffer);
			// Passing isCreate as true is what allows the encryption branch in UploadContent.
			this.UploadContent(this.ScratchBuffer.GetString(), false, true);
			return this.ScratchBuffer.GetString();
		}

		/// <summary>
		/// Writes basePath, a slash if the path lacks one, and the encoded path into url. Turning
		/// %2F back into slashes keeps separators while other characters stay encoded, so
		/// "dir/file" gives basePath + "/dir/file". As a side effect it queues the op field.
		/// </summary>
		private void BuildOperationPath(string operation, string path, TextBuilder url)
		{
			TextBuilder encodedPath = new TextBuilder();
			encodedPath.Assign(path);
			url.Assign(this.basePath.GetString());
			if (this.ComparePrefix("/", path, 1) != 0)
			{
				url.AppendChar('/');
			}
			url.AppendEncoded(encodedPath.GetString());
			url.Replace("%2F", "/");
			this.SetExtraField("op", operation);
		}

		/// <summary>
		/// Adds a leading slash and drops one trailing slash, unless the result is just "/". For
		/// example, "x/" becomes "/x", "/" stays "/", and "a//" becomes "/a/".
		/// </summary>
		private void NormalizePath(string path, TextBuilder result)
		{
			result.Clear();
			if (this.ComparePrefix("/", path, 1) != 0)
			{
				result.AppendChar('/');
			}
			result.Append(path);
			if (result.Length() > 1 && result.EndsWith("/"))
			{
				result.KeepRange(0, result.Length() - 1);
			}
		}

		private void DownloadContent(string path)
		{
			try
			{
				TextBuilder url = new TextBuilder();
				this.BuildOperationPath("OPEN", path, url);
				// The offset field is added only when StartByte is above 0 after the resume check.
				this.CheckResumeDownload(true);
				if (this.StartByte > 0)
				{
					this.SetExtraField("offset", this.StartByte);
				}
				if (this.readLength > -1)
				{
					this.SetExtraField("length", this.readLength);
				}
				this.StartDownload(true);
				// Redirect following is set to 1 for this OPEN request. FinishTransfer sets it
				// back to 0.
				this.SetFollowRedirects(1);
				this.SendText(url.GetString(), 1, "", false);
			}
			finally
			{
				// Runs even when the send throws. CompleteDownload below runs only after a
				// successful send.
				this.ResetForNewTransfer();
			}
			this.CompleteDownload(this.dataBuffer, true);
		}

		/// <summary>
		/// A linear search using CompareStrings. The first matching path wins, and null is returned
		/// when none matches.
		/// </summary>
		private FileStatusInfo FindCachedStatus(string path)
		{
			for (int i = 0; i < this.fileStatuses.Size(); i++)
			{
				FileStatusInfo status = (FileStatusInfo)this.fileStatuses.ItemAt(i);
				if (this.CompareStrings(path, status.GetPath()) == 0)
				{
					return status;
				}
			}
			return null;
		}

		private void ResolveFileStatus(string path, FileStatusInfo status)
		{
			FileStatusInfo cached = this.FindCachedStatus(path);
			if (cached != null)
			{
				status.CopyFrom(cached);
			}
			else
			{
				this.FetchFileStatus(path, status);
			}
		}

		private void ReadHomeDirectory(TextBuilder result)
		{
			TextBuilder url = new TextBuilder();
			this.BuildOperationPath("GETHOMEDIRECTORY", "", url);
			base.SendText(url.GetString(), 1, "");
			base.SetPath("/json/Path");
			result.Assign(base.GetText());
		}

		/// <summary>
		/// Stores the normalized path on the status. It then overrides any pathSuffix name with the
		/// last path segment, so "/data/a.txt" is named "a.txt", while "/" keeps whatever
		/// ParseFileStatus set.
		/// </summary>
		protected internal void FetchFileStatus(string path, FileStatusInfo status)
		{
			TextBuilder normalized = new TextBuilder();
			TextBuilder url = new TextBuilder();
			this.NormalizePath(path, normalized);
			this.BuildOperationPath("GETFILESTATUS", normalized.GetString(), url);
			base.SendText(url.GetString(), 1, "");
			this.ParseFileStatus("/json/FileStatus", status);
			status.SetPath(normalized.GetString());
			int separatorIndex = 0;
			if (normalized.Length() > 1 && (separatorIndex = normalized.LastIndexOf('/')) > -1)
			{
				normalized.RemoveStart(separatorIndex + 1);
				status.SetName(normalized.GetString());
			}
		}

		/// <summary>
		/// Each value is read right after its IsDefined check, through the path that check
		/// selected. Fields that are absent keep the values left by Clear.
		/// </summary>
		private void ParseContentSummary(ContentSummaryInfo summary)
		{
			if (this.IsDefined("/json/ContentSummary/directoryCount"))
			{
				summary.SetDirectoryCount(this.GetLongValue());
			}
			if (this.IsDefined("/json/ContentSummary/fileCount"))
			{
				summary.SetFileCount(this.GetLongValue());
			}
			if (this.IsDefined("/json/ContentSummary/quota"))
			{
				summary.SetQuota(this.GetLongValue());
			}
			if (this.IsDefined("/json/ContentSummary/length"))
			{
				summary.SetLength(this.GetLongValue());
			}
			if (this.IsDefined("/json/ContentSummary/spaceQuota"))
			{
				summary.SetSpaceQuota(this.GetLongValue());
			}
			if (this.IsDefined("/json/ContentSummary/spaceConsumed"))
			{
				summary.SetSpaceConsumed(this.GetLongValue());
			}
			if (this.IsDefined("/json/ContentSummary/typeQuota"))
			{
				// base.GetChildCount is the JSON child count of the node just matched.
				// this.GetChildCount returns authMechanism, so the base qualifier must stay.
				int count = base.GetChildCount();
				// The typeQuota children are indexed from 1. Each child's own text becomes the
				// storage type name, and its quota and consumed children supply the two numbers.
				for (int i = 1; i <= count; i++)
				{
					TextBuilder storageType = new TextBuilder();
					this.WriteIndexed("/json/ContentSummary/typeQuota", i);
					storageType.Assign(base.GetText());
					this.WriteIndexedPath("/json/ContentSummary/typeQuota", i, "/quota");
					long quota = this.GetLongValue();
					this.WriteIndexedPath("/json/ContentSummary/typeQuota", i, "/consumed");
					long consumed = this.GetLongValue();
					summary.AddTypeQuota(quota, storageType.GetString(), consumed);
				}
			}
		}

		private void ParseDirectoryListing(string path)
		{
			TextBuilder directory = new TextBuilder();
			// Builds the parent prefix with a leading and a trailing slash, so "data" gives
			// "/data/" and "/" stays "/".
			if (this.ComparePrefix("/", path, 1) != 0)
			{
				directory.AppendChar('/');
			}
			directory.Append(path);
			if (!directory.EndsWith("/"))
			{
				directory.AppendChar('/');
			}
			TextBuilder itemPath = new TextBuilder();
			base.SetPath("/json/FileStatuses/FileStatus");
			int count = base.GetChildCount();
			// The FileStatus items are 1-based. Each one is parsed, cached and reported in listing
			// order.
			for (int i = 1; i <= count; i++)
			{
				FileStatusInfo status = new FileStatusInfo();
				itemPath.SetFormat("/json/FileStatuses/FileStatus/[%d]", new object[]
				{
					i
				});
				this.ParseFileStatus(itemPath.GetString(), status);
				status.SetParentDirectory(directory.GetString());
				this.fileStatuses.Add(status);
				this.FireResourceList(status.GetName(), status.GetPath(), status.GetType(), status.GetLength(), status.GetModificationTime(), status.GetAccessTime(), status.GetOwner(), status.GetGroup(), status.GetPermission(), status.GetReplication());
			}
		}

		/// <summary>
		/// Sets only the fields present under jsonPath. The type is matched without regard to case:
		/// DIRECTORY gives 1, SYMLINK gives 2 and any other text gives 0. With no type field, the
		/// status keeps its previous type.
		/// </summary>
		private void ParseFileStatus(string jsonPath, FileStatusInfo status)
		{
			if (this.IsDefinedPair(jsonPath, "/accessTime"))
			{
				status.SetAccessTime(this.GetLongValue());
			}
			if (this.IsDefinedPair(jsonPath, "/blockSize"))
			{
				status.SetBlockSize(this.GetLongValue());
			}
			if (this.IsDefinedPair(jsonPath, "/childrenNum"))
			{
				status.SetChildrenNum(this.GetLongValue());
			}
			if (this.IsDefinedPair(jsonPath, "/group"))
			{
				status.SetGroup(base.GetText());
			}
			if (this.IsDefinedPair(jsonPath, "/modificationTime"))
			{
				status.SetModificationTime(this.GetLongValue());
			}
			if (this.IsDefinedPair(jsonPath, "/pathSuffix"))
			{
				TextBuilder suffix = new TextBuilder();
				suffix.Assign(base.GetText());
				status.SetName(suffix.GetString());
			}
			if (this.IsDefinedPair(jsonPath, "/owner"))
			{
				status.SetOwner(base.GetText());
			}
			if (this.IsDefinedPair(jsonPath, "/permission"))
			{
				status.SetPermission(base.GetText());
			}
			if (this.IsDefinedPair(jsonPath, "/replication"))
			{
				status.SetReplication(base.GetIntValue());
			}
			if (this.IsDefinedPair(jsonPath, "/length"))
			{
				status.SetLength(this.GetLongValue());
			}
			if (this.IsDefinedPair(jsonPath, "/symlink"))
			{
				status.SetSymlink(base.GetText());
			}
			if (this.IsDefinedPair(jsonPath, "/type"))
			{
				if (this.CompareIgnoreCase("DIRECTORY", base.GetText()) == 0)
				{
					status.SetType(1);
				}
				else if (this.CompareIgnoreCase("SYMLINK", base.GetText()) == 0)
				{
					status.SetType(2);
				}
				else
				{
					status.SetType(0);
				}
			}
		}

		protected internal void GetWriteLocation(string path, string operation, TextBuilder location)
		{
			// The code chosen here matches the one UploadContent uses next for the data-node
			// request: 5 for CREATE and 2 for APPEND, while OPEN gets 1.
			int method = 2;
			if (this.CompareStrings(operation, "CREATE") == 0)
			{
				method = 5;
			}
			else if (this.CompareStrings(operation, "OPEN") == 0)
			{
				method = 1;
			}
			this.BuildOperationPath(operation, path, location);
			if (this.CompareStrings(operation, "CREATE") == 0)
			{
				this.SetExtraField("overwrite", this.Overwrite ? "true" : "false");
				this.SetExtraFieldIfSet("permission", this.createPermission.GetString());
			}
			// With noredirect=true the reply carries the data-node address under /json/Location,
			// which overwrites location. When it is missing or empty, error 600 is raised.
			this.SetExtraField("noredirect", "true");
			base.SendText(location.GetString(), method, "");
			if (!base.TryGetValue("/json/Location", location) || location.Length() == 0)
			{
				throw new ProviderException(600, "Server didn't redirect to a data node.");
			}
		}

		private void UploadContent(string path, bool append, bool isCreate)
		{
			this.CheckLocalFileReadable();
			TextBuilder tempFile = new TextBuilder();
			bool usesTempFile = false;
			long length = this.GetRemainingUploadLength(this.dataBuffer);
			// Encryption applies only to a create that has content from the buffer or a stream.
			// The encrypted temp file then sets the progress length.
			if (isCreate && (length > 0 || this.UploadStream != null) && this.HasEncryptionInput())
			{
				this.LoadTempFileText(tempFile);
				this.ProcessEncryption(tempFile.GetString(), true, this.dataBuffer, this.UploadStream);
				usesTempFile = true;
				length = this.GetRemoteFileSize(tempFile.GetString());
			}
			try
			{
				// keepRequestState stops SendData from calling ResetForNewTransfer between the
				// Location request and the data request. The single reset comes just before.
				this.keepRequestState = true;
				TextBuilder location = new TextBuilder();
				this.ResetForNewTransfer();
				this.GetWriteLocation(path, append ? "APPEND" : "CREATE", location);
				bool sendBuffer = this.TryReadLocalFile(tempFile.GetString());
				int method = append ? 2 : 5;
				// The flag is set only after GetWriteLocation, so the Location request still gets
				// its query built, while the data-node URL is sent as the server gave it.
				this.usingDataNodeUrl = true;
				this.BeginProgress(length);
				// When TryReadLocalFile reports true, dataBuffer is sent as the body. Otherwise
				// SendText is called with empty text.
				if (sendBuffer)
				{
					this.SendPayload(location.GetString(), method, this.dataBuffer.ToArray(), this.dataBuffer.GetLength(), true);
				}
				else
				{
					base.SendText(location.GetString(), method, "");
				}
			}
			finally
			{
				this.keepRequestState = false;
				this.EndProgressScope();
				// The temp file is deleted even when the upload fails.
				if (usesTempFile)
				{
					this.DeleteLocalFile(tempFile.GetString());
				}
				this.ResetWriteState();
			}
		}

		private void EnsureSuccess()
		{
			// Error 600 is raised unless /json/boolean is the literal true.
			base.SetPath("/json/boolean");
			if (!base.IsTrueLiteral())
			{
				throw new ProviderException(600, "The operation failed for an unspecified reason (the server returned 'false')");
			}
		}

		/// <summary>
		/// Mechanisms 0 and 1 get scheme 3, and mechanism 5 gets scheme 6 with the token as
		/// Authorization. Mechanisms 2, 3 and 4 get schemes 0, 4 and 5, and only these three also
		/// pass the user and password on. Every change of mechanism, user, password or token calls
		/// this method.
		/// </summary>
		private void ApplyAuthMechanism()
		{
			if (this.authMechanism == 0 || this.authMechanism == 1)
			{
				base.SetAuthScheme(3);
			}
			else
			{
				if (this.authMechanism == 5)
				{
					base.SetAuthScheme(6);
					base.SetAuthorization(this.authToken.GetString());
				}
				else
				{
					if (this.authMechanism == 2)
					{
						base.SetAuthScheme(0);
					}
					else
					{
						if (this.authMechanism == 3)
						{
							base.SetAuthScheme(4);
						}
						else
						{
							if (this.authMechanism == 4)
							{
								base.SetAuthScheme(5);
							}
							else
							{
								throw new ProviderException(202, "Unknown AuthMechanism.");
							}
						}
					}
					base.SetUser(this.authUser.GetString());
					base.SetPassword(this.authPassword.GetString());
				}
			}
		}

		/// <summary>
		/// With skipExisting true, names already in ExtraFields would be skipped. The only call
		/// passes false.
		/// </summary>
		private void AddCustomParams(bool skipExisting)
		{
			for (int i = 0; i < this.customParams.Size(); i++)
			{
				HeaderEntry param = (HeaderEntry)this.customParams.ItemAt(i);
				if (skipExisting && this.ContainsEntry(this.ExtraFields, param.GetName()))
				{
					continue;
				}
				this.SetExtraField(param.GetName(), param.GetValue());
			}
		}

		private void BuildRequestUrl(string url, TextBuilder result)
		{
			result.Assign(url);
			result.Trim();
			// Data-node URLs from GetWriteLocation are used as they are, so no fields are added to
			// them.
			if (this.usingDataNodeUrl)
			{
				return;
			}
			if (this.authMechanism == 1 && this.authUser.Length() > 0)
			{
				this.SetExtraField("user.name", this.authUser.GetString());
			}
			this.AddCustomParams(false);
			// Moves any query already in the URL into ExtraFields and rebuilds the whole query
			// from that list, encoding every name and value. For example, "?x=1&y" becomes fields
			// x=1 and y with an empty value, and a pair such as "=v" is skipped.
			int queryIndex = result.IndexOf('?');
			if (queryIndex > -1)
			{
				StringList pairs = new StringList();
				this.SplitList(result.SubstringFrom(queryIndex + 1), "&", pairs);
				result.KeepRange(0, queryIndex);
				TextBuilder name = new TextBuilder();
				TextBuilder value = new TextBuilder();
				for (int i = 0; i < pairs.Size(); i++)
				{
					name.Assign(pairs.ItemAt(i));
					int separator = name.IndexOf('=');
					if (separator >= 0 && separator < name.Length() - 1)
					{
						if (separator <= 0)
						{
							continue;
						}
						value.Assign(name.SubstringFrom(separator + 1));
						name.KeepRange(0, separator);
					}
					else
					{
						value.Clear();
					}
					this.SetExtraField(name.GetString(), value.GetString());
				}
			}
			// The first field is preceded by '?' and each later one by '&', in ExtraFields order.
			for (int i = 0; i < this.ExtraFields.Size(); i++)
			{
				HeaderEntry param = (HeaderEntry)this.ExtraFields.ItemAt(i);
				result.AppendChar(i > 0 ? '&' : '?');
				result.AppendEncoded(param.GetName());
				result.AppendChar('=');
				result.AppendEncoded(param.GetValue());
			}
		}

		protected internal override void SendData(string url, int method, byte[] data, int length, bool flag)
		{
			if (length < 0)
			{
				// A negative length means the whole array is sent.
				length = data.Length;
			}
			TextBuilder requestUrl = new TextBuilder();
			try
			{
				this.BuildRequestUrl(url, requestUrl);
				// A URL that is already encoded is sent with EncodeURL=FALSE, so the base does not
				// encode it again.
				this.Config(Codec.IsUrlEncoded(requestUrl.GetString()) ? "EncodeURL=FALSE" : "EncodeURL=TRUE");
				base.SetUrl(requestUrl.GetString());
				this.SetRequestBody(data, 0, length);
				this.SendRequest(method, flag);
			}
			finally
			{
				// Unless an upload holds the state, every send ends by resetting for the next
				// transfer, logging the exchange and resetting the write state.
				if (!this.keepRequestState)
				{
					this.ResetForNewTransfer();
				}
				this.LogExchange();
				this.ResetWriteState();
			}
		}

		protected internal override void FinishTransfer()
		{
			this.usingDataNodeUrl = false;
			this.SetFollowRedirects(0);
			base.FinishTransfer();
		}

		/// <summary>
		/// Never returns. It builds "Server Error [exception]" with ": message" when a message is
		/// present, and uses the raw response when parsing throws. It raises 603 for
		/// SecurityException or AccessControlException text and 600 for anything else.
		/// </summary>
		protected internal override void WriteRequestLog(TextBuilder response)
		{
			TextBuilder message = new TextBuilder();
			base.SetupJsonWriter();
			try
			{
				this.jsonWriter.SetInput(response.GetString());
				this.jsonWriter.Parse();
				this.jsonWriter.SelectPath("/json/RemoteException/exception");
				message.SetFormat("Server Error [%s]", new object[]
				{
					base.GetText()
				});
				if (this.IsDefined("/json/RemoteException/message"))
				{
					message.Append(": ");
					message.Append(base.GetText());
				}
			}
			catch (System.Exception)
			{
				message.SetBytes(response.ToBytes());
			}
			if (message.Contains("SecurityException") || message.Contains("AccessControlException"))
			{
				throw new ProviderException(603, message.GetString());
			}
			throw new ProviderException(600, message.GetString());
		}

		public void FireResourceList(string name, string path, int resourceType, long size, long modifiedTime, long accessTime, string owner, string group, string permission, int replication)
		{
			if (this.listener != null)
			{
				this.listener.FireResourceList(name, path, resourceType, size, modifiedTime, accessTime, owner, group, permission, replication);
			}
		}
	}
}
