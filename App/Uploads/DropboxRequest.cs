/*
 * Drives the Dropbox HTTP API from one stateful request object. Each public operation checks its
 * resource argument with ValidateResourcePath and builds a JSON body, or an "arg" extra field,
 * with the shared resultWriter. It then sends the request through SendText or a download or upload
 * helper, all of which end in SendData. SendData builds the final URL, applies the per-request
 * noAuthorization and noContentType flags, and resets transfer state unless a multi-step operation
 * has set keepRequestState. Responses are read through path queries (IsDefined, SetPath, GetText)
 * into the resources, sharedLinks and accountInfo stores, and are reported to the optional
 * IDropboxEvents sink. Paging cursors kept in fields link successive calls, so a continuing
 * request depends on what the previous one stored.
 */
using System;
using System.IO;
using System.Net;
using System.Security;

namespace App.Uploads {
/// <summary>
/// Holds both the option values callers set and the cursors and result lists left by the last
/// request, so calls on one instance build on each other; ResetTransfer returns all of them to the
/// defaults in ResetState.
/// </summary>
class DropboxRequest : JsonXPathAdapter, IDropboxEvents, IApiParameters, IFileTransferClient {
    
       public AccountInfo GetAccountInfo() {
           return accountInfo;
       }

       public string GetNodes() {
           return folderCursor.GetString();
       }

       /// <summary>
       /// A folder cursor and a change marker are kept mutually exclusive: a non-empty cursor
       /// clears a non-empty marker. The clearing call passes an empty string, which skips the
       /// matching test in SetChangeMarker, so the two setters cannot call each other back and
       /// forth.
       /// </summary>
       public void SetFolderCursor(string s) {
           if ((TextLength(s) > 0) && (TextLength(GetChangeMarker()) > 0)) {
               SetChangeMarker("");
           }
           folderCursor.Assign(s);
       }

       public int GetCreateLinkVisibility() {
           return createLinkVisibility;
       }

       public void SetCreateLinkVisibility(int val) {
           // A value outside 0–2 raises error 202 and leaves the stored value as it was.
           // Visibility 2 later makes CreateSharedLink demand a password.
           if (val < 0 || val > 2) throw new ProviderException(202, "CreateLinkVisibility must be set to 0, 1, or 2.");
           createLinkVisibility = val;
       }

       public int GetSubTree() {
           return downloadType;
       }

       public void SetDownloadType(int val) {
           // downloadType picks the file endpoint in DownloadResource: 0 download or export, 1
           // thumbnail, 2 preview. Folders are always fetched as a zip whatever it holds.
           if (val < 0 || val > 2) throw new ProviderException(202, "DownloadType must be set to 0, 1, or 2.");
           downloadType = val;
       }

       public string GetRevisionId() {
           return revisionId.GetString();
       }

       public void SetRevisionId(string s) {
           // An empty string is accepted and clears the revision. Any other value must pass
           // IsRevision, so "rev:1" is kept but "rev:" alone is rejected for being only four
           // characters. The stored text feeds UploadFile's update mode and DeleteResource's
           // parent_rev.
           if ((TextLength(s) > 0) && !IsRevision(s)) throw new ProviderException(202, "Invalid revision Id, must start with \"rev:\".");
           revisionId.Assign(s);
       }

       public int GetListRevisionsMode() {
           return listRevisionsMode;
       }

       public void SetListRevisionsMode(int val) {
           // 0 lets ExecuteListRequest choose the mode from the form of the resource, 1 forces
           // "path" and 2 forces "id".
           if (val < 0 || val > 2) throw new ProviderException(202, "ListRevisionsMode must be set to 0, 1, or 2.");
           listRevisionsMode = val;
       }

       public int GetMaxResults() {
           return maxResults;
       }

       public void SetMaxResults(int val) {
           // Read as (val != -1 && val < 1) || val > 2000. So -1 passes as the no-limit value, 0
           // and -5 fail the first part, 2001 fails the second, and 1 and 2000 pass. Only a
           // positive value is ever written into a request.
           if (val != -1 && val < 1 || val > 2000) throw new ProviderException(202, "Valid values for MaxResults are -1 or 1-2000 (inclusive).");
           maxResults = val;
       }

       public int GetMaxRevisionResults() {
           return maxRevisionResults;
       }

       public void SetMaxRevisionResults(int val) {
           // Same pattern with an upper bound of 100. The limit reaches list_revisions only when
           // it is positive.
           if (val != -1 && val < 1 || val > 100) throw new ProviderException(202, "Valid values for MaxRevisionResults are -1 or 1-100 (inclusive).");
           maxRevisionResults = val;
       }

       public int GetMaxSearchResults() {
           return maxSearchResults;
       }

       public void SetMaxSearchResults(int val) {
           // Same pattern with an upper bound of 1000. A positive value is written as max_results
           // in a new search, not in a continued one.
           if (val != -1 && val < 1 || val > 1000) throw new ProviderException(202, "Valid values for MaxSearchResults are -1 or 1-1000 (inclusive).");
           maxSearchResults = val;
       }

       public string GetChangeMarker() {
           return changeMarker.GetString();
       }

       public void SetChangeMarker(string s) {
           // Mirror of SetFolderCursor: a non-empty marker clears a non-empty folder cursor.
           // ExecuteListRequest therefore finds at most one of them set.
           if ((TextLength(s) > 0) && (TextLength(GetNodes()) > 0)) {
               SetFolderCursor("");
           }
           changeMarker.Assign(s);
       }

       /// <summary>
       /// Returns the list itself. Entries added through AddHeader are passed to SetExtraField by
       /// BuildRequestUrl on each request unless skipHeaders is set.
       /// </summary>
       public EntryList GetHeaders() {
           return headers;
       }

       public bool IsRenameIfExists() {
           return renameIfExists;
       }

       public void SetRenameIfExists(bool val) {
           // Feeds autorename in folder creation, copy, move and upload. It also changes
           // validation: with it set, a plain id is accepted as a copy or move destination, and
           // UploadFile never chooses overwrite mode.
           renameIfExists = val;
       }

       public byte[] GetContent() {
           return content.ToArray();
       }

       /// <summary>
       /// The same buffer is the upload source in HandleUpload and is passed to CompleteDownload by
       /// downloads and SendRequest, so data set here is shared with those operations.
       /// </summary>
       public void SetContent(byte[] value) {
           content.Set(value);
       }

       public string GetFolderPath() {
           return folderPath.GetString();
       }

       /// <summary>
       /// folderPath serves as ListFolderPage's continuation cursor. After each page
       /// ExecuteListRequest overwrites it with the next cursor, or empties it when has_more is not
       /// true.
       /// </summary>
       public void SetFolderPath(string s) {
           folderPath.Assign(s);
       }

       public EntryList GetResourceResults() {
           // The list is cleared or extended by listing, search and GetMetadata.
           // FindCachedMetadata scans it before DownloadResource asks the server for metadata.
           return resources;
       }

       public string GetFileCategories() {
           return fileCategories.GetString();
       }

       public void SetFileCategories(string s) {
           // Comma-separated text. A new search splits it with SplitList and sends the parts as
           // the file_categories array.
           fileCategories.Assign(s);
       }

       public string GetFileExtensions() {
           return fileExtensions.GetString();
       }

       public void SetFileExtensions(string s) {
           // Comma-separated like the categories. The parts go out as the file_extensions array of
           // a new search.
           fileExtensions.Assign(s);
       }

       public int GetSearchMode() {
           return searchMode;
       }

       public void SetSearchMode(int val) {
           // FormatFileStatus turns 0 into "active" and 1 into "deleted".
           if (val < 0 || val > 1) throw new ProviderException(202, "SearchMode must be set to 0 or 1.");
           searchMode = val;
       }

       public string GetSearchCursor() {
           return searchCursor.GetString();
       }

       public void SetSearchCursor(string s) {
           // A non-empty search cursor turns the next SearchFolder into a continue request. That
           // request sends only the cursor, so its folder and query arguments are ignored.
           searchCursor.Assign(s);
       }

       public bool IsSearchFilenameOnly() {
           return searchFilenameOnly;
       }

       public void SetSearchFilenameOnly(bool val) {
           searchFilenameOnly = val;
       }

       public string GetSharedLinkCursor() {
           return sharedLinkCursor.GetString();
       }

       public void SetSharedLinkCursor(string s) {
           // ListSharedLinks sends this cursor in preference to any path. After each call it
           // replaces the cursor, emptying it unless has_more is the literal true.
           sharedLinkCursor.Assign(s);
       }

       public EntryList GetSharedLinkResults() {
           return sharedLinks;
       }

       public int GetThumbnailFormat() {
           return thumbnailFormat;
       }

       public void SetThumbnailFormat(int val) {
           // FormatThumbnailFormat sends 0 as "jpeg" and 1 as "png".
           if (val < 0 || val > 1) throw new ProviderException(202, "ThumbnailFormat must be set to 0 or 1");
           thumbnailFormat = val;
       }

       public int GetThumbnailMode() {
           return thumbnailMode;
       }

       public void SetThumbnailMode(int val) {
           // FormatThumbnailMode sends 0 as "strict", 1 as "bestfit" and 2 as "fitone_bestfit".
           if (val < 0 || val > 2) throw new ProviderException(202, "ThumbnailMode must be set to 0, 1, or 2.");
           thumbnailMode = val;
       }

       public int GetThumbnailSize() {
           return thumbnailSize;
       }

       public void SetThumbnailSize(int val) {
           // Used as an index into FormatThumbnailSize's table. The default of 1 has no case of
           // its own and lands on "w64h64".
           if (val < 0 || val > 8) throw new ProviderException(202, "ThumbnailSize must be set to a value in the range 0-8 (inclusive).");
           thumbnailSize = val;
       }

       public string GetUploadSessionId() {
           return uploadSessionId.GetString();
       }

       public void SetUploadSessionId(string s) {
           // The first fragment of a resumable upload fills this, later fragments and the finish
           // request read it, and a successful finish clears it. Setting it by hand lets a resumed
           // upload continue an existing session.
           uploadSessionId.Assign(s);
       }

       public override void ResetTransfer() {
           // The base state is reset first. ResetState then restores this class's defaults and
           // empties its cursors, results and content.
           base.ResetTransfer();
           ResetState();
       }

