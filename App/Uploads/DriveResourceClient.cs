/*
 * Implements a Google Drive v3 client on top of the JSON/XPath request base. Each public method
 * queues query parameters and, where needed, a JSON body written through resultWriter, sends the
 * request, and reads the reply by XPath into shared collections (resourceItems,
 * childResourceItems, changeEntries, permissionEntries, sharedDriveItems), raising one listener
 * event per entry. SendData builds each URL it sends from hostName, the relative path and the
 * queued parameters, merging every "q" filter with the caller's QueryParameters into one. Paged
 * listings keep their next page token in a field; with appendResults set, a call that continues
 * from a non-empty token adds to its collection instead of clearing it. Multi-step operations set
 * keepRequestState so queued request state survives between their requests, and content uploads go
 * through a resumable session whose URL is kept in resumeUrl.
 */
using System;

namespace App.Uploads
{
	/// <summary>
	/// Google Drive client whose settings are read and written through GetAttributeValue and whose
	/// results stay in EntryList collections that the caller reads back by index after each call.
	/// </summary>
	internal class DriveResourceClient : JsonXPathAdapter, IDriveEventListener, IApiParameters, IFileTransferClient
	{
		/// <summary>
		/// When true, BuildRequestUrl takes the given path as the whole URL instead of prefixing
		/// hostName; it is set around requests to the resumable-upload URL and cleared afterwards
		/// or by FinishTransfer.
		/// </summary>
		private bool useAbsoluteUrl;
		/// <summary>
		/// Makes CreateFolder copy created time, description, modified time and starred from the
		/// first entry of resourceItems into the new folder.
		/// </summary>
		private bool includeFolderProperties;
		/// <summary>
		/// Defaults to true; adds includeItemsFromAllDrives=true, plus driveId when one is set, to
		/// ListChanges, and adds the same flag to file listings at any scope.
		/// </summary>
		private bool includeItemsFromAllDrives;
		/// <summary>
		/// 0 lists everything, 1 adds a q filter that excludes folders, 2 adds one that keeps only
		/// folders; SetListResourcesMode rejects any other value.
		/// </summary>
		private int listResourcesMode;
		/// <summary>
		/// Selects the corpora value through FormatCorpora: 0 user, 1 domain, 2 drive (which needs
		/// SharedDriveId), 3 allDrives.
		/// </summary>
		private int listResourcesScope;
		/// <summary>
		/// Like maxSharedDriveResults: -1 or 1 to 100, sent as pageSize only when it is not -1.
		/// </summary>
		private int maxPermissionResults;
		/// <summary>
		/// -1 means no pageSize parameter is sent; otherwise a value from 1 to 1000, used by file
		/// and change listings.
		/// </summary>
		private int maxResults;
		private int maxSharedDriveResults;
		/// <summary>
		/// Updated after every file listing page from the reply's incompleteSearch flag; exposed
		/// read-only as SearchIncomplete.
		/// </summary>
		private bool searchIncomplete;
		/// <summary>
		/// Adds transferOwnership=true to permission create and update requests.
		/// </summary>
		private bool transferOwnership;
		private bool useDomainAdminAccess;
		/// <summary>
		/// Set only during the first of ExportFile's two requests, so that FinishTransfer leaves
		/// the transfer open for the second one.
		/// </summary>
		private bool keepRequestOpen;
		/// <summary>
		/// Filled by RetrieveAboutInfo and returned by GetSubTree.
		/// </summary>
		private AboutInfo aboutInfo = new AboutInfo();
		private EntryList changeEntries = new EntryList();
		private EntryList childResourceItems = new EntryList();
		private EntryList permissionEntries = new EntryList();
		private EntryList queryParameters = new EntryList();
		private EntryList resourceItems = new EntryList();
		private EntryList sharedDriveItems = new EntryList();
		/// <summary>
		/// Next page token for ListChanges; storing a non-empty value clears startPageToken, so at
		/// most one of the two tokens drives the next call.
		/// </summary>
		private TextBuilder changesPageToken = new TextBuilder();
		private TextBuilder resourcePageToken = new TextBuilder();
		private TextBuilder docsExportFormat = new TextBuilder();
		private TextBuilder drawingsExportFormat = new TextBuilder();
		private TextBuilder sheetsExportFormat = new TextBuilder();
		private TextBuilder slidesExportFormat = new TextBuilder();
		/// <summary>
		/// Start page token for ListChanges, read and written through GetParentIds and
		/// SetParentIds.
		/// </summary>
		private TextBuilder startPageToken = new TextBuilder();
		private TextBuilder permissionPageToken = new TextBuilder();
		/// <summary>
		/// Holds upload bytes given through SetUploadBytes, and receives the response body read by
		/// DownloadMedia, SendRawRequest and ExportFile (the latter only when there is neither a
		/// local file nor an output stream).
		/// </summary>
		private ByteBuffer dataBuffer = new ByteBuffer();
		private TextBuilder fileListPageToken = new TextBuilder();
		/// <summary>
		/// Session URL taken from the Location header of the upload-session request; chunk uploads
		/// and QueryUploadStatus send to it as an absolute URL.
		/// </summary>
		private TextBuilder resumeUrl = new TextBuilder();
		private TextBuilder sharedDriveId = new TextBuilder();
		private TextBuilder sharedDrivePageToken = new TextBuilder();
		private IDriveEventListener eventListener = null;
		/// <summary>
		/// Base URL prefixed to every relative path; a trailing slash is dropped when the URL is
		/// built.
		/// </summary>
		private TextBuilder hostName = new TextBuilder();

		public DriveResourceClient(object owner, object context) : base(owner, context)
		{
			// Events reach the owner only when it implements IDriveEventListener; otherwise every
			// Fire wrapper does nothing.
			if (owner is IDriveEventListener)
				eventListener = (IDriveEventListener)owner;
			this.InitializeFields();
		}

		/// <summary>
		/// Restores every setting, token and collection to its default; it runs from the
		/// constructor and from ResetTransfer, so a reset also restores the export formats and
		/// HostName.
		/// </summary>
		private void InitializeFields()
		{
			useAbsoluteUrl = false;
			includeFolderProperties = false;
			includeItemsFromAllDrives = true;
			listResourcesMode = 0;
			listResourcesScope = 0;
			maxPermissionResults = -1;
			maxResults = -1;
			maxSharedDriveResults = -1;
			searchIncomplete = false;
			keepRequestOpen = false;
			transferOwnership = false;
			useDomainAdminAccess = false;
			// JSON is the default request body type; UploadResource switches to the upload MIME
			// type and restores the saved value when it is done.
			SetContentType("application/json");
			aboutInfo.Reset();
			changeEntries.Clear();
			childResourceItems.Clear();
			changesPageToken.Clear();
			resourcePageToken.Clear();
			// Default export extensions for Google Docs, Drawings, Sheets and Slides, turned into
			// export MIME types by ResolveExportFormat.
			docsExportFormat.Assign("docx");
			drawingsExportFormat.Assign("png");
			sheetsExportFormat.Assign("xlsx");
			slidesExportFormat.Assign("pptx");
			hostName.Assign("https://www.googleapis.com");
			startPageToken.Clear();
			permissionEntries.Clear();
			permissionPageToken.Clear();
			queryParameters.Clear();
			resourceItems.Clear();
			dataBuffer.Reset();
			fileListPageToken.Clear();
			resumeUrl.Clear();
			sharedDriveId.Clear();
			sharedDriveItems.Clear();
			sharedDrivePageToken.Clear();
		}

		/// <summary>
		/// Returns the account details that RetrieveAboutInfo filled in.
		/// </summary>
		public AboutInfo GetSubTree()
		{
			return aboutInfo;
		}

		public string GetChangesPageToken()
		{
			return changesPageToken.Value();
		}

		/// <summary>
		/// A non-empty changes token clears the start token; an empty value leaves the start token
		/// alone, which is also what stops SetParentIds from recursing when it clears this token.
		/// </summary>
		public void SetChangesPageToken(string value)
		{
			if (TextLength(value) > 0 && TextLength(this.GetParentIds()) > 0)
			{
				SetParentIds("");
			}
			changesPageToken.Assign(value);
		}

		public string GetResourcePageToken()
		{
			return resourcePageToken.Value();
		}

		public void SetResourcePageToken(string value)
		{
			resourcePageToken.Assign(value);
		}

		public EntryList GetChangeEntries()
		{
			return changeEntries;
		}

		/// <summary>
		/// Returns childResourceItems, the collection that SetParentQuery fills.
		/// </summary>
		public EntryList GetChildCount()
		{
			return childResourceItems;
		}

		/// <summary>
		/// Returns listResourcesMode; GetAttributeValue reads the ListResourcesMode setting through
		/// it.
		/// </summary>
		public int GetName()
		{
			return listResourcesMode;
		}

		public void SetListResourcesMode(int value)
		{
			// Any value outside 0 to 2 throws 202 and leaves the previous mode in place.
			if (value < 0 || value > 2)
				throw new ProviderException(202, "ListResourcesMode must be set to 0, 1, or 2.");
			listResourcesMode = value;
		}

		public int GetListResourcesScope()
		{
			return listResourcesScope;
		}

		public void SetListResourcesScope(int value)
		{
			// Any value outside 0 to 3 throws 202; scope 2 also needs SharedDriveId when a listing
			// runs.
			if (value < 0 || value > 3)
				throw new ProviderException(202, "ListResourcesScope must be set to 0, 1, 2, or 3.");
			listResourcesScope = value;
		}

		public int GetMaxPermissionResults()
		{
			return maxPermissionResults;
		}

		public void SetMaxPermissionResults(int value)
		{
			// Accepts -1 or 1 to 100: 0 fails the first test, 101 fails the second, and -1 passes
			// both.
			if (!((value == -1 || value >= 1) && value <= 100))
				throw new ProviderException(202, "Valid values for MaxPermissionResults are -1 or 1-100 (inclusive).");
			maxPermissionResults = value;
		}

		public int GetMaxResults()
		{
			return maxResults;
		}

		public void SetMaxResults(int value)
		{
			// Same pattern with an upper bound of 1000: 0 and 1001 throw 202, while 500 is stored.
			if (!((value == -1 || value >= 1) && value <= 1000))
				throw new ProviderException(202, "Valid values for MaxResults are -1 or 1-1000 (inclusive).");
			maxResults = value;
		}

		public int GetMaxSharedDriveResults()
		{
			return maxSharedDriveResults;
		}

		public void SetMaxSharedDriveResults(int value)
		{
			if (!((value == -1 || value >= 1) && value <= 100))
				throw new ProviderException(202, "Valid values for MaxSharedDriveResults are -1 or 1-100 (inclusive).");
			maxSharedDriveResults = value;
		}

		/// <summary>
		/// Returns the start page token, which ListChanges uses whenever no changes page token is
		/// held.
		/// </summary>
		public string GetParentIds()
		{
			return startPageToken.Value();
		}

		public void SetParentIds(string value)
		{
			// A non-empty start token clears the changes token, so a new start token from
			// RetrieveStartPageToken or from the last ListChanges page makes the next ListChanges
			// call start from it.
			if (TextLength(value) > 0 && TextLength(GetChangesPageToken()) > 0)
			{
				this.SetChangesPageToken("");
			}
			startPageToken.Assign(value);
		}

		public string GetPermissionPageToken()
		{
			return permissionPageToken.Value();
		}

		/// <summary>
		/// Stores the permission page token that ListPermissions sends as pageToken; GetPermission
		/// and ListPermissions reset it.
		/// </summary>
		public void IsDefined(string value)
		{
			permissionPageToken.Assign(value);
		}

		public EntryList GetPermissionEntries()
		{
			return permissionEntries;
		}

		public EntryList GetQueryParameters()
		{
			return queryParameters;
		}

		public byte[] GetUploadBytes()
		{
			return dataBuffer.GetBytes();
		}

		/// <summary>
		/// Upload content held in memory; UploadResource measures it with GetUploadLength.
		/// </summary>
		public void SetUploadBytes(byte[] value)
		{
			dataBuffer.SetBytes(value);
		}

		public string GetFileListPageToken()
		{
			return fileListPageToken.Value();
		}

		public void SetFileListPageToken(string value)
		{
			fileListPageToken.Assign(value);
		}

		public EntryList GetResourceItems()
		{
			return resourceItems;
		}

		public string GetResumeUrl()
		{
			return resumeUrl.Value();
		}