       protected internal override string GetAttributeValue(ConfigProperty ln) {
            // Each branch below returns the current value when its IsQuery() check holds. Otherwise it
            // stores the new value and falls through to the empty return. The three account
            // entries are read-only.
            if (ln.IsNamed("AccountHomeNamespace") && ln.IsQuery()) {
                // A set request for one of the three account names matches none of the later
                // names, so it ends in the final else and goes to the base class.
                return accountInfo.GetHomeNamespace();
            }
            else if (ln.IsNamed("AccountHomePath") && ln.IsQuery()) {
                return accountInfo.GetHomePath();
            }
            else if (ln.IsNamed("AccountRootNamespace") && ln.IsQuery()) {
                return accountInfo.GetRootNamespace();
            }
            else if (ln.IsNamed("AllowCopySharedFolders")) {
                // Boolean entries answer with "True" or "False" and take GetBoolValue() when set.
                if (ln.IsQuery()) return this.allowCopySharedFolders ? "True" : "False";
                this.allowCopySharedFolders = ln.GetBoolValue();
            }
            else if (ln.IsNamed("AllowFolderDownloads")) {
                if (ln.IsQuery()) return this.allowFolderDownloads ? "True" : "False";
                allowFolderDownloads = ln.GetBoolValue();
            }
            else if (ln.IsNamed("AllowOwnershipTransfers")) {
                if (ln.IsQuery()) return this.allowOwnershipTransfers ? "True" : "False";
                this.allowOwnershipTransfers = ln.GetBoolValue();
            }
            else if (ln.IsNamed("ClientModifiedTime")) {
                if (ln.IsQuery()) return clientModifiedTime.GetString();
                clientModifiedTime.Assign(ln.GetValue());
            }
            else if (ln.IsNamed("CreateLinkExpiration")) {
                if (ln.IsQuery()) return this.createLinkExpiration.GetString();
                this.createLinkExpiration.Assign(ln.GetValue());
            }
            else if (ln.IsNamed("CreateLinkPassword")) {
                if (ln.IsQuery()) return this.createLinkPassword.GetString();
                this.createLinkPassword.Assign(ln.GetValue());
            }
            else if (ln.IsNamed("CreateLinkVisibility")) {
                // Integer entries go through the public setters, so configuration strings get the
                // same range checks and 202 errors as direct calls.
                if (ln.IsQuery()) return GetCreateLinkVisibility().ToString();
                SetCreateLinkVisibility(ln.GetIntValue());
            }
            else if (ln.IsNamed("Endpoint")) {
                // A non-empty Endpoint takes the place of the scheme and host of API URLs in
                // BuildRequestUrl.
                if (ln.IsQuery()) return endpoint.GetString();
                endpoint.Assign(ln.GetValue());
            }
            else if (ln.IsNamed("IfRevision")) {
                // IfRevision reads and writes the stored revision id, with the same "rev:" check
                // as SetRevisionId.
                if (ln.IsQuery()) return GetRevisionId();
                SetRevisionId(ln.GetValue());
            }
            else if (ln.IsNamed("IncludeDeleted")) {
                if (ln.IsQuery()) return includeDeleted ? "True" : "False";
                includeDeleted = ln.GetBoolValue();
            }
            else if (ln.IsNamed("IncludeMounted")) {
                if (ln.IsQuery()) return includeMounted ? "True" : "False";
                includeMounted = ln.GetBoolValue();
            }
            else if (ln.IsNamed("ListRevisionsMode")) {
                if (ln.IsQuery()) return GetListRevisionsMode().ToString();
                SetListRevisionsMode(ln.GetIntValue());
            }
            else if (ln.IsNamed("MaxResults")) {
                if (ln.IsQuery()) return GetMaxResults().ToString();
                SetMaxResults(ln.GetIntValue());
            }
            else if (ln.IsNamed("MaxRevisionResults")) {
                if (ln.IsQuery()) return GetMaxRevisionResults().ToString();
                SetMaxRevisionResults(ln.GetIntValue());
            }
            else if (ln.IsNamed("MaxSearchResults")) {
                if (ln.IsQuery()) return GetMaxSearchResults().ToString();
                SetMaxSearchResults(ln.GetIntValue());
            }
            else if (ln.IsNamed("MuteFileUploads")) {
                if (ln.IsQuery()) return muteFileUploads ? "True" : "False";
                muteFileUploads = ln.GetBoolValue();
            }
            else if (ln.IsNamed("PermanentlyDelete")) {
                if (ln.IsQuery()) return permanentlyDelete ? "True" : "False";
                permanentlyDelete = ln.GetBoolValue();
            }
            else if (ln.IsNamed("RecurseSubfolders")) {
                if (ln.IsQuery()) return recurseSubfolders ? "True" : "False";
                recurseSubfolders = ln.GetBoolValue();
            }
            else if (ln.IsNamed("RenameIfExists")) {
                if (ln.IsQuery()) return IsRenameIfExists() ? "True" : "False";
                SetRenameIfExists(ln.GetBoolValue());
            }
            else if (ln.IsNamed("ThumbnailFormat")) {
                if (ln.IsQuery()) return GetThumbnailFormat().ToString();
                SetThumbnailFormat(ln.GetIntValue());
            }
            else if (ln.IsNamed("ThumbnailMode")) {
                if (ln.IsQuery()) return GetThumbnailMode().ToString();
                SetThumbnailMode(ln.GetIntValue());
            }
            else if (ln.IsNamed("ThumbnailSize")) {
                if (ln.IsQuery()) return GetThumbnailSize().ToString();
                SetThumbnailSize(ln.GetIntValue());
            }
            else {
                // Names not handled here go to the base class unchanged, and its answer is
                // returned.
                return base.GetAttributeValue(ln);
            }
            // Reached only after a value has been stored, so a set always answers with an empty
            // string.
            return "";
       }


   public String CopyResource(String f, String t) {
     TextBuilder fromPath=new TextBuilder(), toPath=new TextBuilder();
     // The source may be a path or a plain id, but not an id followed by a path. The destination
     // may be a path or an id-prefixed path, and a plain id only while renameIfExists is set. The
     // id of the new copy is read from metadata/id in the response.
     ValidateResourcePath("FromResource", f, true, false, true, false, false, fromPath);
     ValidateResourcePath("ToResourcePath", t, true, true, renameIfExists, false, false, toPath);


     CopyOrMove(fromPath.GetString(), toPath.GetString(), true);
     SetPath("/json/metadata/id");

     return GetText();
   }

       public void AddHeader(string s, string s2) {
           // Adds a name and value to headers. BuildRequestUrl later hands each entry to
           // SetExtraField.
           AddEntry(headers, s, s2, false);
       }

       public string CreateFolder(string s) {
           TextBuilder resourcePath=new TextBuilder();

           // Empty values, plain ids and revisions are refused. The new folder is either a path or
           // an id followed by a relative path, and ResolveParentPath rewrites the latter before
           // the body is built.
           ValidateResourcePath("NewFolderPath", s, true, true, false, false, false, resourcePath);
           ResolveParentPath(resourcePath);

           SetupWriter();
           this.resultWriter.BeginObject();
           WriteAttribute("path", resourcePath.GetString());
           WriteBool("autorename", renameIfExists);
           this.resultWriter.EndObject();

           SendText("https://api.dropboxapi.com/2/files/create_folder_v2", 2, this.resultWriter.GetJson());
           SetPath("/json/metadata/id");

           return GetText();
       }

       public string CreateSharedLink(string s) {
           TextBuilder resourcePath=new TextBuilder();
           
           ValidateResourcePath("Resource", s, true, true, true, false, false, resourcePath);

           // In the password mode an empty password raises 202 before any request is sent.
           if ((createLinkVisibility == 2) && (createLinkPassword.Length() == 0)) throw new ProviderException(202, "Must set CreateLinkPassword before calling this method when CreateLinkVisibility is set to 2.");

           SetupWriter();
           this.resultWriter.BeginObject();
           WriteAttribute("path", resourcePath.GetString());
           this.resultWriter.WritePropertyName("settings");
           this.resultWriter.BeginObject();
           // FormatVisibility writes its text into resourcePath, replacing the path that was
           // already written into the body above.
           FormatVisibility(createLinkVisibility, resourcePath);
           WriteAttribute("requested_visibility", resourcePath.GetString());
           // The same builder resourcePath is reused here. It first held the path and then the visibility
           // text, and from this line on it holds the password.
           resourcePath.Assign((createLinkVisibility == 2) ? createLinkPassword.GetString() : "");
           WriteValue("link_password", resourcePath.GetString(), 2);
           WriteValue("expires", createLinkExpiration.GetString(), 2);
           this.resultWriter.EndObject();
           this.resultWriter.EndObject();

           SendText("https://api.dropboxapi.com/2/sharing/create_shared_link_with_settings", 2, this.resultWriter.GetJson());
           // The response field url holds the new link, and that text is returned.
           SetPath("/json/url");

           return GetText();
       }

       public void DeleteResource(string s) {
           TextBuilder resourcePath=new TextBuilder();

           // A plain id is allowed here. The body's parent_rev is filled from the stored revision
           // id.
           ValidateResourcePath("Resource", s, true, true, true, false, false, resourcePath);

           SetupWriter();
           this.resultWriter.BeginObject();
           WriteAttribute("path", resourcePath.GetString());
           WriteValue("parent_rev", revisionId.GetString(), 2);
           this.resultWriter.EndObject();

           // permanentlyDelete only chooses between the two delete endpoints. Both receive the
           // same body.
           SendText(permanentlyDelete ? "https://api.dropboxapi.com/2/files/permanently_delete" : "https://api.dropboxapi.com/2/files/delete_v2", 2, this.resultWriter.GetJson());
       }

       public void DownloadResource(string s) {
           TextBuilder resourcePath=new TextBuilder();

           // Unlike most operations, revisions are accepted here, so a stored revision can be
           // downloaded.
           ValidateResourcePath("Resource", s, true, true, true, true, false, resourcePath);
           MetadataEntry metaData = new MetadataEntry();
           // LoadMetadata reuses an entry from the last results when its path, id or shared-folder
           // id matches, which saves a metadata request.
           LoadMetadata(resourcePath.GetString(), metaData);

           bool isFolder = metaData.GetResourceType() == 1;

           // A folder download needs AllowFolderDownloads set, otherwise error 607 is raised
           // before anything is sent.
           if (isFolder && !allowFolderDownloads) throw new ProviderException(607, "The AllowDownloadFolders configuration setting must be enabled before attempting to download a folder resource.");
           // A file counts as an export when its metadata has export_as. Folders never do.
           bool isExport = !isFolder && (TextLength(metaData.GetExportAs()) > 0);

           SetupWriter();
           this.resultWriter.BeginObject();
           WriteAttribute("path", resourcePath.GetString());

           // Thumbnail options are added only for files while downloadType is 1. Each int is
           // mapped to its API text through resourcePath, which is free to reuse once the path has
           // been written.
           if (!isFolder && (downloadType == 1)) {
               FormatThumbnailFormat(thumbnailFormat, resourcePath);
               WriteAttribute("format", resourcePath.GetString());
               FormatThumbnailMode(thumbnailMode, resourcePath);
               WriteAttribute("mode", resourcePath.GetString());
               FormatThumbnailSize(thumbnailSize, resourcePath);
               WriteAttribute("size", resourcePath.GetString());
           }

           this.resultWriter.EndObject();
           // The body sent later is empty, so the JSON travels as the "arg" extra field, which
           // BuildRequestUrl puts into the URL query.
           SetExtraField("arg", this.resultWriter.GetJson());

           if (isFolder) {
               // Folders are fetched as a zip with the resume flag off.
               ExecuteDownload("https://content.dropboxapi.com/2/files/download_zip", false);
           }
           else {
               // The export extension is built as "." plus the export format, compared in the case
               // form given by ToLower(), and appended to the local name only when the current name
               // does not already end with it.
               if (isExport && (this.LocalFile.GetLength() > 0) && (DownloadStream == null)) {
                   // Example: export format "pdf" and local file "Report" give tmp ".pdf" and inp
                   // "report". The name lacks the suffix, so "." and then "pdf" are added. A local
                   // file named "Report.PDF" is left alone, because both sides are lowered before
                   // the compare.
                   TextBuilder tmp = new TextBuilder(), inp = new TextBuilder();
                   tmp.Assign(".");
                   tmp.Append(metaData.GetExportAs());
                   tmp.ToLower();

                   inp.Assign(this.LocalFile.GetPath());
                   inp.ToLower();

                   if (!inp.EndsWith(tmp.GetString())) {
                       this.LocalFile.AddExtension(".");
                       this.LocalFile.AddExtension(metaData.GetExportAs());

                       SetLocalFile(this.LocalFile);
                   }
               }

               switch (downloadType) {
                   case 0:
                       // Only a plain download passes true, which turns on the resume steps in
                       // ExecuteDownload. Export, thumbnail and preview requests pass false.
                       ExecuteDownload(isExport ? "https://content.dropboxapi.com/2/files/export" : "https://content.dropboxapi.com/2/files/download", !isExport);
                       break;
                   case 1:
                       ExecuteDownload("https://content.dropboxapi.com/2/files/get_thumbnail", false);
                       break;
                   case 2:
                       ExecuteDownload("https://content.dropboxapi.com/2/files/get_preview", false);
                       break;
               }
           }
       }

       public void LoadAccountDetails() {
           try {
               // keepRequestState is set only for the two account calls and is cleared even when one of them
               // fails.
               keepRequestState = true;
               ResetForNewTransfer();

               // accountInfo is emptied first because ParseAccount and ParseSpaceUsage set only
               // the fields they find. Without this, fields missing from a response would keep
               // values from an earlier call.
               accountInfo.Clear();

               // Both account calls send no body, so the content type is dropped. The flag is set
               // again before the second call because it is a per-request flag, which
               // FinishTransfer clears.
               noContentType = true;
               SendText("https://api.dropboxapi.com/2/users/get_current_account", 2, "");
               ParseAccount(accountInfo);

               noContentType = true;
               SendText("https://api.dropboxapi.com/2/users/get_space_usage", 2, "");
               ParseSpaceUsage(accountInfo);
           }
           finally {
               keepRequestState = false;
           }
       }

       /// <summary>
       /// Asks only for the latest cursor of the folder and parses no entries. The returned cursor
       /// becomes the change marker, which empties any folder cursor. That leaves the instance
       /// ready for WaitForChanges or for a ListFolderAll that continues from the marker.
       /// </summary>
       public void ListFolder(string s) {
           TextBuilder resourcePath=new TextBuilder(), rs=new TextBuilder();
           
           ValidateResourcePath("FolderResource", s, true, true, true, false, true, resourcePath);
           
           rs.Assign("https://api.dropboxapi.com/2/files/list_folder");
           rs.Append("/get_latest_cursor");
           
           SetupWriter();
           this.resultWriter.BeginObject();
           WriteAttribute("path", resourcePath.GetString());
           WriteBool("recursive", recurseSubfolders);
           WriteBool("include_deleted", includeDeleted);
           WriteBool("include_mounted_folders", includeMounted);
           // The default maxResults of -1 leaves the limit out of the request.
           if (maxResults > 0) {
               WriteInt("limit", maxResults);
           }
           this.resultWriter.EndObject();

           SendText(rs.GetString(), 2, this.resultWriter.GetJson());

           // A response without a cursor empties the change marker.
           SetChangeMarker(IsDefined("/json/cursor") ? GetText() : "");
       }

       /// <summary>
       /// Always asks the server, never the cache. The result list is then replaced by this single
       /// entry and one ResourceList event is fired, so the entry is cached for a later
       /// DownloadResource.
       /// </summary>
       public void GetMetadata(string s) {
           TextBuilder resourcePath=new TextBuilder();
           
           ValidateResourcePath("Resource", s, true, true, true, true, false, resourcePath);

           MetadataEntry metaData = new MetadataEntry();
           FetchMetadata(resourcePath.GetString(), metaData);
           
           resources.Clear();
           resources.Add(metaData);
           FireResourceList(metaData.GetPath(), metaData.GetName(), metaData.GetId(), metaData.GetResourceType(), metaData.GetOwningUser(), metaData.GetSize(), metaData.GetSharingPermissions(), metaData.GetSharedFolder(), metaData.GetParentSharedFolder(), metaData.IsDeleted());
       }

       /// <summary>
       /// Request type 0 continues from folderCursor, else from changeMarker, and otherwise starts
       /// a new listing at the path. Both cursors are updated from the response.
       /// </summary>
       public void ListFolderAll(string s) {
           TextBuilder resourcePath=new TextBuilder();
           ValidateResourcePath("FolderResource", s, true, true, true, false, true, resourcePath);
           ExecuteListRequest(0, resourcePath.GetString(), "");
       }

       /// <summary>
       /// Request type 1 keeps its own continuation cursor in folderPath, apart from folderCursor
       /// and changeMarker.
       /// </summary>
       public void ListFolderPage(string s) {
           TextBuilder resourcePath=new TextBuilder();
           ValidateResourcePath("FolderResource", s, true, true, true, false, true, resourcePath);
           ExecuteListRequest(1, resourcePath.GetString(), "");
       }

       public void ListFileRevisions(string s) {
           TextBuilder resourcePath=new TextBuilder();
           // A path, a plain id or an id-prefixed path may name the file. Empty values and
           // revisions are refused.
           ValidateResourcePath("FileResource", s, true, true, true, false, false, resourcePath);
           ExecuteListRequest(2, resourcePath.GetString(), "");
       }

       public void ListSharedLinks(string s) {
           TextBuilder resourcePath = new TextBuilder();
           ValidateResourcePath("Resource", s, true, true, true, false, true, resourcePath);

           SetupWriter();
           // A stored cursor takes precedence over the path. With neither, no JSON is written and
           // the request goes out without a content type.
           if (this.sharedLinkCursor.Length() > 0) {
               this.resultWriter.BeginObject();
               WriteAttribute("cursor", this.sharedLinkCursor.GetString());
               this.resultWriter.EndObject();
           }
           else if (resourcePath.Length() > 0)
           {
               this.resultWriter.BeginObject();
               WriteAttribute("path", resourcePath.GetString());
               this.resultWriter.EndObject();
           }
           else {
               noContentType = true;
           }

           SendText("https://api.dropboxapi.com/2/sharing/list_shared_links", 2, this.resultWriter.GetJson());

           // Earlier links are kept only when AccumulatePages is on and this call continued from a
           // cursor. Otherwise the list restarts with this response.
           if (!base.AccumulatePages || (this.sharedLinkCursor.Length() == 0)) {
               sharedLinks.Clear();
           }
           ParseSharedLinks();

           // The next cursor is kept only when has_more is the literal true and a cursor is
           // present. An emptied cursor makes the next call start again from the path.
           SetSharedLinkCursor(IsDefined("/json/has_more") && IsTrueLiteral() && IsDefined("/json/cursor") ? GetText() : "");
       }

   public void MoveResource(String f, String t) {
     TextBuilder fromPath=new TextBuilder(), toPath=new TextBuilder();
     // Same argument rules as CopyResource. CopyOrMove then sends allow_ownership_transfer in
     // place of allow_shared_folder, and no id is returned.
     ValidateResourcePath("FromResource", f, true, false, true, false, false, fromPath);
     ValidateResourcePath("ToResourcePath", t, true, true, renameIfExists, false, false, toPath);


     CopyOrMove(fromPath.GetString(), toPath.GetString(), false);
   }

   public String RestoreRevision(String r, String t) {
     TextBuilder resourcePath=new TextBuilder(), toPath=new TextBuilder();
     // The first argument must be a revision and the destination a plain path. Ids and id-prefixed
     // paths are refused.
     ValidateResourcePath("Revision", r, false, false, false, true, false, resourcePath);
     ValidateResourcePath("ToResourcePath", t, true, false, false, false, false, toPath);

     // The prefix is cut off before sending. Example: "rev:a1b2" is sent as rev "a1b2".
     resourcePath.RemoveStart(4);

     SetupWriter();
     this.resultWriter.BeginObject();
     WriteAttribute("rev", resourcePath.GetString());
     WriteAttribute("path", toPath.GetString());
     this.resultWriter.EndObject();

     SendText("https://api.dropboxapi.com/2/files/restore", 2, this.resultWriter.GetJson());
     // The restored file's id is read from the top-level id field.
     SetPath("/json/id");

     return GetText();
   }

       public void RevokeSharedLink(string s) {
           // Only an empty link is refused here. The URL text is sent as given.
           RequireNonEmpty(s, "Invalid value provided for SharedLink.");

           SetupWriter();
           this.resultWriter.BeginObject();
           WriteAttribute("url", s);
           this.resultWriter.EndObject();

           SendText("https://api.dropboxapi.com/2/sharing/revoke_shared_link", 2, this.resultWriter.GetJson(), false);
       }

   public void SearchFolder(String folderPath, String query) {
     TextBuilder resourcePath=new TextBuilder();
     ValidateResourcePath("FolderResource", folderPath, true, true, true, false, true, resourcePath);
     // Runs request type 3. With a stored search cursor, neither the folder nor the query is sent.
     ExecuteListRequest(3, resourcePath.GetString(), query);
   }

       public void SendRequest(string m, string p, string r) {
           // Only the results 1 and 2 are accepted, which the error text names GET and POST.
           int iMethod = ParseHttpMethod(m, 2);
           if (iMethod != 1 && iMethod != 2) throw new ProviderException(202, "HttpMethod must be GET or POST.");

           if (TextLength(p) == 0) throw new ProviderException(202, "RequestPath must not be empty.");

           TextBuilder url = new TextBuilder();
           url.Assign("https://api.dropboxapi.com/2");

           // A missing leading slash is added: "files/get_metadata" becomes the API base ending in
           // "/2" followed by "/files/get_metadata". The empty check above makes reading p[0]
           // valid.
           if (p[0] != '/') {
               url.AppendChar('/');
           }

           url.Append(p);

           // With an empty body the request is sent without a content type.
           if (TextLength(r) == 0) {
               noContentType = true;
           }

           // The response is captured into content. When it is JSON, its text is also passed to
           // WriteContent.
           StartDownload(false, -1, false);
           SendText(url.GetString(), iMethod, r, false);
           CompleteDownload(content, false);

           if (IsJson()) {
               TextBuilder tmp = new TextBuilder();

               GetResponseText(tmp);
               WriteContent(tmp);
           }
       }