		public void SetResumeUrl(string value)
		{
			resumeUrl.Assign(value);
		}

		public string GetSharedDriveId()
		{
			return sharedDriveId.Value();
		}

		public void SetSharedDriveId(string value)
		{
			sharedDriveId.Assign(value);
		}

		public string GetSharedDrivePageToken()
		{
			return sharedDrivePageToken.Value();
		}

		public void SetSharedDrivePageToken(string value)
		{
			sharedDrivePageToken.Assign(value);
		}

		public EntryList GetSharedDriveItems()
		{
			return sharedDriveItems;
		}

		public override void ResetTransfer()
		{
			// The base transfer state is reset first, then every field of this client.
			base.ResetTransfer();
			this.InitializeFields();
		}

		/// <summary>
		/// Handles this client's settings by name: a read returns the current value, and a write
		/// stores the value (through the validating setters where they exist) and returns an empty
		/// string; any other name goes to the base.
		/// </summary>
		protected internal override string GetAttributeValue(ConfigProperty property)
		{
			int index;
			TextBuilder fileName;
			if (property.IsNamed("DocsExportFormat"))
			{
				if (property.IsRead())
					return docsExportFormat.Value();
				docsExportFormat.Assign(property.GetValue());
			}
			else if (property.IsNamed("DrawingsExportFormat"))
			{
				if (property.IsRead())
					return drawingsExportFormat.Value();
				drawingsExportFormat.Assign(property.GetValue());
			}
			else if (property.IsNamed("HostName"))
			{
				if (property.IsRead())
					return hostName.Value();
				hostName.Assign(property.GetValue());
			}
			else if (property.IsNamed("IconLink") && property.IsRead())
			{
				index = property.GetIndex();
				if (index < 0 || index >= resourceItems.Count())
					throw new ProviderException(605, "Invalid index.");
				return ((RemoteItem)resourceItems.Get(index)).GetIconLink();
			}
			else if (property.IsNamed("IncludeFolderProperties"))
			{
				// Boolean settings read back as the literal strings True or False.
				if (property.IsRead())
					return includeFolderProperties ? "True" : "False";
				includeFolderProperties = property.GetBoolValue();
			}
			else if (property.IsNamed("IncludeItemsFromAllDrives"))
			{
				if (property.IsRead())
					return includeItemsFromAllDrives ? "True" : "False";
				includeItemsFromAllDrives = property.GetBoolValue();
			}
			else if (property.IsNamed("ListResourcesMode"))
			{
				// Integer settings are written through their setters, so an out-of-range value
				// throws 202 before anything is stored.
				if (property.IsRead())
					return "" + GetName();
				SetListResourcesMode(property.GetIntValue());
			}
			else if (property.IsNamed("ListResourcesScope"))
			{
				if (property.IsRead())
					return "" + GetListResourcesScope();
				this.SetListResourcesScope(property.GetIntValue());
			}
			else if (property.IsNamed("MaxPermissionResults"))
			{
				if (property.IsRead())
					return "" + GetMaxPermissionResults();
				SetMaxPermissionResults(property.GetIntValue());
			}
			else if (property.IsNamed("MaxResults"))
			{
				if (property.IsRead())
					return "" + GetMaxResults();
				SetMaxResults(property.GetIntValue());
			}
			else if (property.IsNamed("MaxSharedDriveResults"))
			{
				if (property.IsRead())
					return "" + GetMaxSharedDriveResults();
				SetMaxSharedDriveResults(property.GetIntValue());
			}
			else if (property.IsNamed("NormalizedFileName") && property.IsRead())
			{
				index = property.GetIndex();
				if (index < 0 || index >= resourceItems.Count())
					throw new ProviderException(605, "Invalid index.");
				fileName = new TextBuilder();
				// Builds the name from the item's name plus the export extension its MIME type
				// maps to; this can throw 202 when the matching export format setting is invalid.
				this.BuildNormalizedFileName((RemoteItem)resourceItems.Get(index), fileName);
				return fileName.Value();
			}
			else if (property.IsNamed("SearchIncomplete") && property.IsRead())
			{
				// Concatenating a bool yields True or False, the same text the other boolean
				// settings return.
				return "" + searchIncomplete;
			}
			else if (property.IsNamed("SharedDriveId"))
			{
				if (property.IsRead())
					return this.GetSharedDriveId();
				SetSharedDriveId(property.GetValue());
			}
			else if (property.IsNamed("SheetsExportFormat"))
			{
				if (property.IsRead())
					return sheetsExportFormat.Value();
				sheetsExportFormat.Assign(property.GetValue());
			}
			else if (property.IsNamed("SlidesExportFormat"))
			{
				if (property.IsRead())
					return slidesExportFormat.Value();
				slidesExportFormat.Assign(property.GetValue());
			}
			else if (property.IsNamed("TransferOwnership"))
			{
				if (property.IsRead())
					return transferOwnership ? "True" : "False";
				transferOwnership = property.GetBoolValue();
			}
			else if (property.IsNamed("UseDomainAdminAccess"))
			{
				if (property.IsRead())
					return useDomainAdminAccess ? "True" : "False";
				useDomainAdminAccess = property.GetBoolValue();
			}
			else
			{
				return base.GetAttributeValue(property);
			}
			// Reached only after a write to one of the settings handled above.
			return "";
		}

		public void WriteAttribute(string resourceId, string parentIds)
		{
			ValidateId(resourceId, "Must specify a resource Id when calling this method.", true);
			// Adds the comma-separated parents to the item without removing any existing parent.
			UpdateParents(resourceId, "", parentIds);
		}

		public void SetQueryParameter(string name, string value)
		{
			// Queues an extra parameter for each request SendData builds; CombineQueryParameters
			// ANDs any "q" entry here with the client's own filters.
			SetListParameter(queryParameters, name, value, false);
		}

		/// <summary>
		/// Adds a member to a shared drive. Operation 1 makes SendPermissionRequest create the
		/// permission, and the new permission id is read from /json/id of the reply.
		/// </summary>
		public string CreateSharedDrivePermission(string driveId, int role, int permissionType, string email)
		{
			ValidateId(driveId, "Must specify a shared drive Id when calling this method.", true);
			RequireValue(email, "Must specify an email when calling this method.");
			PermissionEntry permission;
			// Role 3 maps to owner in FormatRole and is refused here, as are values outside 0 to
			// 5; only permission types 0 and 1, which are sent with an emailAddress, are allowed.
			if (role < 0 || role > 5 || role == 3)
				throw new ProviderException(202, "Invalid role, must be 0, 1, 2, 4, or 5.");
			if (permissionType < 0 || permissionType > 1)
				throw new ProviderException(202, "Invalid permission type, must be 0 or 1.");
			permission = new PermissionEntry();
			permission.SetRole(role);
			permission.SetPermissionType(permissionType);
			permission.SetEmailAddress(email);
			permission.SetOperation(1);
			SendPermissionRequest(driveId, permission);
			SetPath("/json/id");
			return this.GetText();
		}

		/// <summary>
		/// Copies a file under a new name into the listed parents and returns the id of the copy
		/// from the reply.
		/// </summary>
		public string CopyFile(string resourceId, string newName, string parentIds)
		{
			ValidateId(resourceId, "Must specify a resource Id when calling this method.", true);
			RequireValue(newName, "Must specify a new name when calling this method.");
			TextBuilder path = new TextBuilder();
			StringList parents = new StringList();
			path.Assign("/drive/v3/files");
			path.AppendChar('/');
			path.AppendEncoded(resourceId);
			path.Append("/copy");
			// parentIds is split on commas into the parents array; for example, "a,b" becomes
			// ["a","b"].
			SplitList(parentIds, ",", parents);
			// supportsAllDrives=true is sent so that items in shared drives can be addressed as
			// well.
			AddQueryParameter("supportsAllDrives", "true");
			SetupWriter();
			resultWriter.BeginObject();
			base.WriteAttribute("name", newName);
			WriteNamedArray("parents", parents, 2);
			resultWriter.EndObject();
			SendRequest(path.Value(), 2, resultWriter.GetJson());
			SetPath("/json/id");
			return this.GetText();
		}

		/// <summary>
		/// Creates a folder by posting file metadata with the folder MIME type and returns the new
		/// folder's id.
		/// </summary>
		public string CreateFolder(string name, string parentIds)
		{
			RequireValue(name, "Must specify a name when calling this method.");
			StringList parents = new StringList();
			SplitList(parentIds, ",", parents);
			AddQueryParameter("supportsAllDrives", "true");
			SetupWriter();
			resultWriter.BeginObject();
			base.WriteAttribute("kind", "drive#file");
			base.WriteAttribute("name", name);
			base.WriteAttribute("mimeType", "application/vnd.google-apps.folder");
			WriteNamedArray("parents", parents, 2);
			// With IncludeFolderProperties on and at least one entry in resourceItems, the first
			// entry supplies the created and modified times, description and starred flag.
			if (includeFolderProperties && resourceItems.Count() > 0)
			{
				RemoteItem template = (RemoteItem)resourceItems.Get(0);
				WriteValue("createdTime", template.GetCreatedTime(), 2);
				WriteValue("description", template.GetDescription(), 2);
				WriteValue("modifiedTime", template.GetModifiedTime(), 2);
				WriteValue("starred", template.IsStarred() ? "true" : "", 4);
			}
			resultWriter.EndObject();
			SendRequest("/drive/v3/files", 2, resultWriter.GetJson());
			SetPath("/json/id");
			return this.GetText();
		}

		/// <summary>
		/// Creates a shared drive; both arguments must be non-empty, and requestId goes into the
		/// query string. Returns the new drive's id.
		/// </summary>
		public string CreateSharedDrive(string name, string requestId)
		{
			RequireValue(name, "Must specify a name when calling this method.");
			RequireValue(requestId, "Must specify a non-empty request Id when calling this method.");
			AddQueryParameter("requestId", requestId);
			SetupWriter();
			resultWriter.BeginObject();
			base.WriteAttribute("kind", "drive#drive");
			base.WriteAttribute("name", name);
			resultWriter.EndObject();
			SendRequest("/drive/v3/drives", 2, resultWriter.GetJson());
			SetPath("/json/id");
			return this.GetText();
		}

		/// <summary>
		/// Deletes the item by id using the same method code as DeleteSharedDrive; the id is
		/// URL-encoded into the path.
		/// </summary>
		public void DeleteFile(string resourceId)
		{
			ValidateId(resourceId, "Must specify a resource Id when calling this method.", true);
			TextBuilder path = new TextBuilder();
			path.Assign("/drive/v3/files");
			path.AppendChar('/');
			path.AppendEncoded(resourceId);
			AddQueryParameter("supportsAllDrives", "true");
			SendRequest(path.Value(), 6, "");
		}

		public void DeleteSharedDrive(string driveId)
		{
			ValidateId(driveId, "Must specify a shared drive Id when calling this method.", true);
			TextBuilder path = new TextBuilder();
			path.Assign("/drive/v3/drives");
			path.AppendChar('/');
			path.AppendEncoded(driveId);
			SendRequest(path.Value(), 6, "");
		}

		/// <summary>
		/// Downloads a file or exports a Google-native document. All metadata is fetched first, to
		/// reject folders (item type 1) with 607 and to learn the MIME type and size.
		/// </summary>
		public void WriteRaw(string resourceId, string exportMimeType)
		{
			ValidateId(resourceId, "Must specify a resource Id when calling this method.", true);
			RemoteItem item = new RemoteItem();
			FetchResourceMetadata(resourceId, "*", item);
			if (item.GetItemType() == 1)
				throw new ProviderException(607, "The specified resource is a folder and cannot be downloaded.");
			TextBuilder exportType = new TextBuilder();
			TextBuilder extension = new TextBuilder();
			exportType.Assign(exportMimeType);
			// With no exportMimeType, the item's MIME type goes through ResolveExportFormat:
			// native types come back as an export MIME type plus extension and are exported, and
			// other types come back empty and are downloaded as raw bytes.
			if (exportType.Length() == 0)
			{
				exportType.Assign(item.GetMimeType());
				this.ResolveExportFormat(exportType, extension);
			}
			// An explicit exportMimeType skips ResolveExportFormat, so extension stays empty and
			// the local file name is used as given.
			if (exportType.Length() > 0)
			{
				// Example: local file "out/Report" with DocsExportFormat docx gives extension
				// ".docx"; the lower-cased path does not end with ".docx", so the extension is
				// added and the changed local file is applied before the export. A path ending in
				// "report.DOCX" already matches and is kept.
				if (base.localFile.GetLength() > 0 && extension.Length() > 0)
				{
					TextBuilder localPath = new TextBuilder();
					TextBuilder expectedExtension = new TextBuilder();
					localPath.Assign(base.localFile.GetPath());
					expectedExtension.CopyFrom(extension);
					localPath.ToLower();
					expectedExtension.ToLower();
					if (!localPath.EndsWith(expectedExtension.Value()))
					{
						base.localFile.AddExtension(extension.Value());
						this.ApplyLocalFile(base.localFile);
					}
				}
				ExportFile(resourceId, exportType.Value());
			}
			else
			{
				DownloadMedia(resourceId, item.GetSize());
			}
		}