       public string UploadFile(string s) {
           TextBuilder md = new TextBuilder();
           // Mode choice: a stored revision gives "update". Otherwise Overwrite without
           // renameIfExists gives "overwrite", and anything else gives "add". Example: Overwrite
           // and renameIfExists both true still give "add", with autorename on.
           if (revisionId.Length() > 0) {
               md.Assign("update");
           }
           else if (!renameIfExists && Overwrite) {
               md.Assign("overwrite");
           }
           else {
               md.Assign("add");
           }

           TextBuilder url = new TextBuilder();
           // A plain id is a valid target only when the mode is not "add". An id-prefixed path or
           // a plain path is always accepted.
           ValidateResourcePath("NewFileResource", s, true, true, !md.EqualsText("add"), false, false, url);

           HandleUpload(url.GetString(), md.GetString());
           SetPath("/json/id");
           return GetText();
       }

       public bool WaitForChanges(int iTimeout) {
           // The wait is limited to 30–480. The marker check below means ListFolder or a finished
           // ListFolderAll must have run first.
           if (iTimeout < 30 || iTimeout > 480) throw new ProviderException(202, "Timeout must be a value in the range 30-480 (inclusive).");

           if (changeMarker.Length() == 0) throw new ProviderException(202, "NextChangeMarker must be populated before calling this method.");

           SetupWriter();
           this.resultWriter.BeginObject();
           WriteAttribute("cursor", changeMarker.GetString());
           WriteInt("timeout", iTimeout);
           this.resultWriter.EndObject();

           bool bRet = false;
           int oldTimeout = GetTimeout();

           try {
               // The client timeout is set 90 seconds past the requested wait, so 30 becomes 120
               // and 480 becomes 570. The old value is put back in finally even when the request
               // fails.
               SetTimeout(iTimeout + 90);
               // The longpoll request goes out without an Authorization header. SendData puts the
               // saved header back afterwards.
               noAuthorization = true;
               SendText("https://notify.dropboxapi.com/2/files/list_folder/longpoll", 2, this.resultWriter.GetJson());

               // Returns true only when changes is the literal true. Any other response gives
               // false.
               bRet = IsDefined("/json/changes") && IsTrueLiteral();
           }
           finally {
               SetTimeout(oldTimeout);
           }

           return bRet;
       }
       
//***************************************************************************
//* Builds the JSON arguments of an upload request from the supplied values.
//* When a resumable upload is committed, the arguments hold the session
//* cursor and the commit information.
//*
//* @param path
//* @param upMode
//* @param commitLength
//* @param jsonObj
//***************************************************************************
       private void BuildUploadArgs(string path, string upMode, long commitLength, TextBuilder jsonObj) {
           SetupWriter();
           this.resultWriter.BeginObject();

           // Only a resumable upload that has data wraps the options in a commit object beside a
           // cursor, and the cursor's offset is the full length. Example:
           // {"cursor":{"session_id":S,"offset":5000},"commit":{"path":...}}.
           if ((commitLength > 0) && resumableUpload) {
               // Committing needs the session the fragments opened, so an empty id raises 508.
               if (uploadSessionId.Length() == 0) throw new ProviderException(508, "UploadSessionId must be set before attempting to commit a resumable upload.");

               this.resultWriter.WritePropertyName("cursor");
               this.resultWriter.BeginObject();
               WriteAttribute("session_id", uploadSessionId.GetString());
               WriteLong("offset", commitLength);
               this.resultWriter.EndObject();

               this.resultWriter.WritePropertyName("commit");
               this.resultWriter.BeginObject();
           }

           WriteAttribute("path", path);

           // Update mode becomes an object holding the .tag and the stored revision text. Any
           // other mode is written as a plain string.
           if (CompareStrings(upMode, "update") == 0) {
               this.resultWriter.WritePropertyName("mode");
               this.resultWriter.BeginObject();
               WriteAttribute(".tag", upMode);
               WriteAttribute("update", revisionId.GetString());
               this.resultWriter.EndObject();
           }
           else {
               WriteAttribute("mode", upMode);
           }

           WriteBool("autorename", renameIfExists);
           WriteValue("client_modified", clientModifiedTime.GetString(), 2);
           WriteBool("mute", muteFileUploads);
           this.resultWriter.EndObject();

           // Closes the commit object. This test is the same as the one that opened it, so the
           // braces stay balanced.
           if ((commitLength > 0) && resumableUpload) {
               this.resultWriter.EndObject();
           }

           jsonObj.Assign(this.resultWriter.GetJson());
       }

//***************************************************************************
//* Parses the provided input, ensuring it is a valid format for a Dropbox
//* resource request. It also restructures the given path to ensure it ends
//* and begins correctly.
//***************************************************************************
       private void ValidateResourcePath(string sPathType, string s, bool bAllowPath, bool bAllowIdPath, bool bAllowId, bool bAllowRevision, bool bAllowEmpty, TextBuilder ur) {
           // ur receives the checked value. The error text below quotes the original s, not the
           // trimmed copy.
           TextBuilder ftemp=new TextBuilder();
           
           ftemp.Assign(s);
           // Only one trailing '/' is removed, so "docs//" becomes "docs/". A lone "/" becomes
           // empty and passes only where bAllowEmpty is set.
           if ((ftemp.Length() > 0) && (ftemp.CharAt(ftemp.Length() - 1) == '/')) {
               ftemp.KeepRange(0, ftemp.Length() - 1);
           }

           // Empty, id, id-path and revision forms are copied unchanged. No leading '/' is added
           // to them.
           if ((bAllowEmpty && ftemp.Length() == 0) || (bAllowIdPath && IsIdPath(ftemp.GetString())) || (bAllowId && IsId(ftemp.GetString())) || (bAllowRevision && IsRevision(ftemp.GetString()))) {
               ur.Assign(ftemp.GetString());
               return;
           }
           else if (bAllowPath && (ftemp.Length() > 0)) {
               // Example: "docs" becomes "/docs", which IsPath accepts. "a/id:x" becomes "/a/id:x"
               // and is refused because it holds "id:". Input that already starts with '/' is
               // appended with nothing assigned first, so ur must arrive empty, as each caller's
               // new builder does.
               if (ftemp.CharAt(0) != '/') {
                   ur.Assign("/");
               }

               ur.Append(ftemp.GetString());

               if (IsPath(ur.GetString())) {
                   return;
               }
               else {
                   // A refused path empties ur before the throw, so no half-built value is left in
                   // it.
                   ur.Clear();
               }
           }

           ftemp.SetFormat("Invalid value \"%s\" provided for the '%s' parameter.", new object[] { s, sPathType });
           throw new ProviderException(604, ftemp.GetString());
       }

//***************************************************************************
//* Builds and makes a "copy_v2" or "move_v2" request with the correct settings
//*
//* @param fromPath verified resource path
//* @param toPath verified resource path
//* @param toCopy if true, the request will be built for a copy resource, not a move (delete)
//***************************************************************************
       private void CopyOrMove(string fromPath, string toPath, bool toCopy) {
           SetupWriter();
           this.resultWriter.BeginObject();
           WriteAttribute("from_path", fromPath);
           WriteAttribute("to_path", toPath);
           WriteBool("autorename", renameIfExists);
           // A copy sends allow_shared_folder from AllowCopySharedFolders. A move sends
           // allow_ownership_transfer from AllowOwnershipTransfers.
           WriteBool(toCopy ? "allow_shared_folder" : "allow_ownership_transfer", toCopy ? allowCopySharedFolders : allowOwnershipTransfers);
           this.resultWriter.EndObject();

           SendText(toCopy ? "https://api.dropboxapi.com/2/files/copy_v2" : "https://api.dropboxapi.com/2/files/move_v2", 2, this.resultWriter.GetJson());
       }

//***************************************************************************
//* Executes the download API with the given method, setting the correct
//* parameters before starting the transaction.
//*
//* @param m API url to be used
//***************************************************************************
       private void ExecuteDownload(string m, bool isDwnld) {
           TextBuilder tmpDwnld=new TextBuilder(), tmpUpld=new TextBuilder();

           // A copy of the extra header text, taken before any Range line is added, is put back in
           // the finally block, so the Range header does not carry over to later requests.
           tmpUpld.Assign(GetOtherHeaders());
           try {
               CheckResumeDownload(isDwnld);

               // Example: StartByte 1000 with other headers "X: y" gives "X: y\r\nRange:
               // bytes=1000-\r\n", an open-ended range starting at byte 1000. The CRLF is added
               // only when the existing text lacks one.
               if (StartByte > 0) {
                   tmpDwnld.Assign(GetOtherHeaders());

                   if (tmpDwnld.Length() > 0 && !tmpDwnld.EndsWith("\r\n")) {
                       tmpDwnld.Append("\r\n");
                   }

                   tmpDwnld.Append("Range: bytes=");
                   tmpDwnld.AppendLong(StartByte);
                   tmpDwnld.Append("-\r\n");

                   SetOtherHeaders(tmpDwnld.GetString());
               }

               noContentType = true;
               StartDownload(isDwnld);

               SendText(m, 2, "", false);
           }
           finally {
               SetOtherHeaders(tmpUpld.GetString());
               // Transfer state is reset even when the send fails. CompleteDownload runs only
               // after a send that returned normally.
               ResetForNewTransfer();
           }

           CompleteDownload(content, isDwnld);
       }


//***************************************************************************
//* Fetches cached Metadata using Resource/Path provided (if present)
//*
//* @param resource Resource Path or ID
//* @return cached Metadata
//***************************************************************************
       private MetadataEntry FindCachedMetadata(string resource) {
           // An empty key never matches. Otherwise, the first cached entry whose GetPath(), GetId() or
           // GetSharedFolder() matches is returned; GetId() is compared ignoring case.
           if (TextLength(resource) == 0) return null;

           // A linear scan over the last results, so the earliest matching entry wins.
           for (int i = 0; i < resources.Size(); ++i) {
               MetadataEntry entry = (MetadataEntry)resources.ItemAt(i);

               if (CompareStrings(resource, entry.GetPath()) == 0 || CompareIgnoreCase(resource, entry.GetId()) == 0 || CompareStrings(resource, entry.GetSharedFolder()) == 0) {
                   return entry;
               }
           }

           return null;
       }

//***************************************************************************
//* Fetches Resource Metadata using the Resource Path provided... will utilize
//* cached metadata if possible
//*
//* @param resource Resource Path or ID
//*
//* @return Metadata for the given Resource
//***************************************************************************
       private void LoadMetadata(string resource, MetadataEntry entry) {
           // A hit costs no request. A miss fetches from the server, and the result is not added
           // to resources.
           MetadataEntry tmp = FindCachedMetadata(resource);
           if (tmp != null) {
               entry.CopyFrom(tmp);
           }
           else {
               FetchMetadata(resource, entry);
           }
       }


//***************************************************************************
//* Parse User Account Type from account_type API response
//*
//* @param sAccountType account type response ("basic" or "pro" or "business")
//* @return AccountType Enumeration
//***************************************************************************
       private int ParseAccountType(string sAccountType) {
           // Any text other than "basic" or "pro", the empty string included, maps to 2.
           if (CompareStrings(sAccountType, "basic") == 0) return 0;
           else if (CompareStrings(sAccountType, "pro") == 0) return 1;
           else return 2;
       }

//***************************************************************************
//* Parse the shared link visibility from the resolved_visibility API response
//*
//* @param sVisibility visibility response ("public", "team_only", "password", ...)
//* @return Visibility value
//***************************************************************************
       private int ParseVisibility(string sVisibility) {
           // Unknown visibility text maps to 4. Values 0–3 match the strings FormatVisibility
           // writes for the same numbers.
           if (CompareStrings(sVisibility, "public") == 0) return 0;
           else if (CompareStrings(sVisibility, "team_only") == 0) return 1;
           else if (CompareStrings(sVisibility, "password") == 0) return 2;
           else if (CompareStrings(sVisibility, "team_and_password") == 0) return 3;
           else return 4;
       }


//***************************************************************************
//* Creates a String containing the sharing visibility neccessary for an API
//* request, based on the given input integer value.
//*
//* @param visibility integer value
//***************************************************************************
       private void FormatVisibility(int visibility, TextBuilder sVisibility) {
           // Any value outside 1–4 writes "public".
           switch (visibility) {
               case 1:
                   sVisibility.Assign("team_only");
                   break;
               case 2:
                   sVisibility.Assign("password");
                   break;
               case 3:
                   sVisibility.Assign("team_and_password");
                   break;
               case 4:
                   sVisibility.Assign("shared_folder_only");
                   break;
               default:
                   sVisibility.Assign("public");
                   break;
           }
       }

//***************************************************************************
//* Creates a String containing the list_revisions mode neccessary for an API
//* request, based on the given input integer value.
//*
//* @param mode integer value
//***************************************************************************
       private void FormatListRevisionsMode(int mode, TextBuilder sListrevisionsmode) {
           // Only 1 and 2 are valid. ExecuteListRequest turns the stored 0 into one of them before
           // calling, so any other value raises 508.
           if (mode == 1) {
               sListrevisionsmode.Assign("path");
           }
           else if (mode == 2) {
               sListrevisionsmode.Assign("id");
           }
           else throw new ProviderException(508, "Invalid list revisions mode.");
       }

//***************************************************************************
//* Creates a String containing the file status neccessary for an API request,
//* based on the given input integer value.
//*
//* @param status integer value
//***************************************************************************
       private void FormatFileStatus(int status, TextBuilder sFilestatus) {
           // Every value except 1 gives "active".
           if (status == 1) sFilestatus.Assign("deleted");
           else sFilestatus.Assign("active");
       }

//***************************************************************************
//* Sends GetMetadata request with the given path and handles the nested
//* Metadata response
//*
//* @param path verified resource path
//***************************************************************************
       protected internal void FetchMetadata(string path, MetadataEntry entry) {
           // include_deleted follows IncludeDeleted. For a deleted entry, ParseMetadata keeps only
           // its name and path.
           SetupWriter();
           this.resultWriter.BeginObject();
           WriteAttribute("path", path);
           WriteBool("include_deleted", includeDeleted);
           this.resultWriter.EndObject();
           SendText("https://api.dropboxapi.com/2/files/get_metadata", 2, this.resultWriter.GetJson());

           // The response root is the metadata object itself, so parsing starts at /json.
           ParseMetadata("/json", entry);
       }

//***************************************************************************
//* Creates a json string containing the thumbnail format neccessary for an API
//* request, based on the given input integer value.
//*
//* @param format integer value
//***************************************************************************
       private void FormatThumbnailFormat(int format, TextBuilder sFormat) {
           // Any value except 1 gives "jpeg".
           if (format == 1) sFormat.Assign("png");
           else sFormat.Assign("jpeg");
       }

//***************************************************************************
//* Creates a json string containing the thumbnail mode neccessary for an API
//* request, based on the given input integer value.
//*
//* @param mode integer value
//***************************************************************************
       private void FormatThumbnailMode(int mode, TextBuilder sMode) {
           // Values other than 1 and 2 give "strict".
           switch (mode) {
               case 1:
                   sMode.Assign("bestfit");
                   break;
               case 2:
                   sMode.Assign("fitone_bestfit");
                   break;
               default:
                   sMode.Assign("strict");
                   break;
           }
       }

//***************************************************************************
//* Creates a json string containing the thumbnail size neccessary for an API
//* request, based on the given input integer value.
//*
//* @param size integer value
//***************************************************************************
       private void FormatThumbnailSize(int size, TextBuilder sSize) {
           // Size 1 has no case and falls to the default "w64h64". This keeps the table in size
           // order: 0 w32h32, 1 w64h64, 2 w128h128 and so on up to 8.
           switch (size) {
               case 0:
                   sSize.Assign("w32h32");
                   break;
               case 2:
                   sSize.Assign("w128h128");
                   break;
               case 3:
                   sSize.Assign("w256h256");
                   break;
               case 4:
                   sSize.Assign("w480h320");
                   break;
               case 5:
                   sSize.Assign("w640h480");
                   break;
               case 6:
                   sSize.Assign("w960h640");
                   break;
               case 7:
                   sSize.Assign("w1024h768");
                   break;
               case 8:
                   sSize.Assign("w2048h1536");
                   break;
               default:
                   sSize.Assign("w64h64");
                   break;
           }
       }

//***************************************************************************
//* Evaluates a given resource given as a path. This returns true if the resource
//* is a path to the root folder OR if the resource path begins with an '/'
//* and holds no "id:" part
//*
//* @param resource the DropboxResource to verify as a path
//***************************************************************************
       private bool IsPath(string resource) {
           int resLen = TextLength(resource);
           // Examples: "" gives true, "/" gives false (length 1), "/docs" gives true, and
           // "/a/id:b" gives false. ValidateResourcePath only passes non-empty text here.
           return resLen == 0 || (resLen > 1 && ComparePrefix("/", resource, 1) == 0 && !resource.Contains("id:"));
       }

//***************************************************************************
//* Returns true if the resource is an ID followed by a relative path
//* (it starts with "id:" and holds a '/' after the ID)
//*
//* @param resource resource object to verify
//***************************************************************************
       private bool IsIdPath(string resource) {
           // Needs a length above 6 and a '/' at index 4 or later. "id:ab/c" passes. "id:a/b"
           // fails on length 6. "id:/abc" fails because the search starts at index 4 and its only
           // '/' is at 3.
           return TextLength(resource) > 6 && ComparePrefix("id:", resource, 3) == 0 && resource.IndexOf('/', 4) >= 4;
       }

//***************************************************************************
//* Returns true if the resource is a plain ID (it starts with "id:" and
//* holds no '/')
//*
//* @param resource the resource to validate
//***************************************************************************
       private bool IsId(string resource) {
           // Examples: "id:abc" gives true, "id:" gives false on length, and "id:a/b" gives false
           // because it holds '/'.
           return TextLength(resource) > 3 && ComparePrefix("id:", resource, 3) == 0 && resource.IndexOf('/') == -1;
       }

//***************************************************************************
//* Returns true if the resource is a resource revision (it starts with "rev:")
//*
//* @param resource resource object to verify
//***************************************************************************
       private bool IsRevision(string resource) {
           // "rev:" alone fails on length and "rev:1" passes.
           return TextLength(resource) > 4 && ComparePrefix("rev:", resource, 4) == 0;
       }

//***************************************************************************
//* Build an API method based on the input type, resource and cursor
//* if a Cursored Request is supplied. This builds and executes the following API
//* call combinations:
//*   ListFolder / ListFolder Continue
//*   ListRevisions
//*   Search / Search Continue
//*
//* @param requestType (Folder = 0 or 1, Revisions = 2, Search = 3)
//* @param path verified resource path
//* @param id search query
//***************************************************************************
       private void ExecuteListRequest(int requestType, string path, string id) {
           TextBuilder url=new TextBuilder(), tmp=new TextBuilder();
           
           bool isCursoredRequest = false;
           
           SetupWriter();
           this.resultWriter.BeginObject();
           switch (requestType) {
               case 0:
               case 1:
                   TextBuilder cursorId=new TextBuilder();
                   
                   if (requestType == 1) {
                       // The page variant uses folderPath as its only cursor, and with it present
                       // the request counts as a continuation.
                       isCursoredRequest = folderPath.Length() > 0;
                       cursorId.CopyFrom(folderPath);
                   }
                   else {
                       // A stored folder cursor wins; otherwise changeMarker is sent. In that case
                       // isCursoredRequest stays false, so the results replace the previous ones.
                       isCursoredRequest = folderCursor.Length() > 0;
                       cursorId.CopyFrom(isCursoredRequest ? folderCursor : changeMarker);
                   }
                   
                   url.Assign("https://api.dropboxapi.com/2/files/list_folder");
                   
                   // A continue request carries only the cursor. The listing options apply to the
                   // first request alone.
                   if (cursorId.Length() > 0) {
                       url.Append("/continue");
                       WriteAttribute("cursor", cursorId.GetString());
                   }
                   else {
                       WriteAttribute("path", path);
                       WriteBool("recursive", recurseSubfolders);
                       WriteBool("include_deleted", includeDeleted);
                       WriteBool("include_mounted_folders", includeMounted);
                       if (maxResults > 0) {
                           WriteInt("limit", maxResults);
                       }
                   }
                   break;

               case 2:
                   int useMode;
                   // Example: mode 0 with "id:abc" sends "id", and with "/docs" or "id:abc/x" it
                   // sends "path".
                   if (listRevisionsMode != 0)
                       useMode = listRevisionsMode;
                   else useMode = IsId(path) ? 2 : 1;
                   
                   url.Assign("https://api.dropboxapi.com/2/files/list_revisions");
                   FormatListRevisionsMode(useMode, tmp);
                   WriteAttribute("path", path);
                   WriteAttribute("mode", tmp.GetString());
                   if (maxRevisionResults > 0) {
                       WriteInt("limit", maxRevisionResults);
                   }
                   break;

               case 3:
                   // A search cursor replaces the query and every option.
                   if (searchCursor.Length() > 0) {
                       isCursoredRequest = true;
                       url.Assign("https://api.dropboxapi.com/2/files/search/continue_v2");
                       WriteAttribute("cursor", searchCursor.GetString());
                   }
                   else {
                       StringList tmpList=new StringList();
                       
                       url.Assign("https://api.dropboxapi.com/2/files/search_v2");
                       WriteAttribute("query", id);
                       this.resultWriter.WritePropertyName("options");
                       this.resultWriter.BeginObject();
                       WriteValue("path", path, 2);
                       FormatFileStatus(searchMode, tmp);
                       WriteAttribute("file_status", tmp.GetString());
                       WriteBool("filename_only", searchFilenameOnly);
                       SplitList(fileCategories.GetString(), ",", tmpList);
                       WriteNamedArray("file_categories", tmpList, 2);
                       SplitList(fileExtensions.GetString(), ",", tmpList);
                       WriteNamedArray("file_extensions", tmpList, 2);
                       if (maxSearchResults > 0) {
                           WriteInt("max_results", maxSearchResults);
                       }
                       this.resultWriter.EndObject();
                   }
                   break;
           }
           this.resultWriter.EndObject();

           SendText(url.GetString(), 2, this.resultWriter.GetJson());

           // Results are kept only for a cursored continuation of the same request type with
           // AccumulatePages on. Example: a ListFolderAll after a SearchFolder always starts a
           // fresh list.
           if (!(base.AccumulatePages && (lastRequestType == requestType) && isCursoredRequest)) {
               resources.Clear();
           }
           ParseResourceList();

           //Store the cursors used by continuing requests
           if (requestType != 2) {
               // has_more counts only as the literal true. A missing or false value ends the
               // paging.
               bool hasMore = IsDefined("/json/has_more") && IsTrueLiteral();
               switch (requestType) {
                   case 0:
                       // For a full listing the cursor goes to folderCursor while more pages
                       // remain, and to changeMarker once the listing is complete. The setters
                       // keep only one of them non-empty.
                       SetFolderCursor(hasMore && IsDefined("/json/cursor") ? GetText() : "");
                       SetChangeMarker(!hasMore && IsDefined("/json/cursor") ? GetText() : "");
                       break;
                   case 1:
                       SetFolderPath(hasMore && IsDefined("/json/cursor") ? GetText() : "");
                       break;
                   case 3:
                       SetSearchCursor(hasMore && IsDefined("/json/cursor") ? GetText() : "");
                       break;
               }
           }

           // Stored after every type, revisions included, so the next listing can compare against
           // it.
           lastRequestType = requestType;
       }

//***************************************************************************
//* Handles the get_current_account response and stores the Account
//* Data in the given AccountInfo Object.
//*
//* @param acctData contains the AccountInfo object to be filled
//***************************************************************************
       private void ParseAccount(AccountInfo acctData) {
           //Top Level Data
           if (IsDefined("/json/country")) {
               // Each field is set only when present. Absent fields keep whatever accountInfo
               // held, which LoadAccountDetails has just emptied.
               acctData.SetCountry(GetText());
           }
           
           //Name Section
           if (IsDefined("/json/name/display_name")) {
               acctData.SetDisplayName(GetText());
           }
           if (IsDefined("/json/email")) {
               acctData.SetEmail(GetText());
           }
           if (IsDefined("/json/name/given_name")) {
               acctData.SetFirstName(GetText());
           }
           
           //Root Info Section
           if (IsDefined("/json/root_info/home_path")) {
               acctData.SetHomePath(GetText());
           }
           if (IsDefined("/json/root_info/home_namespace_id")) {
               acctData.SetHomeNamespace(GetText());
           }
           
           if (IsDefined("/json/account_id")) {
               acctData.SetId(GetText());
           }
           
           if (IsDefined("/json/name/surname")) {
               acctData.SetLastName(GetText());
           }
           
           if (IsDefined("/json/root_info/root_namespace_id")) {
               acctData.SetRootNamespace(GetText());
           }
           
           //Team Section
           if (IsDefined("/json/team/id")) {
               acctData.SetTeamId(GetText());
           }
           if (IsDefined("/json/team_member_id")) {
               acctData.SetTeamMemberId(GetText());
           }
           if (IsDefined("/json/team/name")) {
               acctData.SetTeamName(GetText());
           }

           if (IsDefined("/json/account_type/.tag")) {
               // The account type is stored as a number from ParseAccountType.
               acctData.SetType(ParseAccountType(GetText()));
           }
       }

//***************************************************************************
//* Handles the nested get_space_usage Metadata response and stores the space
//* data in the given AccountInfo Object.
//*
//* @param acctData contains the AccountInfo object to be filled
//***************************************************************************
       private void ParseSpaceUsage(AccountInfo acctData) {
           if (IsDefined("/json/used")) {
               // Used space is read as a number from the top-level used field.
               acctData.SetUsedSpace(this.GetLongValue());
           }
           
           // Selects the allocation tag directly. An individual allocation supplies only the
           // user's total space.
           SetPath("/json/allocation/.tag");
           //if individual... otherwise it's "team" allocation
           if (CompareStrings("individual", GetText()) == 0) {
               if (IsDefined("/json/allocation/allocated")) {
                   acctData.SetTotalSpace(GetLongValue());
               }
           }
           else {
               if (IsDefined("/json/allocation/allocated")) {
                   acctData.SetTeamTotalSpace(GetLongValue());
               }
               if (IsDefined("/json/allocation/used")) {
                   acctData.SetTeamUsedSpace(GetLongValue());
               }
               if (IsDefined("/json/allocation/user_within_team_space_allocated")) {
                   acctData.SetTotalSpace(GetLongValue());
               }
               
               // Example: a team allocation of 10000 with no per-user allocation leaves the total
               // at 0, so the total becomes 10000.
               if (acctData.GetTotalSpace() == 0) {
                   acctData.SetTotalSpace(acctData.GetTeamTotalSpace());
               }
           }
       }

//***************************************************************************
//* Handle Nested Resource Metadata returned from list_revisions, list_folder
//* and search API commands and store the relevant data into our Resource
//* Metadata Collection List
//***************************************************************************
       private void ParseResourceList() {
           TextBuilder url = new TextBuilder();
           // A top-level is_deleted that is true marks every entry parsed below as deleted.
           bool isDeleted = IsDefined("/json/is_deleted") && IsTrueLiteral();
           bool isSearchResultSet = IsDefined("/json/matches");

           if (!isSearchResultSet) {
               SetPath("/json/entries");
           }

           // Items are addressed from [1] to [count]. The count comes from the node selected last:
           // matches through IsDefined, or entries through SetPath.
           int rev = GetChildCount(), offset = 1;
           while (offset <= rev) {
               MetadataEntry metaDataEntry = new MetadataEntry();

               // Example: the second search match is read from
               // "/json/matches/[2]/metadata/metadata", and the second folder entry from
               // "/json/entries/[2]".
               url.SetFormat(isSearchResultSet ? "/json/matches/[%d]/metadata/metadata" : "/json/entries/[%d]", new object[] { offset });
               ParseMetadata(url.GetString(), metaDataEntry);

               if (isDeleted) {
                   metaDataEntry.SetDeleted(true);
               }

               // Entries are appended here. Callers decide beforehand whether to empty the list.
               resources.Add(metaDataEntry);
               FireResourceList(metaDataEntry.GetPath(), metaDataEntry.GetName(), metaDataEntry.GetId(), metaDataEntry.GetResourceType(), metaDataEntry.GetOwningUser(), metaDataEntry.GetSize(), metaDataEntry.GetSharingPermissions(), metaDataEntry.GetSharedFolder(), metaDataEntry.GetParentSharedFolder(), metaDataEntry.IsDeleted());

               offset++;
           }
       }

//***************************************************************************
//* Parses the nested Metadata response one Resource at a time. Path indicates
//* the path to be used to parse the API response to extract the full Metadata of
//* the desired Resource.
//*
//* @param path
//* @param metaData contains the MetadataEntry object to be filled
//***************************************************************************
       private void ParseMetadata(string path, MetadataEntry metaData) {
           TextBuilder tmp=new TextBuilder();
           // A response with no .tag is treated as a file.
           bool isFile = true;

           if (IsDefinedPair(path, "/.tag")) {
               tmp.Assign(GetText());

               metaData.SetDeleted(tmp.EqualsText("deleted"));
               isFile = !tmp.EqualsText("folder");
           }

           metaData.SetResourceType(isFile ? 0 : 1);

           if (IsDefinedPair(path, "/name")) {
               metaData.SetName(GetText());
           }
           if (IsDefinedPair(path, "/path_lower")) {
               metaData.SetPath(GetText());
           }

           // Deleted entries keep only their type, name and path. Id, sharing and file fields are
           // skipped.
           if (metaData.IsDeleted()) return;

           if (IsDefinedPair(path, "/id")) {
               metaData.SetId(GetText());
           }

           //Initialize Sharing Permissions before parsing metadata
           metaData.SetSharingPermissions(0);

           // Folder-only flags are tested first: traverse_only gives 2 and no_access gives 3.
           // read_only then gives 1 for files or folders. The first true flag wins, and 0 remains
           // otherwise.
           if (IsDefinedPair(path, "/sharing_info")) {
               if (!isFile && IsDefinedPair(path, "/sharing_info/traverse_only") && IsTrueLiteral()) {
                   metaData.SetSharingPermissions(2);
               }
               else if (!isFile && IsDefinedPair(path, "/sharing_info/no_access") && IsTrueLiteral()) {
                   metaData.SetSharingPermissions(3);
               }
               else if (IsDefinedPair(path, "/sharing_info/read_only") && IsTrueLiteral()) {
                   metaData.SetSharingPermissions(1);
               }

               // Only folders record their own shared-folder id. Files and folders may both record
               // a parent.
               if (!isFile && IsDefinedPair(path, "/sharing_info/shared_folder_id")) {
                   metaData.SetSharedFolder(GetText());
               }
               if (IsDefinedPair(path, "/sharing_info/parent_shared_folder_id")) {
                   metaData.SetParentSharedFolder(GetText());
               }
           }

           if (isFile) {
               if (IsDefinedPair(path, "/client_modified")) {
                   metaData.SetClientModified(GetText());
               }
               if (IsDefinedPair(path, "/export_info/export_as")) {
                   metaData.SetExportAs(GetText());
               }
               if (IsDefinedPair(path, "/content_hash")) {
                   metaData.SetContentHash(GetText());
               }
               if (IsDefinedPair(path, "/server_modified")) {
                   metaData.SetServerModified(GetText());
               }
               if (IsDefinedPair(path, "/rev")) {
                   // The rev is stored with a "rev:" prefix, the form SetRevisionId and
                   // RestoreRevision expect. An empty rev gives just "rev:", length 4, and is not
                   // stored.
                   tmp.Assign("rev:");
                   tmp.Append(GetText());
                   
                   if (tmp.Length() > 4) {
                       metaData.SetRev(tmp.GetString());
                   }
               }
               if (IsDefinedPair(path, "/size")) {
                   metaData.SetSize(GetLongValue());
               }
           }
       }

//***************************************************************************
//* Handle Nested Shared_Link_Metadata returned from list_shared_links
//* API command and store the relevant data into our Shared_Link_Metadata Collection
//* List
//***************************************************************************
       private void ParseSharedLinks() {
           TextBuilder url = new TextBuilder();
           // Selects the links array so GetChildCount counts its items. Entries are appended;
           // ListSharedLinks decides beforehand whether to empty the list.
           SetPath("/json/links");

           int rev = GetChildCount(), offset = 1;
           while (offset <= rev)
           {
               SharedLinkEntry linkEntry = new SharedLinkEntry();

               url.SetFormat("/json/links/[%d]", new object[] { offset });
               // Items are addressed from [1] to [count]; for example, the third link is read from
               // "/json/links/[3]".
               ParseSharedLink(url.GetString(), linkEntry);

               sharedLinks.Add(linkEntry);
               FireSharedLinkList(linkEntry.GetType(), linkEntry.GetId(), linkEntry.GetName(), linkEntry.GetPath(), linkEntry.GetVisibility(), linkEntry.GetExpiresFlag(), linkEntry.GetUrl());

               offset++;
           }
       }

//***************************************************************************
//* Parses the nested Shared_Link_Metadata response one Link at a time. Path indicates
//* the path to be used to parse the API response to extract the full Metadata of
//* the desired Link.
//*
//* @param path
//* @param entry contains the SharedLinkEntry object to be filled
//***************************************************************************
       private void ParseSharedLink(string path, SharedLinkEntry entry) {
           // A link with no .tag stops the whole parse with error 600, and links already parsed
           // stay in the list.
           if (!IsDefinedPair(path, "/.tag")) throw new ProviderException(600, "Cannot parse shared link.");

           // A .tag of "file" gives type code 0. Any other tag gives 1.
           entry.SetTypeCode(CompareStrings("file", GetText()) == 0 ? 0 : 1);

           if (IsDefinedPair(path, "/link_permissions/can_revoke")) {
               entry.SetCanRevoke(IsTrueLiteral());
           }
           if (IsDefinedPair(path, "/expires")) {
               entry.SetExpires(GetText());
           }
           if (IsDefinedPair(path, "/id")) {
               entry.SetId(GetText());
           }
           if (IsDefinedPair(path, "/name")) {
               entry.SetName(GetText());
           }
           if (IsDefinedPair(path, "/path_lower")) {
               entry.SetPath(GetText());
           }
           if (IsDefinedPair(path, "/url")) {
               entry.SetUrl(GetText());
           }

           // Visibility is read from resolved_visibility and mapped through ParseVisibility.
           if (IsDefinedPair(path, "/link_permissions/resolved_visibility/.tag")) {
               entry.SetVisibility(ParseVisibility(GetText()));
           }
       }

//***************************************************************************
//* Resolves a resource given as an ID followed by a relative path into a
//* full path, by looking up the metadata of the resource the ID refers to.
//*
//* @param ResourcePath to resolve if neccessary
//***************************************************************************
       private void ResolveParentPath(TextBuilder ResourcePath) {
           // Plain paths and ids pass through unchanged. Only an id followed by a path needs a
           // lookup.
           if (!IsIdPath(ResourcePath.GetString())) {
               return;
           }

           TextBuilder tmpUrl=new TextBuilder();
           MetadataEntry tmpMData=new MetadataEntry();

           tmpUrl.Assign(ResourcePath.GetString());
           // Example: "id:abc/sub/new" is cut at its first '/' to give "id:abc". The metadata for
           // that id is fetched, and its GetId() replaces the id part of the full text.
           tmpUrl.KeepRange(0, tmpUrl.IndexOf('/'));

           FetchMetadata(tmpUrl.GetString(), tmpMData);
           ResourcePath.Replace(tmpUrl.GetString(), tmpMData.GetId());
       }

       
//***************************************************************************
//* Handle the upload, including resumable uploads of large files which are
//* sent through an upload session before the session is finished with the
//* resource arguments
//*
//* @param resource resource path to upload.
//* @param mode upload mode ("add", "overwrite" or "update")
//***************************************************************************
       private void HandleUpload(string resource, string mode) {
           // Resuming past byte 0 requires the session started earlier. A missing session id
           // raises 609 before the local file is checked.
           if (resumableUpload && StartByte > 0 && uploadSessionId.Length() == 0) throw new ProviderException(609, "UploadSessionId must be set before attempting to resume an upload.");

           CheckLocalFileReadable();

           TextBuilder tmpFile = new TextBuilder();
           bool inited = false;
           // commitLength is the number of bytes still to send. It decides below between a
           // resumable session and a single upload request.
           long commitLength = GetRemainingUploadLength(content);

           // When there is data to send and HasEncryptionInput() holds, the content is first written to a
           // temporary file, and commitLength becomes that file's length. The finally block below
           // removes the file only if it was created.
           if ((commitLength > 0 || UploadStream != null) && HasEncryptionInput()) {
               LoadTempFileText(tmpFile);
               ProcessEncryption(tmpFile.GetString(), true, content, UploadStream);

               inited = true;
               commitLength = GetRemoteFileSize(tmpFile.GetString());
           }

           TextBuilder tmpContentType=new TextBuilder(), fStream=new TextBuilder();
           int origTimeout;

           // The content type, extra headers and follow-redirect setting are saved here and put
           // back in finally. The upload switches to octet-stream, and a resumable upload also
           // turns redirects off.
           tmpContentType.Assign(GetContentType());
           fStream.Assign(GetOtherHeaders());

           origTimeout = GetFollowRedirects();
           try {
               ResetForNewTransfer();
               SetContentType("application/octet-stream");
               // keepRequestState stops SendData from resetting transfer state between the
               // fragment, finish and upload requests. It is cleared in finally.
               keepRequestState = true;

               TextBuilder jsonObj=new TextBuilder();

               // Example: a resumable 5000-byte upload sends its fragments through
               // OnFragmentWritten, then one finish request whose arg holds the session id, offset
               // 5000 and the commit options.
               if (commitLength > 0 && resumableUpload) {
                   SetFollowRedirects(0);
                   UploadFragments(commitLength, content, tmpFile.GetString());

                   BuildUploadArgs(resource, mode, commitLength, jsonObj);
                   SetExtraField("arg", jsonObj.GetString());

                   SendText("https://content.dropboxapi.com/2/files/upload_session/finish", 2, "");
                   // The session id is cleared only after a finish that returned normally. A
                   // failed finish leaves it in place.
                   uploadSessionId.Clear();
               }
               else {
                   // Without resumable data the options go out flat, with no cursor or commit
                   // object, and SendUploadData sends the body.
                   BuildUploadArgs(resource, mode, commitLength, jsonObj);

                   SetExtraField("arg", jsonObj.GetString());
                   SendUploadData(commitLength, tmpFile.GetString());
               }
           }
           finally {
               // The temporary file is deleted only if this call created it. The settings are then
               // restored whether the upload succeeded or not.
               if (inited) DeleteLocalFile(tmpFile.GetString());

               SetContentType(tmpContentType.GetString());
               SetOtherHeaders(fStream.GetString());
               SetFollowRedirects(origTimeout);

               keepRequestState = false;

               Cleanup();
           }

       }

//***************************************************************************
//* Finish the upload by sending the binary data: the content buffer, a file,
//* or a stream (only one of which will be filled).
//***************************************************************************
       private void SendUploadData(long oldEndOffset, string fileName) {
           try {
               BeginProgress(oldEndOffset);

               // When TryReadLocalFile succeeds, the buffer's bytes are sent as the request body.
               // Otherwise SendText sends an empty text.
               if (TryReadLocalFile(fileName)) {
                   SendRequestBody("https://content.dropboxapi.com/2/files/upload", 2, content.ToArray(), content.GetLength(), true);
               }
               else {
                   SendText("https://content.dropboxapi.com/2/files/upload", 2, "");
               }
           }
           finally {
               // The progress scope opened above is closed even when the send throws.
               EndProgressScope();
           }
       }

//***************************************************************************
//* Overridden fragmentation method which implements the Upload Session
//* API commands by sending the input data in chunks before finalizing the
//* upload request with JSON arguments that act as 'resource metadata'
//*
//* @param b data chunk to be sent
//* @param totalLength total length of the upload
//***************************************************************************
       protected internal override void OnFragmentWritten(ByteBuffer b, long totalLength) {
           // Example: with 1000-byte fragments, the first call has no session id, goes to the
           // start endpoint, stores the returned session_id and moves StartByte to 1000. The
           // second call sends arg {"cursor":{"session_id":S,"offset":1000}} to append_v2 and
           // moves StartByte to 2000.
           if (uploadSessionId.Length() != 0) {
               TextBuilder tmpArg = new TextBuilder();
               tmpArg.SetFormat("{\"cursor\":{\"session_id\":\"%s\",\"offset\":%lld}}", new object[] { uploadSessionId.GetString(), StartByte });
               
               SetExtraField("arg", tmpArg.GetString());
           }

           SendRequestBody(uploadSessionId.Length() == 0 ? "https://content.dropboxapi.com/2/files/upload_session/start" : "https://content.dropboxapi.com/2/files/upload_session/append_v2", 2, b.ToArray(), b.GetLength(), uploadSessionId.Length() == 0);

           if (uploadSessionId.Length() == 0) {
               // A start response without a session_id raises 600, because later fragments would
               // have no session to join.
               if (!IsDefined("/json/session_id")) throw new ProviderException(600, "Failed to create upload session.");

               uploadSessionId.Assign(GetText());
           }

           // StartByte moves past each sent fragment, so it is both the next offset and the resume
           // point.
           StartByte += b.GetLength();
       }

//***************************************************************************
//* Builds API GET Arguments from User Input
//* @param request path
//* @param GET params
//***************************************************************************
       private void BuildRequestUrl(string APIRequest, TextBuilder APIHeaders) {
           APIHeaders.Assign(APIRequest);
           APIHeaders.Trim();

           // With an Endpoint set (e.g. a local stand-in), it takes the place of the Dropbox host.
           if (endpoint.Length() > 0 && APIHeaders.Contains(".dropboxapi.com/")) {
               APIHeaders.Assign(endpoint.GetString() + APIHeaders.GetString().Substring(APIHeaders.GetString().IndexOf('/', 8)));
           }

           // With skipHeaders set, neither the stored headers nor any extra fields are added, and
           // the URL stays as built so far.
           if (skipHeaders) return;

           for (int i = 0; i < headers.Size(); ++i) {
               HeaderEntry temp = (HeaderEntry)headers.ItemAt(i);
               SetExtraField(temp.GetName(), temp.GetValue());
           }

           int qIndex = APIHeaders.IndexOf('?');

           //Unify APIRequest
           if (qIndex > -1) {
               StringList strList = new StringList();
               TextBuilder nvPair = new TextBuilder();
               TextBuilder nvValue = new TextBuilder();

               // Query text already in the URL is moved into extra fields and cut off. It is
               // rebuilt below together with the other fields.
               SplitList(APIHeaders.SubstringFrom(qIndex + 1), "&", strList);
               APIHeaders.KeepRange(0, qIndex);

               for (int i = 0; i < strList.Size(); ++i) {
                   nvPair.Assign(strList.ItemAt(i));

                   int eqIndex = nvPair.IndexOf('=');

                   // Example: "a=1" gives name "a" and value "1". "b" keeps name "b" with an empty
                   // value. "=x" has no name and is skipped.
                   if (eqIndex < 0 || eqIndex >= nvPair.Length() - 1) {
                       nvValue.Clear();
                   }
                   else if(eqIndex > 0) {
                       nvValue.Assign(nvPair.SubstringFrom(eqIndex + 1));
                       nvPair.KeepRange(0, eqIndex);
                   }
                   else continue;

                   SetExtraField(nvPair.GetString(), nvValue.GetString());
               }
           }

           //append appropriate GET params if need be
           for (int i = 0; i < base.ExtraFields.Size(); ++i) {
               HeaderEntry tmpQP = (HeaderEntry)base.ExtraFields.ItemAt(i);

               // Each extra field, the "arg" JSON included, is URL-encoded into the query: the
               // first after '?', the rest after '&'.
               APIHeaders.AppendChar(i > 0 ? '&' : '?');
               APIHeaders.AppendEncoded(tmpQP.GetName());
               APIHeaders.AppendChar('=');
               APIHeaders.AppendEncoded(tmpQP.GetValue());
           }
       }

//***************************************************************************
//* Sends the request to the API with the given body data
//*
//* @param m API url to be used
//* @param rType the type of the request (GET, POST)
//* @param s additional data necessary for the request (byte array)
//* @param bLength length of byte array
//* @param WebRequest is this a webrequest?
//***************************************************************************
       protected internal override void SendData(string m, int rType, byte[] s, int bLength, bool WebRequest) {
           TextBuilder temp=new TextBuilder(), temp2=new TextBuilder(), tempType=new TextBuilder();

           // A negative length means the whole array is sent.
           if (bLength < 0) bLength = s.Length;

           try {
               // Authorization and the content type are blanked for this request only, when their
               // flags are set. The saved values are restored in finally.
               if (noAuthorization) {
                   temp2.Assign(GetAuthorization());
                   SetAuthorization("");
               }

               if (noContentType) {
                   tempType.Assign(GetContentType());
                   SetContentType("");
               }

               BuildRequestUrl(m, temp);
               SetUrl(temp.GetString());

               SetRequestBody(s, 0, bLength);
               SendRequest(rType, WebRequest);
           }
           finally {
               // An empty saved value needs no restore, since the setting was blanked to empty
               // anyway.
               if (temp2.Length() > 0) {
                   SetAuthorization(temp2.GetString());
               }

               if (tempType.Length() > 0) {
                   SetContentType(tempType.GetString());
               }

               // While keepRequestState is set, ResetForNewTransfer() is not called here. Multi-step operations set it around
               // their calls and call ResetForNewTransfer() themselves.
               if (!keepRequestState) ResetForNewTransfer();

               // The exchange is logged and cleaned up after every request, whether it failed or
               // not.
               LogExchange();
               Cleanup();
           }
       }

       //Resets the per-request flags... called with every API call
       protected internal override void FinishTransfer() {
           // Clearing the three flags here keeps a flag set for one request from reaching the next
           // one.
           noAuthorization = false;
           noContentType = false;
           skipHeaders = false;

           base.FinishTransfer();
       }

       //*************************************************************************
       //* Overridden Error handler which grabs the correct error information from
       //* the associated json response
       //*************************************************************************
       protected internal override void WriteRequestLog(TextBuilder resBody) {
           TextBuilder errorMessage=new TextBuilder();

           // The error body is parsed with the separate jsonWriter. Detail text comes from
           // user_message if present, else from error_summary.
           SetupJsonWriter();
           try {
               jsonWriter.SetInput(resBody.GetString());
               jsonWriter.Parse();
               jsonWriter.SelectPath("/json/error/.tag");
               // Example: tag "path" with error_summary "path/not_found/." gives "Server Error
               // [path]: path/not_found/" once the '.' is trimmed.
               errorMessage.SetFormat("Server Error [%s]", new object[] { GetText() });
               if (IsDefined("/json/user_message")) {
                   errorMessage.AppendFormat(": %s", new object[] { GetText() });
               }
               else if (IsDefined("/json/error_summary")) {
                   errorMessage.AppendFormat(": %s", new object[] { GetText() });
                   errorMessage.TrimChar('.');
               }
           }
           catch (System.Exception)
           {
               // Any parse failure makes the raw response body the message.
               errorMessage.SetBytes(resBody.ToBytes());
           }

           // Messages naming an invalid or expired access token raise 603 and all others raise
           // 600. Both branches throw, so the method never returns normally.
           if (errorMessage.Contains("invalid_access_token") || errorMessage.Contains("expired_access_token"))
               throw new ProviderException(603, errorMessage.GetString());
           else throw new ProviderException(600, errorMessage.GetString());
       }

       
   public override void FireFragmentComplete(int iUploadID, int iPercentDone, bool[] bCancel) {
       // Each Fire method forwards to the sink taken from the constructor and does nothing when
       // none was given.
       if (events != null) {
           events.FireFragmentComplete(iUploadID, iPercentDone, bCancel);
       }
   }