		/// <summary>
		/// Sends the delete method code to the files/trash route with no item id, which the Drive
		/// API treats as emptying the user's trash.
		/// </summary>
		public void TrashFile()
		{
			TextBuilder path = new TextBuilder();
			path.Assign("/drive/v3/files");
			path.Append("/trash");
			SendRequest(path.Value(), 6, "");
		}

		public void RetrieveAboutInfo()
		{
			AddQueryParameter("fields", "*");
			SendRequest("/drive/v3/about", 1, "");
			// aboutInfo is reset first and only the fields present in the reply are set, so any
			// absent field keeps its reset value.
			aboutInfo.Reset();
			if (base.IsDefined("/json/canCreateDrives"))
			{
				aboutInfo.SetCanCreateDrives(this.IsTrueLiteral());
			}
			if (base.IsDefined("/json/storageQuota/usageInDrive"))
			{
				aboutInfo.SetUsageInDrive(this.GetLongValue());
			}
			if (base.IsDefined("/json/user/emailAddress"))
			{
				aboutInfo.SetEmailAddress(this.GetText());
			}
			if (base.IsDefined("/json/user/displayName"))
			{
				aboutInfo.SetDisplayName(this.GetText());
			}
			if (base.IsDefined("/json/user/permissionId"))
			{
				aboutInfo.SetPermissionId(this.GetText());
			}
			if (base.IsDefined("/json/storageQuota/limit"))
			{
				aboutInfo.SetLimit(this.GetLongValue());
			}
			if (base.IsDefined("/json/storageQuota/usage"))
			{
				aboutInfo.SetUsage(this.GetLongValue());
			}
			if (base.IsDefined("/json/storageQuota/usageInDriveTrash"))
			{
				aboutInfo.SetUsageInDriveTrash(this.GetLongValue());
			}
		}

		/// <summary>
		/// Stores the start page token through SetParentIds, which also clears any changes page
		/// token; SharedDriveId is passed as an optional driveId parameter.
		/// </summary>
		public void RetrieveStartPageToken()
		{
			TextBuilder path = new TextBuilder();
			path.Assign("/drive/v3/changes");
			path.Append("/startPageToken");
			AddQueryParameter("supportsAllDrives", "true");
			AddOptionalQueryParameter("driveId", sharedDriveId.Value());
			SendRequest(path.Value(), 1, "");
			SetPath("/json/startPageToken");
			SetParentIds(this.GetText());
		}

		/// <summary>
		/// Fetches a single permission and makes it the only entry of permissionEntries.
		/// </summary>
		public void GetPermission(string resourceId, string permissionId)
		{
			ValidateId(resourceId, "Must specify a file, folder, or shared drive Id when calling this method.", true);
			ValidateId(permissionId, "Must specify a permission Id when calling this method.", true);
			TextBuilder path = new TextBuilder();
			PermissionEntry permission = new PermissionEntry();
			path.Assign("/drive/v3/files");
			path.AppendChar('/');
			path.AppendEncoded(resourceId);
			path.Append("/permissions/");
			path.AppendEncoded(permissionId);
			AddQueryParameter("supportsAllDrives", "true");
			AddQueryParameter("fields", "*");
			AddQueryParameterIf(useDomainAdminAccess, "useDomainAdminAccess", "true");
			SendRequest(path.Value(), 1, "");
			ParsePermissionEntry("/json", permission);
			permissionEntries.Clear();
			// The permission page token is cleared, so a later ListPermissions starts from the
			// first page.
			IsDefined("");
			permissionEntries.Add(permission);
			FirePermissionList(permission.GetId(), permission.GetRole(), permission.GetPermissionType(), permission.GetEmailAddress(), permission.GetDomain(), permission.GetAllowFileDiscovery());
		}

		/// <summary>
		/// Fetches the metadata of each comma-separated id into a temporary list first;
		/// resourceItems is cleared and refilled only after every fetch has succeeded, so a failure
		/// leaves the previous contents and page token in place. Events are raised in id order.
		/// </summary>
		public void ListResources(string resourceIds)
		{
			StringList ids = new StringList();
			SplitList(resourceIds, ",", ids);
			try
			{
				EntryList items = new EntryList();
				for (int i = 0; i < ids.Count(); i++)
				{
					RemoteItem fetched = new RemoteItem();
					FetchResourceMetadata(ids.Get(i), "*", fetched);
					items.Add(fetched);
				}
				resourceItems.Clear();
				// The listing page token is cleared because the collection now holds fetched ids
				// rather than a page of a listing.
				SetFileListPageToken("");
				for (int i = 0; i < items.Count(); i++)
				{
					RemoteItem item = (RemoteItem)items.Get(i);
					resourceItems.Add(item);
					FireResourceList(item.GetId(), item.GetName(), item.GetOwnerName(), item.GetDescription(), item.GetItemType(), item.GetOwnerEmail(), item.GetCreatedTime(), item.GetModifiedTime(), item.GetSize(), item.IsTrashed());
				}
			}
			finally
			{
				this.EndRequest();
			}
		}

		/// <summary>
		/// Fetches a single shared drive, makes it the only entry of sharedDriveItems and clears
		/// the shared drive page token.
		/// </summary>
		public void GetSharedDrive(string driveId)
		{
			ValidateId(driveId, "Must specify a shared drive Id when calling this method.", true);
			TextBuilder path = new TextBuilder();
			SharedDriveEntry drive = new SharedDriveEntry();
			path.Assign("/drive/v3/drives");
			path.AppendChar('/');
			path.AppendEncoded(driveId);
			AddQueryParameter("fields", "*");
			AddQueryParameterIf(useDomainAdminAccess, "useDomainAdminAccess", "true");
			SendRequest(path.Value(), 1, "");
			ParseSharedDriveEntry("/json", drive);
			sharedDriveItems.Clear();
			SetSharedDrivePageToken("");
			sharedDriveItems.Add(drive);
			FireSharedDriveList(drive.GetId(), drive.GetName(), drive.GetCreatedTime(), drive.IsHidden(), drive.GetCapabilities(), drive.GetRestrictions());
		}

		public void QueryUploadStatus()
		{
			RequireValue(resumeUrl.Value(), "ResumeURL must be set before calling this method.");
			int followRedirects = this.GetFollowRedirects();
			TextBuilder savedHeaders = new TextBuilder();
			TextBuilder headers = new TextBuilder();
			savedHeaders.Assign(this.GetOtherHeaders());
			headers.Append("Content-Length: 0\r\n");
			headers.Append("Content-Range: bytes */*\r\n");
			// Redirects are turned off so that a 308 status is not followed as a redirect; the
			// previous setting and headers are restored in finally.
			SetFollowRedirects(0);
			this.SetOtherHeaders(headers.Value());
			try
			{
				try
				{
					useAbsoluteUrl = true;
					SendRequest(resumeUrl.Value(), 5, "");
				}
				catch (ProviderException)
				{
					// A 308 reply surfaces as a ProviderException. ParseResumeRange then sets
					// transferOffset from the Range header and returns 0, so the exception is
					// swallowed; any other failure, or a 308 without a usable Range, is rethrown.
					if (ParseResumeRange() > 0)
						throw;
				}
			}
			finally
			{
				SetFollowRedirects(followRedirects);
				this.SetOtherHeaders(savedHeaders.Value());
				useAbsoluteUrl = false;
			}
		}

		/// <summary>
		/// Lists one page of changes. Example flow: with no tokens, the first call fetches a start
		/// token and uses it; a reply with nextPageToken "X" stores X and clears the start token;
		/// the next call sends X; the last page's newStartPageToken replaces X, and later calls
		/// poll from there.
		/// </summary>
		public void ListChanges()
		{
			if (changesPageToken.Length() == 0 && startPageToken.Length() == 0)
			{
				RetrieveStartPageToken();
			}
			AddQueryParameter("pageToken", changesPageToken.Length() > 0 ? changesPageToken.Value() : startPageToken.Value());
			AddQueryParameter("supportsAllDrives", "true");
			if (includeItemsFromAllDrives)
			{
				AddQueryParameter("includeItemsFromAllDrives", "true");
				AddOptionalQueryParameter("driveId", sharedDriveId.Value());
			}
			AddQueryParameterIf(maxResults != -1, "pageSize", maxResults);
			SendRequest("/drive/v3/changes", 1, "");
			// The collection is cleared unless appending to a continued listing: with
			// appendResults set and a changes token already held, new entries go after the old
			// ones.
			if (!(base.appendResults && changesPageToken.Length() != 0))
			{
				changeEntries.Clear();
			}
			this.ParseChanges();
			// A reply carries nextPageToken while more pages remain and newStartPageToken on the
			// last page; storing either through its setter clears the other token.
			if (base.IsDefined("/json/nextPageToken"))
			{
				this.SetChangesPageToken(this.GetText());
			}
			else if (base.IsDefined("/json/newStartPageToken"))
			{
				SetParentIds(this.GetText());
			}
		}

		/// <summary>
		/// Lists items whose parent is any of the given folders into childResourceItems. Ids "a,b"
		/// give the filter "'a' in parents or 'b' in parents"; an empty list throws 604.
		/// </summary>
		public void SetParentQuery(string folderIds)
		{
			StringList ids = new StringList();
			SplitList(folderIds, ",", ids);
			TextBuilder query;
			if (ids.Count() == 0)
				throw new ProviderException(604, "Must supply at least one folder Id when calling this method.");
			query = new TextBuilder();
			for (int i = 0; i < ids.Count(); i++)
			{
				if (i > 0)
				{
					query.Append(" or ");
				}
				query.AppendChar('\'');
				query.Append(EscapeQueryValue(ids.Get(i)));
				query.Append("' in parents");
			}
			SetListParameter(base.requestParameters, "q", query.Value(), true);
			ListResourcesPage(true);
		}

		/// <summary>
		/// Backslashes are escaped before single quotes, so the backslashes added for quotes are
		/// not doubled again; for example, x'y becomes x\'y.
		/// </summary>
		private static string EscapeQueryValue(string value)
		{
			if (value == null)
				return value;
			return value.Replace("\\", "\\\\").Replace("'", "\\'");
		}

		/// <summary>
		/// Reads the item's parents field and lists those parent ids through ListResources, so
		/// resourceItems ends up holding the item's parents.
		/// </summary>
		public void ListChildResources(string resourceId)
		{
			ValidateId(resourceId, "Must specify a resource Id when calling this method.", true);
			RemoteItem item = new RemoteItem();
			try
			{
				// keepRequestState is set after a fresh ResetRequestState, so SendData's finally
				// block skips its reset between the metadata fetch and the listing; finally clears
				// the flag even on failure.
				keepRequestState = true;
				base.ResetRequestState();
				FetchResourceMetadata(resourceId, "parents", item);
				ListResources(item.GetParents());
			}
			finally
			{
				keepRequestState = false;
			}
		}

		/// <summary>
		/// Lists one page of an item's permissions, continuing from the permission page token when
		/// one is held.
		/// </summary>
		public void ListPermissions(string resourceId)
		{
			ValidateId(resourceId, "Must specify a file, folder, or shared drive Id when calling this method.", true);
			TextBuilder path = new TextBuilder();
			path.Assign("/drive/v3/files");
			path.AppendChar('/');
			path.AppendEncoded(resourceId);
			path.Append("/permissions");
			AddQueryParameter("supportsAllDrives", "true");
			AddQueryParameter("fields", "*");
			AddOptionalQueryParameter("pageToken", permissionPageToken.Value());
			AddQueryParameterIf(maxPermissionResults != -1, "pageSize", maxPermissionResults);
			AddQueryParameterIf(useDomainAdminAccess, "useDomainAdminAccess", "true");
			SendRequest(path.Value(), 1, "");
			// Cleared unless appendResults is set and this call continues from a held token.
			if (!(base.appendResults && permissionPageToken.Length() != 0))
			{
				permissionEntries.Clear();
			}
			ParsePermissions();
			// The token is cleared when the reply has no nextPageToken, so the next call starts
			// from the first page again.
			IsDefined(base.IsDefined("/json/nextPageToken") ? this.GetText() : "");
		}

		public void ListNextResources()
		{
			// Lists files into resourceItems, continuing from fileListPageToken when one is held.
			ListResourcesPage(false);
		}

		/// <summary>
		/// Lists one page of shared drives into sharedDriveItems, with the same clear-or-append
		/// rule and token handling as the other listings.
		/// </summary>
		public void ListSharedDrives()
		{
			AddOptionalQueryParameter("pageToken", sharedDrivePageToken.Value());
			AddQueryParameterIf(maxSharedDriveResults != -1, "pageSize", maxSharedDriveResults);
			AddQueryParameterIf(useDomainAdminAccess, "useDomainAdminAccess", "true");
			AddQueryParameter("fields", "*");
			SendRequest("/drive/v3/drives", 1, "");
			if (!(base.appendResults && sharedDrivePageToken.Length() != 0))
			{
				sharedDriveItems.Clear();
			}
			ParseSharedDrives();
			SetSharedDrivePageToken(base.IsDefined("/json/nextPageToken") ? this.GetText() : "");
		}

		/// <summary>
		/// Replaces all current parents with newParentIds: the item's parents are fetched first and
		/// passed as removeParents in the same update request that carries addParents.
		/// </summary>
		public void MoveResource(string resourceId, string newParentIds)
		{
			ValidateId(resourceId, "Must specify a resource Id when calling this method.", true);
			RemoteItem item = new RemoteItem();
			try
			{
				keepRequestState = true;
				base.ResetRequestState();
				FetchResourceMetadata(resourceId, "parents", item);
				UpdateParents(resourceId, item.GetParents(), newParentIds);
			}
			finally
			{
				keepRequestState = false;
			}
		}

		public void IsDefinedPair(string resourceId, string parentIds)
		{
			ValidateId(resourceId, "Must specify a resource Id when calling this method.", true);
			// Removes the listed parents from the item and adds none.
			UpdateParents(resourceId, parentIds, "");
		}

		public void RemoveSharedDriveMember(string driveId, string permissionId)
		{
			ValidateId(driveId, "Must specify a shared drive Id when calling this method.", true);
			ValidateId(permissionId, "Must specify a permission Id when calling this method.", true);
			PermissionEntry permission = new PermissionEntry();
			permission.SetId(permissionId);
			// Operation 3 makes SendPermissionRequest address the permission by id and send the
			// delete method code.
			permission.SetOperation(3);
			SendPermissionRequest(driveId, permission);
		}

		public void RestoreResource(string resourceId)
		{
			ValidateId(resourceId, "Must specify a resource Id when calling this method.", true);
			// Clears the trashed flag through the same update that TrashResource uses.
			this.SetTrashed(resourceId, false);
		}

		public void SendRawRequest(string httpMethod, string requestPath, string body)
		{
			// Only the method codes 1, 2, 3, 5, 6 and 7 pass the switch below; any other code
			// throws 202.
			int method = ParseHttpMethod(httpMethod, 1);
			bool valid;
			switch (method)
			{
				case 1:
				case 2:
				case 3:
				case 5:
				case 7:
					valid = true;
					break;
				default:
					valid = method == 6;
					break;
			}
			if (!valid)
				throw new ProviderException(202, "HttpMethod must be GET, HEAD, POST, PUT, PATCH, or DELETE.");
			if (TextLength(requestPath) == 0)
				throw new ProviderException(202, "RequestPath must not be empty.");
			TextBuilder path = new TextBuilder();
			path.Assign("/drive/v3");
			// requestPath is non-empty at this point, so reading its first character is in range;
			// "about" and "/about" both become "/drive/v3/about".
			if (requestPath[0] != '/')
			{
				path.AppendChar('/');
			}
			path.Append(requestPath);
			PrepareTransfer(false, -1L, false);
			this.SendHttpRequest(path.Value(), method, body, false);
			// The response body is always read into dataBuffer; when it is JSON, its text is also
			// passed to WriteContent.
			ReadResponseBody(dataBuffer, false);
			if (this.IsJson())
			{
				TextBuilder response = new TextBuilder();
				GetResponseText(response);
				this.WriteContent(response);
			}
		}

		public void SetSharedDriveHidden(string driveId, bool hidden)
		{
			ValidateId(driveId, "Must specify a shared drive Id when calling this method.", true);
			TextBuilder path = new TextBuilder();
			path.Assign("/drive/v3/drives");
			path.AppendChar('/');
			path.AppendEncoded(driveId);
			// Hiding and unhiding are separate routes under the drive, each posted with an empty
			// body.
			path.Append(hidden ? "/hide" : "/unhide");
			SendRequest(path.Value(), 2, "");
		}

		public void TrashResource(string resourceId)
		{
			ValidateId(resourceId, "Must specify a resource Id when calling this method.", true);
			this.SetTrashed(resourceId, true);
		}

		/// <summary>
		/// Sends every pending entry of permissionEntries for one item. A failure stops the loop
		/// and is rethrown with the same code and a message naming the failing index, for example
		/// "...at index 2: ...".
		/// </summary>
		public void ApplyPermissions(string resourceId)
		{
			ValidateId(resourceId, "Must specify a resource Id when calling this method.", true);
			base.ResetRequestState();
			keepRequestState = true;
			for (int i = 0; i < permissionEntries.Count(); i++)
			{
				PermissionEntry permission = (PermissionEntry)permissionEntries.Get(i);
				try
				{
					SendPermissionRequest(resourceId, permission);
				}
				catch (System.Exception ex)
				{
					// keepRequestState is cleared before rethrowing, because this method sets and
					// clears it without a finally block.
					keepRequestState = false;
					TextBuilder message = new TextBuilder();
					message.Assign("The following error occurred while processing the Permission item at index ");
					message.AppendInt(i);
					message.Append(": ");
					message.Append(ProviderException.GetMessage(ex));
					throw new ProviderException(ProviderException.GetCode(ex), message.Value());
				}
			}
			keepRequestState = false;
		}

		public void UploadExistingResource(string resourceId)
		{
			ValidateId(resourceId, "Must specify a resource Id when calling this method.", true);
			// The item must already be in resourceItems, where a listing or CreateResource put it;
			// its name, MIME type and other metadata are sent as the update, and 604 is thrown
			// when the id is not there.
			RemoteItem item = FindResourceById(resourceId);
			if (item == null)
			{
				TextBuilder message = new TextBuilder();
				message.Assign("Could not find an item in the Resource");
				message.Append("s collection property");
				message.Append(" with the specified resource Id.");
				throw new ProviderException(604, message.Value());
			}
			this.UploadResource("", "", item, true);
		}

		public void SetSharedDriveRestrictions(string driveId, string name, int setFlags, int unsetFlags)
		{
			ValidateId(driveId, "Must specify a shared drive Id when calling this method.", true);
			TextBuilder path;
			int changedFlags;
			// There is nothing to change, so no request is sent.
			if (TextLength(name) == 0 && setFlags == 0 && unsetFlags == 0)
				return;
			// Only bits 1, 2, 4 and 8 are valid: 16 | 15 is 31, not 15, so 16 is refused.
			if ((setFlags | 15) != 15)
				throw new ProviderException(202, "Invalid flag present in SetRestrictions value.");
			if ((unsetFlags | 15) != 15)
				throw new ProviderException(202, "Invalid flag present in UnsetRestrictions value.");
			// A flag cannot be both set and unset in the same call.
			if ((setFlags & unsetFlags) != 0)
				throw new ProviderException(202, "No flag may be present in both SetRestrictions and UnsetRestrictions.");
			path = new TextBuilder();
			path.Assign("/drive/v3/drives");
			path.AppendChar('/');
			path.AppendEncoded(driveId);
			AddQueryParameterIf(useDomainAdminAccess, "useDomainAdminAccess", "true");
			SetupWriter();
			resultWriter.BeginObject();
			WriteValue("name", name, 2);
			if (setFlags != 0 || unsetFlags != 0)
			{
				resultWriter.WritePropertyName("restrictions");
				resultWriter.BeginObject();
				// Only the flags named in either mask are written, each as true when set and false
				// when unset. Example: setFlags 2 and unsetFlags 8 give changedFlags 10, so
				// copyRequiresWriterPermission is sent as true, driveMembersOnly as false, and the
				// other two are omitted.
				changedFlags = setFlags | unsetFlags;
				if (HasFlag(changedFlags, 1))
				{
					WriteBool("adminManagedRestrictions", HasFlag(setFlags, 1));
				}
				if (HasFlag(changedFlags, 2))
				{
					WriteBool("copyRequiresWriterPermission", HasFlag(setFlags, 2));
				}
				if (HasFlag(changedFlags, 4))
				{
					WriteBool("domainUsersOnly", HasFlag(setFlags, 4));
				}
				if (HasFlag(changedFlags, 8))
				{
					WriteBool("driveMembersOnly", HasFlag(setFlags, 8));
				}
				resultWriter.EndObject();
			}
			resultWriter.EndObject();
			SendRequest(path.Value(), 7, resultWriter.GetJson());
		}

		public void SetSharedDriveMemberRole(string driveId, string permissionId, int role)
		{
			ValidateId(driveId, "Must specify a shared drive Id when calling this method.", true);
			ValidateId(permissionId, "Must specify a permission Id when calling this method.", true);
			// The same role rule as CreateSharedDrivePermission; operation 2 makes
			// SendPermissionRequest update the existing permission by id.
			if (role < 0 || role > 5 || role == 3)
				throw new ProviderException(202, "Invalid role, must be 0, 1, 2, 4, or 5.");
			PermissionEntry permission = new PermissionEntry();
			permission.SetId(permissionId);
			permission.SetRole(role);
			permission.SetOperation(2);
			SendPermissionRequest(driveId, permission);
		}

		public string CreateResource(string name, string mimeType)
		{
			RequireValue(name, "Must specify a file name to use as the new resource name when calling this method.");
			// The first entry of resourceItems, when there is one, supplies the metadata of the
			// new file, and the new id is written back into it so that UploadExistingResource can
			// find it later.
			RemoteItem template = resourceItems.Count() > 0 ? (RemoteItem)resourceItems.Get(0) : null;
			this.UploadResource(name, mimeType, template, false);
			SetPath("/json/id");
			if (template != null)
			{
				template.SetId(this.GetText());
			}
			return this.GetText();
		}

		/// <summary>
		/// Sends one permission change according to its operation: 1 creates, 2 updates the role,
		/// and 3 or higher deletes.
		/// </summary>
		private void SendPermissionRequest(string resourceId, PermissionEntry permission)
		{
			int operation = permission.GetOperation();
			TextBuilder path, text;
			int method;
			// Operation 0 marks an entry with nothing pending; every parsed entry has it, so
			// listed permissions are not resent.
			if (operation == 0)
				return;
			path = new TextBuilder();
			path.Assign("/drive/v3/files");
			path.AppendChar('/');
			path.AppendEncoded(resourceId);
			path.Append("/permissions");
			// Update and delete address an existing permission by its id; create posts to the
			// collection.
			if (operation >= 2)
			{
				path.AppendChar('/');
				path.AppendEncoded(permission.GetId());
			}
			AddQueryParameter("supportsAllDrives", "true");
			AddQueryParameterIf(useDomainAdminAccess, "useDomainAdminAccess", "true");
			SetupWriter();
			if (operation == 1 || operation == 2)
			{
				AddQueryParameterIf(transferOwnership, "transferOwnership", "true");
				text = new TextBuilder();
				resultWriter.BeginObject();
				FormatRole(permission.GetRole(), text);
				base.WriteAttribute("role", text.Value());
				if (operation == 1)
				{
					this.FormatPermissionType(permission.GetPermissionType(), text);
					base.WriteAttribute("type", text.Value());
					// Types 0 and 1 take an email address; types 2 and 3 take allowFileDiscovery
					// instead, and type 2 also takes the domain.
					if (permission.GetPermissionType() <= 1)
					{
						base.WriteAttribute("emailAddress", permission.GetEmailAddress());
					}
					else
					{
						if (permission.GetPermissionType() == 2)
						{
							base.WriteAttribute("domain", permission.GetDomain());
						}
						WriteBool("allowFileDiscovery", permission.GetAllowFileDiscovery());
					}
				}
				resultWriter.EndObject();
			}
			// Create uses the same method code as the other create calls, update the one used by
			// the other updates, and everything else the delete code.
			switch (operation)
			{
				case 1:
					method = 2;
					break;
				case 2:
					method = 7;
					break;
				default:
					method = 6;
					break;
			}
			SendRequest(path.Value(), method, resultWriter.GetJson());
			// The operation is reset to 0 only after the request succeeded, so an ApplyPermissions
			// run repeated after a failure resends the failed entry and those after it, but not
			// the earlier ones.
			permission.SetOperation(0);
			if (operation == 1)
			{
				SetPath("/json/id");
				permission.SetId(this.GetText());
			}
		}