   public void FireResourceList(string sPath, string sName, string sID, int iResourceType, string sOwningUser, long lSize, int iSharingPermissions, string sSharedFolder, string sParentSharedFolder, bool bReadOnly) {
       if (events != null) {
           // The last argument carries the entry's deleted flag, as both callers pass IsDeleted().
           events.FireResourceList(sPath, sName, sID, iResourceType, sOwningUser, lSize, iSharingPermissions, sSharedFolder, sParentSharedFolder, bReadOnly);
       }
   }

   public void FireSharedLinkList(string sType, string sID, string sName, string sPath, int iVisbility, int iExpires, string sURL) {
       if (events != null) {
           events.FireSharedLinkList(sType, sID, sName, sPath, iVisbility, iExpires, sURL);
       }
   }

/////////////////////////////////////////////////////////////////
   // Class Variables
/////////////////////////////////////////////////////////////////
   private bool allowCopySharedFolders;
   private bool allowFolderDownloads;
   private bool allowOwnershipTransfers;
   private int createLinkVisibility;
   private int downloadType;
   private bool includeDeleted;
   private bool includeMounted;
   private int listRevisionsMode;
   private int maxResults;
   private int maxRevisionResults;
   private int maxSearchResults;
   private bool muteFileUploads;
   private bool permanentlyDelete;
   private bool recurseSubfolders;
   private bool renameIfExists;
   private int searchMode;
   private bool searchFilenameOnly;
   private int thumbnailFormat;
   private int thumbnailMode;
   private int thumbnailSize;
   private AccountInfo accountInfo = new AccountInfo();
   private EntryList headers = new EntryList();
   private EntryList resources = new EntryList();
   private EntryList sharedLinks = new EntryList();
   /// <summary>
   /// Continuation cursor of an unfinished full listing. It is never non-empty together with
   /// changeMarker.
   /// </summary>
   private TextBuilder folderCursor = new TextBuilder();
   private TextBuilder createLinkExpiration = new TextBuilder();
   private TextBuilder createLinkPassword = new TextBuilder();
   private TextBuilder revisionId = new TextBuilder();
   /// <summary>
   /// Cursor of a completed listing. WaitForChanges polls with it, and ListFolderAll continues from
   /// it when no folderCursor is set.
   /// </summary>
   private TextBuilder changeMarker = new TextBuilder();
   private ByteBuffer content = new ByteBuffer();
   /// <summary>
   /// Holds ListFolderPage's continuation cursor despite its name.
   /// </summary>
   private TextBuilder folderPath = new TextBuilder();
   private TextBuilder fileCategories = new TextBuilder();
   private TextBuilder fileExtensions = new TextBuilder();
   private TextBuilder searchCursor = new TextBuilder();
   private TextBuilder sharedLinkCursor = new TextBuilder();
   private TextBuilder clientModifiedTime = new TextBuilder();
   private TextBuilder uploadSessionId = new TextBuilder();
   private TextBuilder endpoint = new TextBuilder();
   /// <summary>
   /// Per-request flags read by SendData and cleared by FinishTransfer and ResetState.
   /// </summary>
   private bool noAuthorization;
   private bool noContentType;
   private bool skipHeaders;
   /// <summary>
   /// Type of the previous list request (0–3). Continued results are kept only when it matches the
   /// new type.
   /// </summary>
   private int lastRequestType;
   private IDropboxEvents events = null;

/////////////////////////////////////////////////////////////////
//* Constructor
/////////////////////////////////////////////////////////////////
    public DropboxRequest(object callingControl, object container) : base(callingControl, container) {
      // Events are raised only when the calling control implements IDropboxEvents. Otherwise
      // events stays null and every Fire method does nothing.
      if ( callingControl is IDropboxEvents ) events = (IDropboxEvents) callingControl;
      ResetState();
    }
    