		/// <summary>
		/// Writes the file metadata JSON into resultWriter for UploadResource. createdTime and
		/// parents are written only when creating, trashed only when updating, and
		/// copyRequiresWriterPermission never for folders.
		/// </summary>
		private void WriteResourceMetadata(string name, string mimeType, RemoteItem item, bool updating)
		{
			SetupWriter();
			resultWriter.BeginObject();
			base.WriteAttribute("kind", "drive#file");
			base.WriteAttribute("name", name);
			WriteValue("mimeType", mimeType, 2);
			StringList parents;
			if (item != null)
			{
				if (item.GetItemType() != 1)
				{
					WriteBool("copyRequiresWriterPermission", item.GetCopyRequiresWriterPermission());
				}
				WriteValue("description", item.GetDescription(), 2);
				WriteValue("modifiedTime", item.GetModifiedTime(), 2);
				WriteBool("starred", item.IsStarred());
				if (!updating)
				{
					parents = new StringList();
					WriteValue("createdTime", item.GetCreatedTime(), 2);
					SplitList(item.GetParents(), ",", parents);
					WriteNamedArray("parents", parents, 2);
				}
				if (updating)
				{
					WriteBool("trashed", item.IsTrashed());
				}
			}
			resultWriter.EndObject();
		}

		/// <summary>
		/// Downloads the raw bytes of a non-native file with alt=media.
		/// </summary>
		private void DownloadMedia(string resourceId, long size)
		{
			TextBuilder path = new TextBuilder();
			TextBuilder headers = new TextBuilder();
			TextBuilder savedHeaders = new TextBuilder();
			try
			{
				path.Assign("/drive/v3/files");
				path.AppendChar('/');
				path.AppendEncoded(resourceId);
				AddQueryParameter("alt", "media");
				AddQueryParameter("supportsAllDrives", "true");
				SetBinaryResponse(true);
				savedHeaders.Assign(this.GetOtherHeaders());
				// A resumed download asks for the rest of the file; for example, transferOffset
				// 1000 adds "Range: bytes=1000-". Existing headers are kept, with a line break
				// added if they lack one, and restored in finally.
				if (transferOffset > 0L)
				{
					headers.Assign(this.GetOtherHeaders());
					if (headers.Length() > 0 && !headers.EndsWith("\r\n"))
					{
						headers.Append("\r\n");
					}
					headers.Append("Range: bytes=");
					headers.AppendLong(transferOffset);
					headers.Append("-\r\n");
					this.SetOtherHeaders(headers.Value());
				}
				PrepareDownloadTarget(true, size);
				this.SendHttpRequest(path.Value(), 1, "", false);
			}
			finally
			{
				this.SetOtherHeaders(savedHeaders.Value());
				base.FinishDownload();
			}
			ReadResponseBody(dataBuffer, true);
		}

		/// <summary>
		/// Exports a native document in two requests on the same URL: the first (with
		/// keepRequestOpen set) reads the response headers, and the second fetches the content.
		/// </summary>
		private void ExportFile(string resourceId, string mimeType)
		{
			base.PrepareDownload();
			TextBuilder path = new TextBuilder();
			try
			{
				path.Assign("/drive/v3/files");
				path.AppendChar('/');
				path.AppendEncoded(resourceId);
				path.Append("/export");
				AddQueryParameter("mimeType", mimeType);
				AddQueryParameter("supportsAllDrives", "true");
				// The range header asks for the whole body, and Accept-Encoding identity asks for
				// it uncompressed.
				base.AddHeader("Range", "bytes=0-");
				base.AddHeader("Accept-Encoding", "identity");
				keepRequestOpen = true;
				this.SendHttpRequest(path.Value(), 3, "", false);
				keepRequestOpen = false;
				// The first request's Content-Length becomes the expected size passed to
				// PrepareDownloadTarget before the second request.
				PrepareDownloadTarget(false, this.ParseLong(GetResponseHeader("Content-Length")));
				this.SendHttpRequest(path.Value(), 1, "", false);
			}
			finally
			{
				keepRequestOpen = false;
				base.FinishDownload();
			}
			// Without a local file or output stream, the exported bytes are kept in dataBuffer.
			if (base.localFile.GetLength() == 0 && outputStream == null)
			{
				CopyResponseTo(dataBuffer);
			}
		}

		/// <summary>
		/// Returns the first entry of resourceItems with a matching id, or null when none matches.
		/// </summary>
		protected internal RemoteItem FindResourceById(string resourceId)
		{
			for (int i = 0; i < resourceItems.Count(); i++)
			{
				RemoteItem item = (RemoteItem)resourceItems.Get(i);
				if (CompareStrings(resourceId, item.GetId()) == 0)
					return item;
			}
			return null;
		}

		/// <summary>
		/// "drive" maps to 1 and any other value, including an empty one, maps to 0.
		/// </summary>
		private int ParseChangeType(string value)
		{
			int changeType;
			if (CompareStrings(value, "drive") != 0)
				changeType = 0;
			else
				changeType = 1;
			return changeType;
		}

		/// <summary>
		/// Maps the scope 0 to 3 onto the corpora value; anything unexpected falls back to "user".
		/// </summary>
		private void FormatCorpora(int scope, TextBuilder result)
		{
			switch (scope)
			{
				case 3:
					result.Assign("allDrives");
					break;
				case 2:
					result.Assign("drive");
					break;
				case 1:
					result.Assign("domain");
					break;
				default:
					result.Assign("user");
					break;
			}
		}

		/// <summary>
		/// Appends the export extension unless the name already ends with it, comparing
		/// case-insensitively: "Budget" as a spreadsheet with xlsx becomes "Budget.xlsx", while
		/// "budget.XLSX" is left unchanged. Non-native types leave the name as it is.
		/// </summary>
		private void BuildNormalizedFileName(RemoteItem item, TextBuilder result)
		{
			TextBuilder mimeType = new TextBuilder();
			TextBuilder extension = new TextBuilder();
			result.Assign(item.GetName());
			mimeType.Assign(item.GetMimeType());
			TextBuilder lowerName, lowerExtension;
			if (result.Length() > 0 && mimeType.Length() > 0)
			{
				this.ResolveExportFormat(mimeType, extension);
				if (mimeType.Length() > 0 && extension.Length() > 0)
				{
					lowerName = new TextBuilder();
					lowerExtension = new TextBuilder();
					lowerName.CopyFrom(result);
					lowerExtension.CopyFrom(extension);
					lowerName.ToLower();
					lowerExtension.ToLower();
					if (!lowerName.EndsWith(lowerExtension.Value()))
					{
						result.Append(extension.Value());
					}
				}
			}
		}

		/// <summary>
		/// The inverse of FormatRole; "reader" and any unknown role both map to 0.
		/// </summary>
		private int ParseRole(string value)
		{
			if (CompareStrings(value, "organizer") == 0)
				return 5;
			else if (CompareStrings(value, "fileOrganizer") == 0)
				return 4;
			else if (CompareStrings(value, "owner") == 0)
				return 3;
			else if (CompareStrings(value, "writer") == 0)
				return 2;
			else if (CompareStrings(value, "commenter") == 0)
				return 1;
			else
				return 0;
		}

		private void FormatRole(int role, TextBuilder result)
		{
			switch (role)
			{
				case 5:
					result.Assign("organizer");
					break;
				case 4:
					result.Assign("fileOrganizer");
					break;
				case 3:
					result.Assign("owner");
					break;
				case 2:
					result.Assign("writer");
					break;
				case 1:
					result.Assign("commenter");
					break;
				default:
					result.Assign("reader");
					break;
			}
		}

		/// <summary>
		/// The inverse of FormatPermissionType; "user" and any unknown value both map to 0.
		/// </summary>
		private int ParsePermissionType(string value)
		{
			if (CompareStrings(value, "anyone") == 0)
				return 3;
			else if (CompareStrings(value, "domain") == 0)
				return 2;
			else if (CompareStrings(value, "group") == 0)
				return 1;
			else
				return 0;
		}

		private void FormatPermissionType(int permissionType, TextBuilder result)
		{
			switch (permissionType)
			{
				case 3:
					result.Assign("anyone");
					break;
				case 2:
					result.Assign("domain");
					break;
				case 1:
					result.Assign("group");
					break;
				default:
					result.Assign("user");
					break;
			}
		}

		/// <summary>
		/// Fetches metadata while keeping the queued request state, for calls made from outside
		/// this class.
		/// </summary>
		protected internal void LoadResourceMetadata(string resourceId, string fields, RemoteItem item)
		{
			try
			{
				keepRequestState = true;
				base.ResetRequestState();
				FetchResourceMetadata(resourceId, fields, item);
			}
			finally
			{
				keepRequestState = false;
			}
		}

		/// <summary>
		/// fields selects which metadata the reply contains: "*" asks for all of it, "parents" for
		/// only the parent ids.
		/// </summary>
		private void FetchResourceMetadata(string resourceId, string fields, RemoteItem item)
		{
			TextBuilder path = new TextBuilder();
			path.Assign("/drive/v3/files");
			path.AppendChar('/');
			path.AppendEncoded(resourceId);
			AddOptionalQueryParameter("fields", fields);
			AddQueryParameter("supportsAllDrives", "true");
			SendRequest(path.Value(), 1, "");
			ParseResourceEntry("/json", item);
		}

		/// <summary>
		/// Lists one page of files; children selects which token and collection are used
		/// (resourcePageToken and childResourceItems, or fileListPageToken and resourceItems).
		/// </summary>
		private void ListResourcesPage(bool children)
		{
			TextBuilder corpora;
			// Scope 2 lists a single shared drive, so it cannot run without SharedDriveId.
			if (listResourcesScope == 2 && sharedDriveId.Length() == 0)
				throw new ProviderException(604, "SharedDrive must be set to a valid shared drive Id when ListResourcesScope is set to 2.");
			corpora = new TextBuilder();
			AddQueryParameter("supportsAllDrives", "true");
			FormatCorpora(listResourcesScope, corpora);
			AddQueryParameter("corpora", corpora.Value());
			AddQueryParameter("fields", "*");
			AddOptionalQueryParameter("pageToken", children ? resourcePageToken.Value() : fileListPageToken.Value());
			AddQueryParameterIf(maxResults != -1, "pageSize", maxResults);
			// includeItemsFromAllDrives is forced for scopes 2 and 3 regardless of the setting.
			AddQueryParameterIf(listResourcesScope >= 2 || includeItemsFromAllDrives, "includeItemsFromAllDrives", "true");
			AddQueryParameterIf(listResourcesScope == 2, "driveId", sharedDriveId.Value());
			// The folder filters are queued as q entries, which CombineQueryParameters ANDs with
			// any parent filter and with the caller's q.
			if (listResourcesMode == 1)
			{
				SetListParameter(base.requestParameters, "q", "mimeType != 'application/vnd.google-apps.folder'", true);
			}
			else if (listResourcesMode == 2)
			{
				SetListParameter(base.requestParameters, "q", "mimeType = 'application/vnd.google-apps.folder'", true);
			}
			SendRequest("/drive/v3/files", 1, "");
			// Each collection is cleared unless appendResults is set and this call continues from
			// its own held token.
			if (children && !(base.appendResults && resourcePageToken.Length() != 0))
			{
				childResourceItems.Clear();
			}
			else if (!children && !(base.appendResults && fileListPageToken.Length() != 0))
			{
				resourceItems.Clear();
			}
			ParseResources(children);
			if (children)
			{
				this.SetResourcePageToken(base.IsDefined("/json/nextPageToken") ? this.GetText() : "");
			}
			else
			{
				SetFileListPageToken(base.IsDefined("/json/nextPageToken") ? this.GetText() : "");
			}
			// true only when the reply has incompleteSearch set to true; otherwise false.
			searchIncomplete = base.IsDefined("/json/incompleteSearch") && this.IsTrueLiteral();
		}

		/// <summary>
		/// Adds and removes parents in one update request. When both lists normalize to empty, no
		/// request is sent.
		/// </summary>
		private void UpdateParents(string resourceId, string removeParentIds, string addParentIds)
		{
			TextBuilder removeParents = new TextBuilder();
			TextBuilder addParents = new TextBuilder();
			NormalizeList(removeParentIds, ",", removeParents);
			NormalizeList(addParentIds, ",", addParents);
			if (removeParents.Length() == 0 && addParents.Length() == 0)
				return;
			TextBuilder path = new TextBuilder();
			path.Assign("/drive/v3/files");
			path.AppendChar('/');
			path.AppendEncoded(resourceId);
			AddQueryParameter("supportsAllDrives", "true");
			AddQueryParameter("fields", "id,parents");
			AddOptionalQueryParameter("removeParents", removeParents.Value());
			AddOptionalQueryParameter("addParents", addParents.Value());
			SendRequest(path.Value(), 7, "");
		}

		private void ParseChanges()
		{
			TextBuilder path = new TextBuilder();
			path.Assign("/json/changes");
			SetPath(path.Value());
			// XPath array indexes start at 1, so entry i is read from "/json/changes/[i+1]".
			for (int count = base.GetChildCount(), i = 0; i < count; i++)
			{
				ChangeEntry change = new ChangeEntry();
				path.Assign("/json/changes");
				path.Append("/[");
				path.AppendInt(i + 1);
				path.AppendChar(']');
				this.ParseChangeEntry(path.Value(), change);
				changeEntries.Add(change);
				FireChangeList(change.GetFileId(), change.GetDriveId(), change.IsRemoved(), change.GetTime(), change.GetChangeType());
			}
		}

		private void ParseChangeEntry(string path, ChangeEntry change)
		{
			if (base.IsDefinedPair(path, "/removed"))
			{
				change.SetRemoved(this.IsTrueLiteral());
			}
			if (base.IsDefinedPair(path, "/fileId"))
			{
				change.SetFileId(this.GetText());
			}
			if (base.IsDefinedPair(path, "/driveId"))
			{
				change.SetDriveId(this.GetText());
			}
			if (base.IsDefinedPair(path, "/time"))
			{
				change.SetTime(this.GetText());
			}
			if (base.IsDefinedPair(path, "/changeType"))
			{
				change.SetChangeType(ParseChangeType(this.GetText()));
			}
		}

		private void ParsePermissions()
		{
			TextBuilder path = new TextBuilder();
			path.Assign("/json/permissions");
			SetPath(path.Value());
			for (int count = base.GetChildCount(), i = 0; i < count; i++)
			{
				PermissionEntry permission = new PermissionEntry();
				path.Assign("/json/permissions");
				path.Append("/[");
				path.AppendInt(i + 1);
				path.AppendChar(']');
				ParsePermissionEntry(path.Value(), permission);
				permissionEntries.Add(permission);
				FirePermissionList(permission.GetId(), permission.GetRole(), permission.GetPermissionType(), permission.GetEmailAddress(), permission.GetDomain(), permission.GetAllowFileDiscovery());
			}
		}

		/// <summary>
		/// Each parsed permission starts with operation 0, so ApplyPermissions skips it until a
		/// caller marks it for a change.
		/// </summary>
		private void ParsePermissionEntry(string path, PermissionEntry permission)
		{
			permission.SetOperation(0);
			if (base.IsDefinedPair(path, "/allowFileDiscovery"))
			{
				permission.SetAllowFileDiscovery(this.IsTrueLiteral());
			}
			if (base.IsDefinedPair(path, "/domain"))
			{
				permission.SetDomain(this.GetText());
			}
			if (base.IsDefinedPair(path, "/emailAddress"))
			{
				permission.SetEmailAddress(this.GetText());
			}
			if (base.IsDefinedPair(path, "/id"))
			{
				permission.SetId(this.GetText());
			}
			if (base.IsDefinedPair(path, "/role"))
			{
				permission.SetRole(ParseRole(this.GetText()));
			}
			if (base.IsDefinedPair(path, "/type"))
			{
				permission.SetPermissionType(ParsePermissionType(this.GetText()));
			}
		}

		/// <summary>
		/// Parses the files array of a listing page, adding each item to the collection chosen by
		/// children and raising one event per item.
		/// </summary>
		private void ParseResources(bool children)
		{
			TextBuilder path = new TextBuilder();
			path.Assign("/json/files");
			SetPath(path.Value());
			int count = base.GetChildCount();
			for (int i = 0; i < count; i++)
			{
				RemoteItem item = new RemoteItem();
				path.Assign("/json/files");
				path.Append("/[");
				path.AppendInt(i + 1);
				path.AppendChar(']');
				ParseResourceEntry(path.Value(), item);
				if (children)
				{
					childResourceItems.Add(item);
				}
				else
				{
					resourceItems.Add(item);
				}
				FireResourceList(item.GetId(), item.GetName(), item.GetOwnerName(), item.GetDescription(), item.GetItemType(), item.GetOwnerEmail(), item.GetCreatedTime(), item.GetModifiedTime(), item.GetSize(), item.IsTrashed());
			}
		}

		private void ParseResourceEntry(string path, RemoteItem item)
		{
			TextBuilder parentsPath;
			StringList parents;
			int count;
			if (base.IsDefinedPair(path, "/copyRequiresWriterPermission"))
			{
				item.SetCopyRequiresWriterPermission(this.IsTrueLiteral());
			}
			if (base.IsDefinedPair(path, "/createdTime"))
			{
				item.SetCreatedTime(this.GetText());
			}
			if (base.IsDefinedPair(path, "/description"))
			{
				item.SetDescription(this.GetText());
			}
			if (base.IsDefinedPair(path, "/fullFileExtension"))
			{
				item.SetFullFileExtension(this.GetText());
			}
			if (base.IsDefinedPair(path, "/iconLink"))
			{
				item.SetIconLink(this.GetText());
			}
			if (base.IsDefinedPair(path, "/id"))
			{
				item.SetId(this.GetText());
			}
			if (base.IsDefinedPair(path, "/md5Checksum"))
			{
				item.SetMd5Checksum(this.GetText());
			}
			if (base.IsDefinedPair(path, "/mimeType"))
			{
				item.SetMimeType(this.GetText());
				// Item type 1 means folder, decided by the folder MIME type; every other type is
				// 0, which WriteRaw and WriteResourceMetadata rely on.
				item.SetItemType(CompareStrings(item.GetMimeType(), "application/vnd.google-apps.folder") != 0 ? 0 : 1);
			}
			if (base.IsDefinedPair(path, "/modifiedTime"))
			{
				item.SetModifiedTime(this.GetText());
			}
			if (base.IsDefinedPair(path, "/name"))
			{
				item.SetName(this.GetText());
			}
			if (base.IsDefinedPair(path, "/originalFilename"))
			{
				item.SetOriginalFilename(this.GetText());
			}
			// Only the first owner is kept.
			if (base.IsDefinedPair(path, "/owners/[1]/displayName"))
			{
				item.SetOwnerName(this.GetText());
			}
			if (base.IsDefinedPair(path, "/owners/[1]/emailAddress"))
			{
				item.SetOwnerEmail(this.GetText());
			}
			// The parents array is joined with commas; for example, ["a","b"] is stored as "a,b",
			// the same format MoveResource and WriteResourceMetadata split again.
			if (base.IsDefinedPair(path, "/parents"))
			{
				parentsPath = new TextBuilder();
				parentsPath.Assign(path);
				parentsPath.Append("/parents");
				parents = new StringList();
				count = base.GetChildCount();
				for (int i = 1; i <= count; i++)
				{
					WriteIndexed(parentsPath.Value(), i);
					parents.Add(this.GetText());
				}
				JoinList(parents, ",", parentsPath);
				item.SetParents(parentsPath.Value());
			}
			if (base.IsDefinedPair(path, "/driveId"))
			{
				item.SetDriveId(this.GetText());
			}
			if (base.IsDefinedPair(path, "/size"))
			{
				item.SetSize(this.GetLongValue());
			}
			if (base.IsDefinedPair(path, "/starred"))
			{
				item.SetStarred(this.IsTrueLiteral());
			}
			if (base.IsDefinedPair(path, "/trashed"))
			{
				item.SetTrashed(this.IsTrueLiteral());
			}
			if (base.IsDefinedPair(path, "/viewedByMe"))
			{
				item.SetViewedByMe(this.IsTrueLiteral());
			}
			if (base.IsDefinedPair(path, "/webViewLink"))
			{
				item.SetWebViewLink(this.GetText());
			}
		}

		/// <summary>
		/// Parses the drives array of a listing page into sharedDriveItems, raising one event per
		/// drive.
		/// </summary>
		private void ParseSharedDrives()
		{
			TextBuilder path = new TextBuilder();
			path.Assign("/json/drives");
			SetPath(path.Value());
			for (int count = base.GetChildCount(), i = 0; i < count; i++)
			{
				SharedDriveEntry drive = new SharedDriveEntry();
				path.Assign("/json/drives");
				path.Append("/[");
				path.AppendInt(i + 1);
				path.AppendChar(']');
				ParseSharedDriveEntry(path.Value(), drive);
				sharedDriveItems.Add(drive);
				FireSharedDriveList(drive.GetId(), drive.GetName(), drive.GetCreatedTime(), drive.IsHidden(), drive.GetCapabilities(), drive.GetRestrictions());
			}
		}

		private void ParseSharedDriveEntry(string path, SharedDriveEntry drive)
		{
			TextBuilder capabilitiesPath;
			int capabilities;
			TextBuilder restrictionsPath;
			int restrictions;
			if (base.IsDefinedPair(path, "/capabilities"))
			{
				capabilitiesPath = new TextBuilder();
				capabilitiesPath.Assign(path);
				capabilitiesPath.Append("/capabilities");
				// Each true capability sets one bit; for example, canAddChildren and canCopy true
				// and all others false give 1 | 64 = 65.
				capabilities = 0;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canAddChildren") && this.IsTrueLiteral())
					capabilities |= 1;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canChangeCopyRequiresWriterPermissionRestriction") && this.IsTrueLiteral())
					capabilities |= 2;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canChangeDomainUsersOnlyRestriction") && this.IsTrueLiteral())
					capabilities |= 4;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canChangeDriveBackground") && this.IsTrueLiteral())
					capabilities |= 8;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canChangeDriveMembersOnlyRestriction") && this.IsTrueLiteral())
					capabilities |= 16;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canComment") && this.IsTrueLiteral())
					capabilities |= 32;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canCopy") && this.IsTrueLiteral())
					capabilities |= 64;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canDeleteChildren") && this.IsTrueLiteral())
					capabilities |= 128;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canDeleteDrive") && this.IsTrueLiteral())
					capabilities |= 256;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canDownload") && this.IsTrueLiteral())
					capabilities |= 512;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canEdit") && this.IsTrueLiteral())
					capabilities |= 1024;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canListChildren") && this.IsTrueLiteral())
					capabilities |= 2048;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canManageMembers") && this.IsTrueLiteral())
					capabilities |= 4096;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canReadRevisions") && this.IsTrueLiteral())
					capabilities |= 8192;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canRename") && this.IsTrueLiteral())
					capabilities |= 16384;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canRenameDrive") && this.IsTrueLiteral())
					capabilities |= 32768;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canShare") && this.IsTrueLiteral())
					capabilities |= 65536;
				if (base.IsDefinedPair(capabilitiesPath.Value(), "/canTrashChildren") && this.IsTrueLiteral())
					capabilities |= 131072;
				drive.SetCapabilities(capabilities);
			}
			if (base.IsDefinedPair(path, "/createdTime"))
			{
				drive.SetCreatedTime(this.GetText());
			}
			if (base.IsDefinedPair(path, "/hidden"))
			{
				drive.SetHidden(this.IsTrueLiteral());
			}
			if (base.IsDefinedPair(path, "/id"))
			{
				drive.SetId(this.GetText());
			}
			if (base.IsDefinedPair(path, "/name"))
			{
				drive.SetName(this.GetText());
			}
			if (base.IsDefinedPair(path, "/restrictions"))
			{
				restrictionsPath = new TextBuilder();
				restrictionsPath.Assign(path);
				restrictionsPath.Append("/restrictions");
				// The restriction bits 1, 2, 4 and 8 match the flags SetSharedDriveRestrictions
				// accepts.
				restrictions = 0;
				if (base.IsDefinedPair(restrictionsPath.Value(), "/adminManagedRestrictions") && this.IsTrueLiteral())
					restrictions |= 1;
				if (base.IsDefinedPair(restrictionsPath.Value(), "/copyRequiresWriterPermission") && this.IsTrueLiteral())
					restrictions |= 2;
				if (base.IsDefinedPair(restrictionsPath.Value(), "/domainUsersOnly") && this.IsTrueLiteral())
					restrictions |= 4;
				if (base.IsDefinedPair(restrictionsPath.Value(), "/driveMembersOnly") && this.IsTrueLiteral())
					restrictions |= 8;
				drive.SetRestrictions(restrictions);
			}
		}