    private void ResetState() {
      allowCopySharedFolders = false;
      this.allowFolderDownloads = false;
      allowOwnershipTransfers = false;
      createLinkVisibility = 0;
      downloadType = 0;
      noAuthorization = false;
      noContentType = false;
      skipHeaders = false;
      includeDeleted = false;
      // includeMounted defaults to true, while the other boolean options start false.
      includeMounted = true;
      // -1 matches no request type, so the first listing never accumulates.
      lastRequestType = -1;
      listRevisionsMode = 0;
      // -1 leaves each limit out of its request.
      maxResults = -1;
      maxRevisionResults = -1;
      maxSearchResults = -1;
      muteFileUploads = false;
      permanentlyDelete = false;
      recurseSubfolders = false;
      renameIfExists = false;
      searchMode = 0;
      searchFilenameOnly = false;
      thumbnailFormat = 0;
      thumbnailMode = 0;
      // 1 selects "w64h64" in FormatThumbnailSize.
      thumbnailSize = 1;
      
      // JSON is the default content type. Uploads and body-less requests change it only for the
      // span of their call.
      SetContentType("application/json");

      accountInfo.Clear();
      folderCursor.Clear();
      createLinkExpiration.Clear();
      createLinkPassword.Clear();
      revisionId.Clear();
      changeMarker.Clear();
      headers.Clear();
      resources.Clear();
      content.Clear();
      folderPath.Clear();
      fileCategories.Clear();
      fileExtensions.Clear();
      searchCursor.Clear();
      sharedLinks.Clear();
      sharedLinkCursor.Clear();
      clientModifiedTime.Clear();
      uploadSessionId.Clear();

    }
    
  }
}