		/// <summary>
		/// Returns 0 after taking the resume point from a 308 reply, and 600 otherwise. Example:
		/// status "HTTP/1.1 308 ..." with Range "bytes=0-524287" has the dash at index 7; the text
		/// after it parses as 524287, so transferOffset becomes 524288.
		/// </summary>
		private int ParseResumeRange()
		{
			TextBuilder range = new TextBuilder();
			TextBuilder status = new TextBuilder();
			status.Assign(GetStatusLine());
			int dash;
			if (status.IndexOf("308") > 0)
			{
				range.Assign(GetResponseHeader("Range"));
				if (range.Length() > 0)
				{
					dash = range.IndexOf("-");
					if (dash > 0)
					{
						range.RemoveStart(dash + 1);
						transferOffset = range.ParseLong() + 1L;
						return 0;
					}
				}
			}
			return 600;
		}

		/// <summary>
		/// Opens a resumable upload session and stores its URL in resumeUrl; the body is the
		/// metadata JSON already in resultWriter.
		/// </summary>
		private void CreateUploadSession(long length, string contentType, string resourceId)
		{
			TextBuilder path = new TextBuilder();
			TextBuilder headers = new TextBuilder();
			TextBuilder savedHeaders = new TextBuilder();
			savedHeaders.Assign(this.GetOtherHeaders());
			headers.Assign(this.GetOtherHeaders());
			if (headers.Length() > 0 && !headers.EndsWith("\r\n"))
			{
				headers.Append("\r\n");
			}
			// The declared size is sent only for resumable uploads; for example, 1048576 bytes
			// gives "X-Upload-Content-Length: 1048576".
			if (useResumableUpload)
			{
				headers.Append("X-Upload-Content-Length");
				headers.Append(": ");
				headers.AppendLong(length);
				headers.Append("\r\n");
			}
			if (this.TextLength(contentType) != 0)
			{
				headers.Append("X-Upload-Content-Type");
				headers.Append(": ");
				headers.Append(contentType);
				headers.Append("\r\n");
			}
			path.Assign("/upload/drive/v3/files");
			if (this.TextLength(resourceId) > 0)
			{
				path.AppendChar('/');
				path.AppendEncoded(resourceId);
			}
			AddQueryParameter("supportsAllDrives", "true");
			AddQueryParameter("uploadType", "resumable");
			this.SetOtherHeaders(headers.Value());
			try
			{
				// A new file uses the same method code as the other create calls; an existing one,
				// addressed by id, uses the update code.
				this.SendHttpRequest(path.Value(), this.TextLength(resourceId) == 0 ? 2 : 7, resultWriter.GetJson(), false);
			}
			finally
			{
				this.SetOtherHeaders(savedHeaders.Value());
			}
			// The session URL comes from the Location header; a reply without one throws 600.
			resumeUrl.Assign(GetResponseHeader("Location"));
			if (resumeUrl.Length() == 0)
				throw new ProviderException(600, "Failed to create upload session.");
		}

		/// <summary>
		/// Creates or updates a file with content: metadata is written first, then content is sent
		/// either with no body, in one request to a new session, or in chunks.
		/// </summary>
		private void UploadResource(string name, string mimeType, RemoteItem item, bool updating)
		{
			TextBuilder tempFile;
			bool usingTempFile;
			long length;
			TextBuilder savedContentType, savedHeaders;
			int followRedirects;
			TextBuilder path;
			// A resumed resumable upload needs the session URL of the earlier attempt.
			if (useResumableUpload && transferOffset > 0L && resumeUrl.Length() == 0)
				throw new ProviderException(609, "ResumeURL must be set before attempting to resume an upload.");
			base.PrepareUpload();
			tempFile = new TextBuilder();
			usingTempFile = false;
			length = GetUploadLength(dataBuffer);
			// When the content must be transformed, it is written to a temporary file first, and
			// the upload length becomes that file's size; the file is deleted in finally.
			if ((length > 0L || inputStream != null) && base.RequiresTransform())
			{
				CreateTempFileName(tempFile);
				TransformToFile(tempFile.Value(), true, dataBuffer, inputStream);
				usingTempFile = true;
				length = GetFileSize(tempFile.Value());
			}
			savedContentType = new TextBuilder();
			savedHeaders = new TextBuilder();
			followRedirects = this.GetFollowRedirects();
			try
			{
				savedContentType.Assign(this.GetContentType());
				savedHeaders.Assign(this.GetOtherHeaders());
				base.ResetRequestState();
				keepRequestState = true;
				if (updating)
				{
					// An update with no content sends an empty MIME type, so the existing one is
					// not replaced.
					WriteResourceMetadata(item.GetName(), length > 0L ? item.GetMimeType() : "", item, true);
				}
				else
				{
					WriteResourceMetadata(name, mimeType, item, false);
				}
				// With no content, the metadata is sent as a plain create or update on the files
				// route instead of opening a session.
				if (length == 0L)
				{
					path = new TextBuilder();
					path.Assign("/drive/v3/files");
					if (updating)
					{
						path.AppendChar('/');
						path.AppendEncoded(item.GetId());
					}
					else
					{
						SetUploadLength(0L);
					}
					AddQueryParameter("supportsAllDrives", "true");
					SendRequest(path.Value(), updating ? 7 : 2, resultWriter.GetJson());
				}
				else
				{
					// When resuming, no new session is opened; the stored resumeUrl is used and
					// the upload continues from transferOffset.
					if (!(useResumableUpload && transferOffset > 0L))
					{
						CreateUploadSession(length, mimeType, updating ? item.GetId() : "");
					}
					SetContentType(mimeType);
					if (useResumableUpload)
					{
						// Redirects are turned off so that the 308 replies between chunks reach
						// OnFragmentWritten.
						SetFollowRedirects(0);
						UploadInChunks(length, dataBuffer, tempFile.Value());
					}
					else
					{
						this.UploadContent(length, tempFile.Value());
					}
				}
			}
			finally
			{
				// Restores the content type, headers, redirect setting and request-state flag
				// saved above, whether the upload succeeded or not.
				if (usingTempFile)
					DeleteTempFile(tempFile.Value());
				SetContentType(savedContentType.Value());
				this.SetOtherHeaders(savedHeaders.Value());
				SetFollowRedirects(followRedirects);
				keepRequestState = false;
				this.EndRequest();
			}
		}

		/// <summary>
		/// Updates only the trashed flag; fields limits the reply to the id and trashed state.
		/// </summary>
		private void SetTrashed(string resourceId, bool trashed)
		{
			TextBuilder path = new TextBuilder();
			path.Assign("/drive/v3/files");
			path.AppendChar('/');
			path.AppendEncoded(resourceId);
			AddQueryParameter("supportsAllDrives", "true");
			AddQueryParameter("fields", "id,trashed");
			SetupWriter();
			resultWriter.BeginObject();
			WriteBool("trashed", trashed);
			resultWriter.EndObject();
			SendRequest(path.Value(), 7, resultWriter.GetJson());
		}

		/// <summary>
		/// Turns a Google-native MIME type into its export MIME type in place and sets extension,
		/// or clears both for non-native types. Example: DocsExportFormat "pdf" turns the document
		/// type into "application/pdf" with extension ".pdf"; an unknown format throws 202.
		/// </summary>
		private void ResolveExportFormat(TextBuilder mimeType, TextBuilder extension)
		{
			TextBuilder format = new TextBuilder();
			int comma;
			if (mimeType.EqualsIgnoreCase("application/vnd.google-apps.document"))
			{
				format.Assign(docsExportFormat.Value());
				// A leading dot is dropped, so ".pdf" and "pdf" behave the same.
				if (format.IndexOf('.') == 0)
				{
					format.RemoveStart(1);
				}
				// A value of the form extension,mime is taken as given; for example,
				// "md,text/markdown" gives MIME type "text/markdown" and extension ".md".
				comma = format.IndexOf(',');
				if (comma != -1)
				{
					mimeType.Assign(format.SubstringFrom(comma + 1));
					format.KeepRange(0, comma);
				}
				else if (CompareNoCase(format.Value(), "docx") == 0)
				{
					mimeType.Assign("application/vnd.openxmlformats-officedocument.wordprocessingml.document");
				}
				else if (CompareNoCase(format.Value(), "epub") == 0)
				{
					mimeType.Assign("application/epub+zip");
				}
				else if (CompareNoCase(format.Value(), "htm") == 0 || CompareNoCase(format.Value(), "html") == 0)
				{
					mimeType.Assign("text/html");
				}
				else if (CompareNoCase(format.Value(), "odt") == 0)
				{
					mimeType.Assign("application/vnd.oasis.opendocument.text");
				}
				else if (CompareNoCase(format.Value(), "pdf") == 0)
				{
					mimeType.Assign("application/pdf");
				}
				else if (CompareNoCase(format.Value(), "rtf") == 0)
				{
					mimeType.Assign("application/rtf");
				}
				else if (CompareNoCase(format.Value(), "txt") == 0)
				{
					mimeType.Assign("text/plain");
				}
				else if (CompareNoCase(format.Value(), "zip") == 0)
				{
					mimeType.Assign("application/zip");
				}
				else
				{
					throw new ProviderException(202, "Invalid value set for DocsExportFormat setting.");
				}
			}
			else if (mimeType.EqualsIgnoreCase("application/vnd.google-apps.drawing"))
			{
				format.Assign(drawingsExportFormat.Value());
				if (format.IndexOf('.') == 0)
				{
					format.RemoveStart(1);
				}
				comma = format.IndexOf(',');
				if (comma != -1)
				{
					mimeType.Assign(format.SubstringFrom(comma + 1));
					format.KeepRange(0, comma);
				}
				else if (CompareNoCase(format.Value(), "jpg") == 0 || CompareNoCase(format.Value(), "jpeg") == 0)
				{
					mimeType.Assign("image/jpeg");
				}
				else if (CompareNoCase(format.Value(), "pdf") == 0)
				{
					mimeType.Assign("application/pdf");
				}
				else if (CompareNoCase(format.Value(), "png") == 0)
				{
					mimeType.Assign("image/png");
				}
				else if (CompareNoCase(format.Value(), "svg") == 0)
				{
					mimeType.Assign("image/svg+xml");
				}
				else
				{
					throw new ProviderException(202, "Invalid value set for DrawingsExportFormat setting.");
				}
			}
			else if (mimeType.EqualsIgnoreCase("application/vnd.google-apps.form"))
			{
				// Forms and scripts have fixed exports that no setting changes.
				mimeType.Assign("application/zip");
				format.Assign("zip");
			}
			else if (mimeType.EqualsIgnoreCase("application/vnd.google-apps.script"))
			{
				mimeType.Assign("application/vnd.google-apps.script+json");
				format.Assign("json");
			}
			else if (mimeType.EqualsIgnoreCase("application/vnd.google-apps.spreadsheet"))
			{
				format.Assign(sheetsExportFormat.Value());
				if (format.IndexOf('.') == 0)
				{
					format.RemoveStart(1);
				}
				comma = format.IndexOf(',');
				if (comma != -1)
				{
					mimeType.Assign(format.SubstringFrom(comma + 1));
					format.KeepRange(0, comma);
				}
				else if (CompareNoCase(format.Value(), "csv") == 0)
				{
					mimeType.Assign("text/csv");
				}
				else if (CompareNoCase(format.Value(), "ods") == 0)
				{
					mimeType.Assign("application/vnd.oasis.opendocument.spreadsheet");
				}
				else if (CompareNoCase(format.Value(), "pdf") == 0)
				{
					mimeType.Assign("application/pdf");
				}
				else if (CompareNoCase(format.Value(), "tsv") == 0)
				{
					mimeType.Assign("text/tab-separated-values");
				}
				else if (CompareNoCase(format.Value(), "xlsx") == 0)
				{
					mimeType.Assign("application/vnd.openxmlformats-officedocument.spreadsheetml.sheet");
				}
				else if (CompareNoCase(format.Value(), "zip") == 0)
				{
					mimeType.Assign("application/zip");
				}
				else
				{
					throw new ProviderException(202, "Invalid value set for SheetsExportFormat setting.");
				}
			}
			else if (mimeType.EqualsIgnoreCase("application/vnd.google-apps.presentation"))
			{
				format.Assign(slidesExportFormat.Value());
				if (format.IndexOf('.') == 0)
				{
					format.RemoveStart(1);
				}
				comma = format.IndexOf(',');
				if (comma != -1)
				{
					mimeType.Assign(format.SubstringFrom(comma + 1));
					format.KeepRange(0, comma);
				}
				else if (CompareNoCase(format.Value(), "odp") == 0)
				{
					mimeType.Assign("application/vnd.oasis.opendocument.presentation");
				}
				else if (CompareNoCase(format.Value(), "pdf") == 0)
				{
					mimeType.Assign("application/pdf");
				}
				else if (CompareNoCase(format.Value(), "pptx") == 0)
				{
					mimeType.Assign("application/vnd.openxmlformats-officedocument.presentationml.presentation");
				}
				else if (CompareNoCase(format.Value(), "txt") == 0)
				{
					mimeType.Assign("text/plain");
				}
				else
				{
					throw new ProviderException(202, "Invalid value set for SlidesExportFormat setting.");
				}
			}
			else
			{
				// Non-native types leave both outputs empty, which tells WriteRaw to download the
				// raw bytes instead.
				mimeType.Clear();
				extension.Clear();
			}
			// A non-empty format becomes the extension with a leading dot.
			if (format.Length() > 0)
			{
				extension.Assign(".");
				extension.Append(format.Value());
			}
		}

		/// <summary>
		/// Sends all the content to the session in one request. For example, length 500 gives
		/// "Content-Length: 500" and "Content-Range: bytes 0-499/500".
		/// </summary>
		private void UploadContent(long length, string sourceFile)
		{
			this.SetContentRangeHeaders(length, 0L, length - 1L, length);
			bool fromMemory = IsMemoryUpload(sourceFile);
			// The request is skipped only when the upload comes from memory and dataBuffer is
			// empty.
			if (!fromMemory || dataBuffer.GetLength() != 0)
			{
				try
				{
					SetUploadLength(length);
					useAbsoluteUrl = true;
					if (fromMemory)
					{
						SendRequestWithContent(resumeUrl.Value(), 5, dataBuffer.GetBytes(), dataBuffer.GetLength(), true);
					}
					else
					{
						SendRequest(resumeUrl.Value(), 5, "");
					}
				}
				finally
				{
					base.CloseUploadSource();
				}
			}
		}

		/// <summary>
		/// Sends one chunk to the session. Example: offset 0, a chunk of 262144 bytes and a total
		/// of 1000000 give "bytes 0-262143/1000000".
		/// </summary>
		protected internal override void OnFragmentWritten(ByteBuffer chunk, long totalLength)
		{
			useAbsoluteUrl = true;
			this.SetContentRangeHeaders((long)chunk.GetLength(), transferOffset, transferOffset + chunk.GetLength() - 1L, totalLength);
			try
			{
				SendRequestWithContent(resumeUrl.Value(), 5, chunk.GetBytes(), chunk.GetLength(), true);
				// A successful reply means the upload is complete, so the offset moves to the end.
				transferOffset = totalLength;
			}
			catch (ProviderException)
			{
				useAbsoluteUrl = false;
				// A 308 reply arrives here as an exception; ParseResumeRange sets transferOffset
				// to the first byte the server lacks, so the next chunk starts there. Any other
				// failure is rethrown.
				if (ParseResumeRange() > 0)
					throw;
			}
		}

		/// <summary>
		/// Replaces all other headers with exactly these two lines; the saved headers are restored
		/// by the callers.
		/// </summary>
		private void SetContentRangeHeaders(long contentLength, long firstByte, long lastByte, long totalLength)
		{
			TextBuilder headers = new TextBuilder();
			headers.Assign("Content-Length: ");
			headers.AppendLong(contentLength);
			headers.Append("\r\nContent-Range: bytes ");
			headers.AppendLong(firstByte);
			headers.AppendChar('-');
			headers.AppendLong(lastByte);
			headers.AppendChar('/');
			headers.AppendLong(totalLength);
			headers.Append("\r\n");
			this.SetOtherHeaders(headers.Value());
		}

		/// <summary>
		/// Merges all queued q entries into one by wrapping each in parentheses and joining them
		/// with " and "; because the scan runs backwards, entries X then Y give "(Y) and (X)". A q
		/// from QueryParameters is ANDed again, for example "((Y) and (X)) and (Z)", and becomes
		/// the q itself when none was queued.
		/// </summary>
		private void CombineQueryParameters()
		{
			TextBuilder query = new TextBuilder();
			HeaderEntry entry;
			for (int i = base.requestParameters.Count() - 1; i >= 0; i--)
			{
				entry = (HeaderEntry)base.requestParameters.Get(i);
				if (CompareStrings(entry.GetName(), "q") == 0)
				{
					if (query.Length() > 0)
					{
						query.Append(" and ");
					}
					query.AppendChar('(');
					query.Append(entry.GetValue());
					query.AppendChar(')');
					base.requestParameters.RemoveAt(i);
				}
			}
			int queryIndex = -1;
			if (query.Length() > 0)
			{
				queryIndex = base.requestParameters.Count();
				AddQueryParameter("q", query.Value());
			}
			for (int i = 0; i < queryParameters.Count(); i++)
			{
				entry = (HeaderEntry)queryParameters.Get(i);
				if (CompareStrings(entry.GetName(), "q") == 0)
				{
					if (queryIndex >= 0)
					{
						if (this.TextLength(entry.GetValue()) > 0)
						{
							HeaderEntry existing = (HeaderEntry)base.requestParameters.Get(queryIndex);
							TextBuilder combined = new TextBuilder();
							combined.AppendChar('(');
							combined.Append(existing.GetValue());
							combined.Append(") and (");
							combined.Append(entry.GetValue());
							combined.AppendChar(')');
							existing.SetValue(combined.Value());
						}
						continue;
					}
					// Records the index that the appended entry takes, so a later q from the
					// caller's list merges into it.
					queryIndex = base.requestParameters.Count();
				}
				AddQueryParameter(entry.GetName(), entry.GetValue());
			}
		}

		/// <summary>
		/// Builds the request URL: hostName (without a trailing slash) plus path, or the path alone
		/// when it is absolute, then a query string made from every queued parameter, each name and
		/// value URL-encoded.
		/// </summary>
		private void BuildRequestUrl(string path, TextBuilder url)
		{
			int question;
			StringList pairs;
			TextBuilder name, value;
			int equals;
			HeaderEntry entry;
			if (!useAbsoluteUrl)
			{
				url.Assign(hostName.Value());
				if (url.EndsWith("/"))
				{
					url.KeepRange(0, url.Length() - 1);
				}
			}
			else
			{
				url.Clear();
			}
			url.Append(path);
			url.Trim();
			CombineQueryParameters();
			// A query string already in the path is moved into the parameter list: a pair such as
			// "a=b" is split at its first "=", a pair starting with "=" is dropped, and any other
			// pair is added with an empty value.
			question = url.IndexOf('?');
			if (question > -1)
			{
				pairs = new StringList();
				SplitList(url.SubstringFrom(question + 1), "&", pairs);
				url.KeepRange(0, question);
				name = new TextBuilder();
				value = new TextBuilder();
				for (int i = 0; i < pairs.Count(); i++)
				{
					name.Assign(pairs.Get(i));
					equals = name.IndexOf('=');
					if (equals >= 0 && equals < name.Length() - 1)
					{
						if (equals <= 0)
							continue;
						value.Assign(name.SubstringFrom(equals + 1));
						name.KeepRange(0, equals);
					}
					else
					{
						value.Clear();
					}
					AddQueryParameter(name.Value(), value.Value());
				}
			}
			for (int i = 0; i < base.requestParameters.Count(); i++)
			{
				entry = (HeaderEntry)base.requestParameters.Get(i);
				url.AppendChar(i > 0 ? '&' : '?');
				url.AppendEncoded(entry.GetName());
				url.AppendChar('=');
				url.AppendEncoded(entry.GetValue());
			}
		}

		/// <summary>
		/// Sends one request to the URL built from path and the queued parameters.
		/// </summary>
		protected internal override void SendData(string path, int method, byte[] content, int length, bool readResponse)
		{
			TextBuilder url;
			if (length < 0)
				length = content.Length;
			url = new TextBuilder();
			try
			{
				this.BuildRequestUrl(path, url);
				base.SetRequestUrl(url.Value());
				SetRequestBody(content, 0, length);
				this.ExecuteRequest(method, readResponse);
			}
			finally
			{
				// Unless a multi-step operation set keepRequestState, the queued parameters and
				// state are reset after every request, successful or not.
				if (!keepRequestState)
					base.ResetRequestState();
				base.ResetRequestBody();
				this.EndRequest();
			}
		}

		protected internal override void FinishTransfer()
		{
			// While the first export request runs, nothing is finished, so the second request
			// reuses the open transfer.
			if (!keepRequestOpen)
			{
				useAbsoluteUrl = false;
				base.FinishTransfer();
			}
		}

		/// <summary>
		/// Throws the error text found at /json/error/message, or the raw response when it cannot
		/// be parsed. "Invalid Credentials" or "Login Required" gives 603 and anything else 600, so
		/// this method never returns normally.
		/// </summary>
		protected internal override void WriteRequestLog(TextBuilder response)
		{
			TextBuilder message = new TextBuilder();
			SetupJsonWriter();
			try
			{
				jsonWriter.SetInput(response.Value());
				jsonWriter.Parse();
				jsonWriter.SetXPath("/json/error/message");
				message.Assign(jsonWriter.GetText());
			}
			catch (System.Exception)
			{
				message.AssignText(response.RawValue());
			}
			if (message.Contains("Invalid Credentials") || message.Contains("Login Required"))
			{
				throw new ProviderException(603, message.Value());
			}
			throw new ProviderException(600, message.Value());
		}

		//  Event wrappers
		public void FireChangeList(string fileId, string driveId, bool removed, string time, int changeType)
		{
			// Each Fire wrapper forwards to the owner's listener and does nothing when the owner
			// does not implement IDriveEventListener.
			if (eventListener != null)
			{
				eventListener.FireChangeList(fileId, driveId, removed, time, changeType);
			}
		}

		public override void FireFragmentComplete(int offset, int length, bool[] done)
		{
			// Chunk progress reaches the owner only through this override, under the same listener
			// check.
			if (eventListener != null)
			{
				eventListener.FireFragmentComplete(offset, length, done);
			}
		}

		public void FirePermissionList(string id, int role, int permissionType, string emailAddress, string domain, bool allowFileDiscovery)
		{
			if (eventListener != null)
			{
				eventListener.FirePermissionList(id, role, permissionType, emailAddress, domain, allowFileDiscovery);
			}
		}

		public void FireResourceList(string id, string name, string ownerName, string description, int itemType, string ownerEmail, string createdTime, string modifiedTime, long size, bool trashed)
		{
			if (eventListener != null)
			{
				eventListener.FireResourceList(id, name, ownerName, description, itemType, ownerEmail, createdTime, modifiedTime, size, trashed);
			}
		}

		public void FireSharedDriveList(string id, string name, string createdTime, bool hidden, int capabilities, int restrictions)
		{
			if (eventListener != null)
			{
				eventListener.FireSharedDriveList(id, name, createdTime, hidden, capabilities, restrictions);
			}
		}
	}
}
