/*
 * Drives a file-storage REST service (Microsoft Graph at the default endpoint) for drives, items,
 * uploads, downloads, copies, sharing links and change lists. Each call builds a request URL, a
 * JSON body and extra headers, then hands them to the base class through Execute or SendData. The
 * selection fields (RemoteId or RemotePath plus RelativePath, and DriveId, GroupId or SiteId)
 * decide which item URL BuildItemUrl produces. Per-request flags are set just before a request,
 * read by BuildRequestUrl and SendData, and cleared in FinishTransfer. List calls parse the JSON
 * into drives or resources, fire events to an IOneDrive owner, and keep next-page and delta links
 * in marker fields that the next call follows as absolute URLs. Uploads create a session whose URL
 * is kept in resumeUrl, then send the content whole or in fragments with Content-Range headers,
 * while startByte tracks the resume position.
 */
namespace App.Uploads
{
    // MicrosoftOneDrive wrapper class implementation
    internal class SessionBase : JsonXPathAdapter, IOneDrive, IApiParameters, IFileTransferClient
    {
        /// <summary>
        /// HTTP method codes handed to Execute and SendData; SendCustomRequest accepts only these
        /// six after ParseHttpMethod.
        /// </summary>
        private const int MethodGet = 1;
        private const int MethodPost = 2;
        private const int MethodHead = 3;
        private const int MethodPut = 5;
        private const int MethodDelete = 6;
        private const int MethodPatch = 7;
        /// <summary>
        /// Value kinds for the JSON writer: JsonString for quoted text, and JsonRaw where the
        /// literal {} of the folder facet is written.
        /// </summary>
        private const int JsonRaw = 0;
        private const int JsonString = 2;

        /// <summary>
        /// Chooses the ListDrives URL: 0 the signed-in user's drives, 1 group drives, 2 site
        /// drives; SetListDrivesScope rejects any other value.
        /// </summary>
        private int listDrivesScope;
        /// <summary>
        /// -1 means no $top parameter; otherwise 1 to 1000, added as $top on first-page list
        /// requests.
        /// </summary>
        private int maxResults;
        private bool renameIfExists;
        /// <summary>
        /// Per-request flags read by BuildRequestUrl and SendData and cleared by FinishTransfer.
        /// urlIsEncoded decodes existing query pairs before re-adding them, omitAuthorization
        /// blanks the Authorization value, isAbsoluteUrl skips the endpoint prefix, and
        /// skipQueryParams leaves the URL's own query as it is.
        /// </summary>
        private bool urlIsEncoded;
        private bool omitAuthorization;
        private bool isAbsoluteUrl;
        private bool skipQueryParams;
        /// <summary>
        /// Type of the previous ListItems call (0 changes, 1 children, 2 search), or -1 after
        /// Reset; pages accumulate only when the same type is continued.
        /// </summary>
        private int lastListType;
        /// <summary>
        /// drives and resources hold the parsed results of the last list or info call; queryParams
        /// holds caller-added parameters sent with every request that does not skip query
        /// parameters.
        /// </summary>
        private EntryList drives = new EntryList();
        private EntryList queryParams = new EntryList();
        private EntryList resources = new EntryList();
        /// <summary>
        /// changesMarker, driveMarker, resourceMarker and searchMarker each hold the next-page link
        /// of their list, and deltaLink holds the link for the next change list; an empty marker
        /// means the next call starts from the first page.
        /// </summary>
        private TextBuilder changesMarker = new TextBuilder();
        /// <summary>
        /// copiedResourceId, percentComplete and copyStatus are filled by GetCopyStatus from the
        /// monitor URL kept in copyStatusUrl.
        /// </summary>
        private TextBuilder copiedResourceId = new TextBuilder();
        private TextBuilder percentComplete = new TextBuilder();
        private TextBuilder copyStatus = new TextBuilder();
        private TextBuilder copyStatusUrl = new TextBuilder();
        private TextBuilder copyToDrive = new TextBuilder();
        private TextBuilder createLinkScope = new TextBuilder();
        private TextBuilder driveId = new TextBuilder();
        private TextBuilder driveMarker = new TextBuilder();
        private TextBuilder endpoint = new TextBuilder();
        private TextBuilder groupId = new TextBuilder();
        private TextBuilder deltaLink = new TextBuilder();
        private TextBuilder relativePath = new TextBuilder();
        private TextBuilder remoteId = new TextBuilder();
        private TextBuilder remotePath = new TextBuilder();
        private ByteBuffer resourceData = new ByteBuffer();
        private TextBuilder resourceMarker = new TextBuilder();
        /// <summary>
        /// Upload-session URL from CreateUploadSession. Fragment sends, progress checks and aborts
        /// go to it as an absolute URL without authorization.
        /// </summary>
        private TextBuilder resumeUrl = new TextBuilder();
        private TextBuilder searchMarker = new TextBuilder();
        private TextBuilder siteId = new TextBuilder();
        private TextBuilder clientCreatedTime = new TextBuilder();
        private TextBuilder clientModifiedTime = new TextBuilder();
        private TextBuilder uploadExpDate = new TextBuilder();
        /// <summary>
        /// Set only when the owner implements IOneDrive; the Fire methods forward to it and do
        /// nothing while it is null.
        /// </summary>
        private IOneDrive events = null;
        /// <summary>
        /// Filled by UpdateConflictBehavior before each write request that sends it.
        /// </summary>
        private TextBuilder conflictBehavior = new TextBuilder();

        public SessionBase(object owner, object parent) : base(owner, parent)
        {
            // Only an owner implementing IOneDrive receives drive, resource and fragment events.
            if (owner is IOneDrive) events = (IOneDrive)owner;
            Reset();
        }
        /// <summary>
        /// Applies the defaults shared by the constructor and ResetTransfer: JSON content type,
        /// request mode 1, anonymous link scope, the default endpoint and no MaxResults limit. All
        /// markers, selections and results are emptied.
        /// </summary>
        private void Reset()
        {
            urlIsEncoded = false;
            omitAuthorization = false;
            isAbsoluteUrl = false;
            skipQueryParams = false;
            lastListType = -1;
            listDrivesScope = 0;
            maxResults = -1;
            renameIfExists = false;
            SetContentType("application/json");
            SetRequestMode(1);
            changesMarker.Clear();
            conflictBehavior.Clear();
            copiedResourceId.Clear();
            percentComplete.Clear();
            copyStatus.Clear();
            copyStatusUrl.Clear();
            copyToDrive.Clear();
            createLinkScope.Set("anonymous");
            driveId.Clear();
            drives.Clear();
            driveMarker.Clear();
            endpoint.Set("https://graph.microsoft.com");
            groupId.Clear();
            pendingQueryParams.Clear();
            deltaLink.Clear();
            relativePath.Clear();
            remoteId.Clear();
            remotePath.Clear();
            resources.Clear();
            resourceData.Clear();
            resourceMarker.Clear();
            resumeUrl.Clear();
            searchMarker.Clear();
            siteId.Clear();
            clientCreatedTime.Clear();
            clientModifiedTime.Clear();
            uploadExpDate.Clear();
        }
        /// <summary>
        /// Returns the changes marker, which is the next-page link that ListChanges follows.
        /// </summary>
        public string GetNodes()
        {
            return changesMarker.GetString();
        }
        /// <summary>
        /// A non-empty changes marker and a delta link exclude each other. Setting a marker clears
        /// the delta link through ReplaceHistory(""), and because that value is empty the mutual
        /// call ends there.
        /// </summary>
        public void SetChangesMarker(string value)
        {
            if (SafeLength(value) > 0 && SafeLength(GetDeltaLink()) > 0)
            {
                ReplaceHistory("");
            }
            changesMarker.Set(value);
        }

        public string GetCopiedResourceId()
        {
            return copiedResourceId.GetString();
        }

        /// <summary>
        /// Returns the copy progress text from GetCopyStatus, which is 100.0 once the copy is
        /// completed.
        /// </summary>
        public string GetPath()
        {
            return percentComplete.GetString();
        }

        /// <summary>
        /// Returns the copy status text from the last GetCopyStatus call.
        /// </summary>
        public string GetText()
        {
            return copyStatus.GetString();
        }

        public string GetCreateLinkScope()
        {
            return createLinkScope.GetString();
        }
        /// <summary>
        /// The value is lowercased before the check, so Organization is accepted and stored as
        /// organization. Any other value throws error 202 and leaves the old scope in place.
        /// </summary>
        public void SetCreateLinkScope(string value)
        {
            TextBuilder scope = new TextBuilder();
            scope.Set(value);
            scope.ToLower();
            if (!(scope.Matches("anonymous") || scope.Matches("organization"))) throw new ProviderException(202, "CreateLinkScope must be set to \"anonymous\" or \"organization\".");
            createLinkScope.Set(scope.GetString());
        }

        public string GetDriveId()
        {
            return driveId.GetString();
        }
        /// <summary>
        /// Stores the drive id; BuildDrivePath prefers it over GroupId and SiteId.
        /// </summary>
        public void TryExecute(string value)
        {
            driveId.Set(value);
        }
        /// <summary>
        /// Returns the live drives list, which the list calls either clear or append to.
        /// </summary>
        public EntryList GetDrives()
        {
            return drives;
        }

        /// <summary>
        /// Returns the drive marker, the next-page link that ListDrives follows.
        /// </summary>
        public string GetParent()
        {
            return driveMarker.GetString();
        }
        public void SetDriveMarker(string value)
        {
            driveMarker.Set(value);
        }
        public string GetEndpoint()
        {
            return endpoint.GetString();
        }
        public void SetEndpoint(string value)
        {
            endpoint.Set(value);
            endpoint.Trim();
            if (endpoint.Length() == 0)
            {
                endpoint.Set("https://graph.microsoft.com");
            }
            else if (endpoint.EndsWith("/"))
            {
                endpoint.KeepRange(0, endpoint.Length() - 1);
            }
        }

        public int GetListDrivesScope()
        {
            return listDrivesScope;
        }
        public void SetListDrivesScope(int value)
        {
            // Only 0, 1 and 2 are accepted; anything else throws 202 before the field changes.
            if (value < 0 || value > 2) throw new ProviderException(202, "ListDrivesScope must be set to 0, 1, or 2.");
            listDrivesScope = value;
        }

        public int GetMaxResults()
        {
            return maxResults;
        }
        public void SetMaxResults(int value)
        {
            // Accepts -1 or 1 through 1000; 0, -2 and 1001 all throw error 202.
            if (!((value == -1 || value >= 1) && value <= 1000)) throw new ProviderException(202, "Valid values for MaxResults are -1 or 1-1000 (inclusive).");
            maxResults = value;
        }

        public string GetDeltaLink()
        {
            return deltaLink.GetString();
        }
        /// <summary>
        /// Works like SetChangesMarker in reverse: a non-empty delta link clears any changes marker
        /// before it is stored.
        /// </summary>
        public void ReplaceHistory(string value)
        {
            if (SafeLength(value) > 0 && SafeLength(GetNodes()) > 0)
            {
                SetChangesMarker("");
            }
            deltaLink.Set(value);
        }

        /// <summary>
        /// Returns the live list of caller-added query parameters that BuildRequestUrl appends to
        /// each request.
        /// </summary>
        public EntryList GetSubTree()
        {
            return queryParams;
        }

        public string GetRemoteId()
        {
            return remoteId.GetString();
        }
        public void SetRemoteId(string value)
        {
            remoteId.Set(value);
        }
        public string GetRemotePath()
        {
            return remotePath.GetString();
        }
        public void SetRemotePath(string value)
        {
            remotePath.Set(value);
        }
        public bool GetRenameIfExists()
        {
            return renameIfExists;
        }
        public void SetRenameIfExists(bool value)
        {
            renameIfExists = value;
        }

        /// <summary>
        /// Returns a copy of resourceData as an array; after downloads and custom requests it holds
        /// the response body stored by StoreResponse.
        /// </summary>
        public byte[] GetResourceData()
        {
            return resourceData.ToArray();
        }
        public void SetResourceData(byte[] value)
        {
            resourceData.Set(value);
        }
        public string GetResourceMarker()
        {
            return resourceMarker.GetString();
        }
        public void SetResourceMarker(string value)
        {
            resourceMarker.Set(value);
        }

        public EntryList GetResources()
        {
            return resources;
        }

        public string GetResumeUrl()
        {
            return resumeUrl.GetString();
        }
        public void SetResumeUrl(string value)
        {
            resumeUrl.Set(value);
        }
        public string GetSearchMarker()
        {
            return searchMarker.GetString();
        }
        public void SetSearchMarker(string value)
        {
            searchMarker.Set(value);
        }
        // Resets the control to its default state.
        public override void ResetTransfer()
        {
            // The base state is reset first, then this class's defaults are applied again.
            base.ResetTransfer();
            Reset();
        }

        /// <summary>
        /// Dispatches configuration properties. A query returns the current value as text; a set
        /// stores the value and returns an empty string. Names not handled here go to the base
        /// class.
        /// </summary>
        protected internal override string GetAttributeValue(ConfigProperty property)
        {
            int index;
            TextBuilder result;
            if (property.Is("ClientCreatedTime"))
            {
                if (property.IsQuery()) return clientCreatedTime.GetString();
                clientCreatedTime.Set(property.GetValue());
            }
            else if (property.Is("ClientModifiedTime"))
            {
                if (property.IsQuery()) return clientModifiedTime.GetString();
                clientModifiedTime.Set(property.GetValue());
            }
            else if (property.Is("CopyStatusUrl"))
            {
                if (property.IsQuery()) return copyStatusUrl.GetString();
                copyStatusUrl.Set(property.GetValue());
            }
            else if (property.Is("CopyToDrive"))
            {
                if (property.IsQuery()) return copyToDrive.GetString();
                copyToDrive.Set(property.GetValue());
            }
            else if (property.Is("CreateLinkScope"))
            {
                if (property.IsQuery()) return GetCreateLinkScope();
                // Goes through SetCreateLinkScope so the same lowercase check and validation
                // apply.
                SetCreateLinkScope(property.GetValue());
            }
            else if (property.Is("Endpoint"))
            {
                if (property.IsQuery()) return GetEndpoint();
                SetEndpoint(property.GetValue());
            }
            else if (property.Is("GroupId"))
            {
                if (property.IsQuery()) return groupId.GetString();
                groupId.Set(property.GetValue());
            }
            else if (property.Is("ListDrivesScope"))
            {
                if (property.IsQuery()) return GetListDrivesScope().ToString();
                // Uses the validating setter, so an out-of-range number throws instead of being
                // stored.
                SetListDrivesScope(property.GetIntValue());
            }
            else if (property.Is("MaxResults"))
            {
                if (property.IsQuery()) return GetMaxResults().ToString();
                SetMaxResults(property.GetIntValue());
            }
            else if (property.Is("RelativePath"))
            {
                if (property.IsQuery()) return relativePath.GetString();
                relativePath.Set(property.GetValue());
            }
            else if (property.Is("RenameIfExists"))
            {
                // Booleans are reported as True or False.
                if (property.IsQuery()) return GetRenameIfExists() ? "True" : "False";
                SetRenameIfExists(property.GetBoolValue());
            }
            else if (property.Is("ResourceClientCreatedTime") && property.IsQuery())
            {
                // Read-only indexed value taken from the resources list; an index outside 0 to
                // Count-1 throws 605. A set under this name falls through to the base class.
                index = property.GetIndex();
                if (index < 0 || index >= resources.Count()) throw new ProviderException(605, "Invalid index.");
                return ((Request)resources.Get(index)).GetClientCreatedTime();
            }
            else if (property.Is("ResourceClientModifiedTime") && property.IsQuery())
            {
                index = property.GetIndex();
                if (index < 0 || index >= resources.Count()) throw new ProviderException(605, "Invalid index.");
                return ((Request)resources.Get(index)).GetClientModifiedTime();
            }
            else if (property.Is("SiteId"))
            {
                if (property.IsQuery()) return siteId.GetString();
                siteId.Set(property.GetValue());
            }
            else if (property.Is("SubSites") && property.IsQuery())
            {
                // A query of SubSites runs network requests through ListSubSites and returns site
                // ids joined by semicolons.
                result = new TextBuilder();
                ListSubSites(result);
                return result.GetString();
            }
            else if (property.Is("UploadExpDate"))
            {
                if (property.IsQuery()) return uploadExpDate.GetString();
                uploadExpDate.Set(property.GetValue());
            }
            else if (property.Is("UsersGroups") && property.IsQuery())
            {
                // A query of UsersGroups runs network requests through ListUserGroups and returns
                // group ids joined by semicolons.
                result = new TextBuilder();
                ListUserGroups(result);
                return result.GetString();
            }
            else if (property.Is("Range"))
            {
                if (property.IsQuery()) return byteRange.GetString();
                // The raw value is kept in byteRange, which DownloadContent turns into a Range
                // header.
                byteRange.Set(property.GetRawValue());
            }
            else
            {
                return base.GetAttributeValue(property);
            }
            return "";
        }

        /// <summary>
        /// Sends DELETE to the session URL without authorization. The session URL, its expiry and
        /// startByte are then cleared so the next upload starts fresh.
        /// </summary>
        public void AbortUpload()
        {
            RequireValue(resumeUrl.GetString(), "ResumeURL must be set before calling this method.");
            urlIsEncoded = isAbsoluteUrl = omitAuthorization = true;
            SendRequest(resumeUrl.GetString(), MethodDelete, "", false);
            resumeUrl.Clear();
            uploadExpDate.Clear();
            startByte = 0L;
        }

        /// <summary>
        /// Adds a caller query parameter that later requests send unless they skip query
        /// parameters.
        /// </summary>
        public void WriteAttribute(string name, string value)
        {
            AddEntry(queryParams, name, value, false);
        }
        public void CopyResource(string parentId, string newName)
        {
            RequireSelectedResource();
            // A copy needs a new name, a target parent, or both; with neither, error 604 is thrown
            // before any request.
            if ((newName == null || SafeLength(newName) == 0) && (parentId == null || SafeLength(parentId) == 0)) throw new ProviderException(604, "At least one of NewName or ParentId must be specified when calling this method.");
            MoveOrCopy(parentId, newName, true);
        }
        /// <summary>
        /// POSTs a folder object to the children of the selected item and returns the new id from
        /// /json/id. With RemotePath Docs the URL is /me/drive/root:/Docs:/children.
        /// </summary>
        public string CreateFolder(string folderName)
        {
            RequireValue(folderName, "FolderName must be specified when calling this method.");
            TextBuilder url = new TextBuilder();
            BuildSelectedResourceUrl("children", "", url);
            // UpdateConflictBehavior runs, but the body below writes rename or fail straight from
            // renameIfExists.
            UpdateConflictBehavior();
            SetupWriter();
            resultWriter.StartObject();
            resultWriter.WriteProperty("@microsoft.graph.conflictBehavior", renameIfExists ? "rename" : "fail", JsonString);
            resultWriter.WriteProperty("name", folderName, JsonString);
            // fileSystemInfo is written only when at least one client time is set.
            if (clientCreatedTime.Length() > 0 || clientModifiedTime.Length() > 0)
            {
                resultWriter.WriteName("fileSystemInfo");
                resultWriter.StartObject();
                WriteValue("createdDateTime", clientCreatedTime.GetString(), JsonString);
                WriteValue("lastModifiedDateTime", clientModifiedTime.GetString(), JsonString);
                resultWriter.EndObject();
            }
            // The empty folder facet marks the new item as a folder.
            resultWriter.WriteProperty("folder", "{}", JsonRaw);
            resultWriter.EndObject();
            Execute(url.GetString(), MethodPost, resultWriter.GetJson());
            base.SetPath("/json/id");
            return base.GetText();
        }
        /// <summary>
        /// POSTs a view or edit type with the stored scope to the item's createLink action, and
        /// returns link/webUrl from the response.
        /// </summary>
        public string CreateLink(bool viewOnly)
        {
            RequireSelectedResource();
            TextBuilder url = new TextBuilder();
            BuildSelectedResourceUrl("createLink", "", url);
            SetupWriter();
            resultWriter.StartObject();
            resultWriter.WriteProperty("type", viewOnly ? "view" : "edit", JsonString);
            resultWriter.WriteProperty("scope", createLinkScope.GetString(), JsonString);
            resultWriter.EndObject();
            Execute(url.GetString(), MethodPost, resultWriter.GetJson());
            base.SetPath("/json/link/webUrl");
            return base.GetText();
        }

        public void DeleteResource()
        {
            RequireSelectedResource();
            TextBuilder url = new TextBuilder();
            BuildSelectedResourceUrl("", "", url);
            Execute(url.GetString(), MethodDelete, "");
        }

        /// <summary>
        /// Fetches the item's metadata first, so a folder is rejected with 607 and the file size is
        /// passed on to DownloadContent.
        /// </summary>
        public void DownloadFile()
        {
            RequireSelectedResource();
            Request resource = new Request();
            FetchResource(GetRemoteId(), GetRemotePath(), relativePath.GetString(), resource);
            if (resource.GetResourceType() != 0) throw new ProviderException(607, "The currently selected resource is a folder and cannot be downloaded.");
            DownloadContent(resource.GetSize());
        }

        /// <summary>
        /// Setting the latest marker also clears any stored delta link. ListItems then turns the
        /// marker into a token=latest parameter on the drive root's delta URL.
        /// </summary>
        public void ListLatestChanges()
        {
            SetChangesMarker("latest");
            ListChanges();
        }

        /// <summary>
        /// Replaces the drives list with the single drive chosen by BuildDrivePath and fires one
        /// DriveList event.
        /// </summary>
        public void GetDriveInfo()
        {
            TextBuilder url = new TextBuilder();
            DriveInfo drive = new DriveInfo();
            BuildDrivePath(url);
            Execute(url.GetString(), MethodGet, "");
            ParseDrive("/json", drive);
            drives.Clear();
            drives.Add(drive);
            FireDriveList(drive.GetId(), drive.GetName(), drive.GetDescription(), drive.GetDriveType(), drive.GetOwnerId(), drive.GetOwnerName());
        }

        /// <summary>
        /// Replaces the resources list with the selected item's metadata and fires one ResourceList
        /// event.
        /// </summary>
        public void GetResourceInfo()
        {
            RequireSelectedResource();
            Request resource = new Request();
            FetchResource(GetRemoteId(), GetRemotePath(), relativePath.GetString(), resource);
            resources.Clear();
            resources.Add(resource);
            FireResourceList(resource.GetId(), resource.GetName(), resource.GetPath(), resource.GetDescription(), resource.GetResourceType(), resource.GetModifiedTime(), resource.GetMimeType(), resource.GetSize(), resource.GetETag(), resource.IsDeleted());
        }

        public void ListChanges()
        {
            ListItems(0, "");
        }

        /// <summary>
        /// A stored drive marker is followed as an absolute URL that carries its own query.
        /// Otherwise the path comes from listDrivesScope, with GroupId or SiteId narrowing scopes 1
        /// and 2.
        /// </summary>
        public void ListDrives()
        {
            TextBuilder url = new TextBuilder();
            if (driveMarker.Length() > 0)
            {
                isAbsoluteUrl = skipQueryParams = true;
                url.Set(driveMarker.GetString());
            }
            else
            {
                switch (listDrivesScope)
                {
                case 1:
                    if (groupId.Length() > 0)
                    {
                        url.Set("/groups/");
                        url.AppendEncoded(groupId.GetString());
                        url.Append("/drives");
                    }
                    else
                    {
                        url.Set("/drives");
                    }
                    break;
                case 2:
                    if (siteId.Length() > 0)
                    {
                        url.Set("/sites/");
                        url.AppendEncoded(siteId.GetString());
                        url.Append("/drives");
                    }
                    else
                    {
                        url.Set("/sites/root/drives");
                    }
                    break;
                default:
                    // Scope 0 and any unexpected value list the signed-in user's drives.
                    url.Set("/me/drives");
                    break;
                }
                if (maxResults > 0)
                {
                    // The page size is added only on a first-page request, because a next link
                    // already carries its own query.
                    AddQueryParam("$top", maxResults);
                }
            }
            Execute(url.GetString(), MethodGet, "");
            // Results are kept only when AccumulatePages is on and this call followed a marker.
            // driveMarker still holds the marker used here, because it is replaced only on the
            // next line.
            if (!(AccumulatePages && driveMarker.Length() != 0))
            {
                drives.Clear();
            }
            ParseDrives();
            // A next link, when present, becomes the marker for the next call; an empty value
            // marks the last page.
            SetDriveMarker(IsDefined("/json/@odata.nextLink") ? base.GetText() : "");
        }

        public void ListResources()
        {
            ListItems(1, "");
        }

        /// <summary>
        /// Moving requires a parent id; MoveOrCopy then sends a PATCH to the item itself.
        /// </summary>
        public void MoveResource(string parentId)
        {
            RequireSelectedResource();
            RequireArgument(parentId, "ParentId must be specified when calling this method.", true);
            MoveOrCopy(parentId, "", false);
        }

        /// <summary>
        /// Polls the monitor URL returned by a copy. The URL is absolute, already encoded and sent
        /// without authorization.
        /// </summary>
        public void GetCopyStatus()
        {
            RequireValue(copyStatusUrl.GetString(), "CopyStatusURL must be set before calling this method.");
            urlIsEncoded = isAbsoluteUrl = omitAuthorization = true;
            Execute(copyStatusUrl.GetString(), MethodGet, "");
            // Either field name is accepted for progress. With neither present, percentComplete is
            // emptied instead of keeping the previous poll's value.
            if (!(TryGetValue("/json/percentageComplete", percentComplete) || TryGetValue("/json/percentComplete", percentComplete)))
            {
                percentComplete.Clear();
            }
            if (!TryGetValue("/json/status", copyStatus))
            {
                copyStatus.Clear();
            }
            if (!TryGetValue("/json/resourceId", copiedResourceId))
            {
                copiedResourceId.Clear();
            }
            // A returned resourceId means the copy has finished. The status then becomes completed
            // and progress 100.0, whatever other fields the server sent.
            if (copiedResourceId.Length() > 0)
            {
                copyStatus.Set("completed");
            }
            if (copyStatus.Matches("completed"))
            {
                percentComplete.Set("100.0");
            }
        }

        /// <summary>
        /// Reads the session state, so startByte and uploadExpDate show where a resumed upload must
        /// continue.
        /// </summary>
        public void GetUploadProgress()
        {
            RequireValue(resumeUrl.GetString(), "ResumeURL must be set before calling this method.");
            urlIsEncoded = isAbsoluteUrl = omitAuthorization = true;
            Execute(resumeUrl.GetString(), MethodGet, "");
            ParseUploadProgress();
        }

        public void Search(string query)
        {
            ListItems(2, query);
        }

        /// <summary>
        /// Sends any of six methods either relative to the endpoint's /v1.0 root or to a full URL
        /// that starts with the endpoint. The raw response is stored in resourceData.
        /// </summary>
        public void SendCustomRequest(string httpMethod, string requestPath, string body)
        {
            int method = ParseHttpMethod(httpMethod, 1);
            bool validMethod;
            switch (method)
            {
            case MethodGet:
            case MethodHead:
            case MethodPost:
            case MethodPut:
            case MethodPatch:
            case MethodDelete:
                validMethod = true;
                break;
            default:
                validMethod = false;
                break;
            }

            if (!validMethod) throw new ProviderException(202, "HttpMethod must be GET, HEAD, POST, PUT, PATCH, or DELETE.");
            if (SafeLength(requestPath) == 0) throw new ProviderException(202, "RequestPath must not be empty.");
            TextBuilder url = new TextBuilder();
            if (SafeLength(requestPath) >= endpoint.Length() && ComparePrefix(endpoint.GetString(), requestPath, endpoint.Length()) == 0)
            {
                url.Set(requestPath);
                isAbsoluteUrl = urlIsEncoded = true;
            }
            else
            {
                // The empty path was rejected above, so requestPath[0] exists.
                if (requestPath[0] != '/')
                {
                    url.AppendChar('/');
                }
                url.Append(requestPath);
            }
            base.PrepareResponse(false, -1L, false);
            SendRequest(url.GetString(), method, body, false);
            StoreResponse(resourceData, false);
            // JSON responses are also read as body text and passed to WriteContent.
            if (IsJson())
            {
                TextBuilder response = new TextBuilder();
                GetResponseBody(response);
                WriteContent(response);
            }
        }
        /// <summary>
        /// Finds an item in the resources list by RemoteId, or else by RemotePath, ignoring case.
        /// It pushes the item's edited metadata, and for a file then uploads any pending content.
        /// </summary>
        public void UpdateResource()
        {
            RequireSelectedResource();
            Request resource = FindResource(remoteId.GetString(), remotePath.GetString());
            if (resource == null)
            {
                TextBuilder message = new TextBuilder();
                message.Set("Could not find an item in the Resource");
                message.Append("s collection property");
                message.AppendFormat(" with the specified resource %s.", new object[] { remoteId.Length() > 0 ? "id" : "path" });
                throw new ProviderException(604, message.GetString());
            }
            // PatchResource sends the name, description, parent and client times, with If-Match on
            // the item's ETag.
            PatchResource(resource);
            // Folders stop after the metadata update.
            if (resource.GetResourceType() != 0) return;
            Request updated = new Request();
            // The PATCH response is parsed into a new Request, so the upload uses the item's
            // current path and ETag.
            ParseResource("/json", updated);
            // With isNew false, Upload returns without sending when there is no data, so a
            // metadata-only update ends there.
            Upload(updated, false);
        }
        /// <summary>
        /// Uploads content as a new item named fileName under the selected item, or under the drive
        /// root when none is selected. Returns the id read from the last response.
        /// </summary>
        public string UploadFile(string fileName)
        {
            RequireValue(fileName, "FileName must be specified when calling this method.");
            Request resource = new Request();
            resource.SetName(fileName);
            Upload(resource, true);
            base.SetPath("/json/id");
            return base.GetText();
        }

        /// <summary>
        /// Adds a segment in path-addressing form. Backslashes become slashes, a colon is added
        /// when the URL has none, and exactly one slash joins the two parts. For example,
        /// /me/drive/root plus Docs\a.txt becomes /me/drive/root:/ followed by the encoded
        /// Docs/a.txt.
        /// </summary>
        private void AppendRelativePath(string relative, TextBuilder url)
        {
            if (SafeLength(relative) == 0) return;
            TextBuilder path = new TextBuilder();
            path.Set(relative);
            path.Trim();
            // Pairs of backslashes are replaced before single ones, so a doubled separator yields
            // one slash instead of two.
            path.Replace("\\\\", "/");
            path.Replace("\\", "/");
            // Only the first segment adds the colon that opens a path; later segments join onto
            // the open path.
            if (!url.Contains(":"))
            {
                url.AppendChar(':');
            }
            // A slash on both sides is reduced to one, and a slash is added when neither side has
            // one.
            if (url.EndsWith("/") && path.StartsWith("/"))
            {
                path.RemoveStart(1);
            }
            else if (!url.EndsWith("/") && !path.StartsWith("/"))
            {
                url.AppendChar('/');
            }
            url.AppendEncoded(path.GetString());
        }
        /// <summary>
        /// Drive precedence is DriveId, then GroupId, then SiteId, then the signed-in user's drive;
        /// each id is URL-encoded.
        /// </summary>
        private void BuildDrivePath(TextBuilder url)
        {
            if (driveId.Length() > 0)
            {
                url.Set("/drives/");
                url.AppendEncoded(driveId.GetString());
            }
            else if (groupId.Length() > 0)
            {
                url.Set("/groups/");
                url.AppendEncoded(groupId.GetString());
                url.Append("/drive");
            }
            else if (siteId.Length() > 0)
            {
                url.Set("/sites/");
                url.AppendEncoded(siteId.GetString());
                url.Append("/drive");
            }
            else
            {
                url.Set("/me/drive");
            }
        }
        private void BuildSelectedResourceUrl(string action, string extraPath, TextBuilder url)
        {
            BuildItemUrl(action, GetRemoteId(), GetRemotePath(), relativePath.GetString(), extraPath, url);
        }
        private void BuildResourceUrl(string action, string id, string path, TextBuilder url)
        {
            BuildItemUrl(action, id, path, "", "", url);
        }
        /// <summary>
        /// An id selects /items/{id} with the relative path under it. Otherwise a path goes under
        /// /root, and with neither the drive root is used. extraPath is appended after that in
        /// every case.
        /// </summary>
        private void BuildItemUrl(string action, string id, string path, string relative, string extraPath, TextBuilder url)
        {
            BuildDrivePath(url);
            if (SafeLength(id) > 0)
            {
                url.Append("/items/");
                url.AppendEncoded(id);
                AppendRelativePath(relative, url);
            }
            else if (SafeLength(path) > 0)
            {
                url.Append("/root");
                AppendRelativePath(path, url);
            }
            else
            {
                url.Append("/root");
            }
            AppendRelativePath(extraPath, url);
            // When the URL uses path addressing, a trailing slash is dropped and a colon closes
            // the path before the action. Path Docs/a.txt with action content gives
            // /me/drive/root:/Docs/a.txt:/content; an id alone gives /me/drive/items/{id}/content.
            if (SafeLength(action) > 0)
            {
                if (url.Contains(":"))
                {
                    if (url.EndsWith("/"))
                    {
                        url.KeepRange(0, url.Length() - 1);
                    }
                    url.AppendChar(':');
                }
                if (!url.EndsWith("/"))
                {
                    url.AppendChar('/');
                }
                url.Append(action);
            }
        }
        /// <summary>
        /// A copy POSTs to the item's copy action with a Prefer: respond-async header and needs a
        /// monitor URL in Location. A move PATCHes the item itself with a new parentReference.
        /// </summary>
        private void MoveOrCopy(string parentId, string newName, bool copy)
        {
            TextBuilder url = new TextBuilder();
            TextBuilder requestHeaders = new TextBuilder();
            TextBuilder savedHeaders = new TextBuilder();
            // The caller's headers are saved so the finally block below can put them back even
            // when the request throws.
            savedHeaders.Set(this.GetOtherHeaders());
            if (copy)
            {
                requestHeaders.Set(this.GetOtherHeaders());
                if (requestHeaders.Length() > 0 && !requestHeaders.EndsWith("\r\n"))
                {
                    requestHeaders.Append("\r\n");
                }
                requestHeaders.Append("Prefer: respond-async\r\n");
            }
            BuildSelectedResourceUrl(copy ? "copy" : "", "", url);
            UpdateConflictBehavior();
            SetupWriter();
            resultWriter.StartObject();
            resultWriter.WriteProperty("@microsoft.graph.conflictBehavior", conflictBehavior.GetString(), JsonString);
            if (copy)
            {
                WriteValue("name", newName, JsonString);
            }
            if (SafeLength(parentId) > 0)
            {
                TextBuilder savedDriveId = new TextBuilder();
                TextBuilder parent = new TextBuilder();
                parent.Set(parentId);
                resultWriter.WriteName("parentReference");
                resultWriter.StartObject();
                // For a cross-drive copy, the target drive id goes into parentReference. driveId
                // is swapped in for a moment so a root parent resolves against the target drive.
                if (copy && copyToDrive.Length() > 0)
                {
                    resultWriter.WriteProperty("driveId", copyToDrive.GetString(), JsonString);
                    savedDriveId.Set(driveId.GetString());
                    driveId.Set(copyToDrive.GetString());
                }
                try
                {
                    ResolveRootId(parent);
                }
                finally
                {
                    // Restored in finally, so a failed lookup does not leave DriveId pointing at
                    // the target drive.
                    if (copy && copyToDrive.Length() > 0) driveId.Set(savedDriveId.GetString());
                }
                resultWriter.WriteProperty("id", parent.GetString(), JsonString);
                resultWriter.EndObject();
            }
            resultWriter.EndObject();
            try
            {
                SetOtherHeaders(requestHeaders.GetString());
                Execute(url.GetString(), copy ? MethodPost : MethodPatch, resultWriter.GetJson());
            }
            finally
            {
                SetOtherHeaders(savedHeaders.GetString());
            }
            if (copy)
            {
                // The Location value is kept for GetCopyStatus. Without it the asynchronous copy
                // cannot be polled, so error 600 is thrown.
                copyStatusUrl.Set(GetResponseHeader("Location"));
                if (copyStatusUrl.Length() == 0) throw new ProviderException(600, "Server did not return copy status monitor URL.");
            }
        }
        /// <summary>
        /// GETs the item's content action. When resuming (startByte above 0) or when Range was set,
        /// a Range header from GetRangeHeader is appended to the caller's headers.
        /// </summary>
        private void DownloadContent(long size)
        {
            TextBuilder url = new TextBuilder();
            TextBuilder rangeHeaders = new TextBuilder();
            TextBuilder savedHeaders = new TextBuilder();
            TextBuilder rangeValue = new TextBuilder();
            try
            {
                BuildSelectedResourceUrl("content", "", url);
                EnableDownload(true);
                savedHeaders.Set(this.GetOtherHeaders());
                if (startByte > 0L || byteRange.Length() > 0)
                {
                    rangeHeaders.Set(this.GetOtherHeaders());
                    if (rangeHeaders.Length() > 0 && !rangeHeaders.EndsWith("\r\n"))
                    {
                        rangeHeaders.Append("\r\n");
                    }
                    GetRangeHeader(rangeValue);
                    rangeHeaders.Append("Range: ");
                    rangeHeaders.AppendBytes(rangeValue.ToBytes());
                    rangeHeaders.Append("\r\n");
                    SetOtherHeaders(rangeHeaders.GetString());
                }
                PrepareDownload(true, size);
                SendRequest(url.GetString(), MethodGet, "", false);
            }
            finally
            {
                // Headers are restored and download mode ends whether or not the request
                // succeeded; the body is stored into resourceData only on success.
                SetOtherHeaders(savedHeaders.GetString());
                FinishDownload();
            }
            StoreResponse(resourceData, true);
        }
        /// <summary>
        /// Maps the quota state text, ignoring case: normal 0, nearing 1, critical 2, anything else
        /// 3.
        /// </summary>
        private int ParseQuotaState(string state)
        {
            if (CompareIgnoreCase(state, "normal") == 0) return 0;
            if (CompareIgnoreCase(state, "nearing") == 0) return 1;
            if (CompareIgnoreCase(state, "critical") == 0) return 2;
            return 3;
        }
        /// <summary>
        /// Maps personal to 0, business to 1 and any other text to 2, ignoring case.
        /// </summary>
        private int ParseDriveType(string driveType)
        {
            if (CompareIgnoreCase(driveType, "personal") == 0) return 0;
            if (CompareIgnoreCase(driveType, "business") == 0) return 1;
            return 2;
        }
        /// <summary>
        /// Searches resources in order. On each entry the id is checked when one was given, then
        /// the path when one was given, both ignoring case. Returns null when nothing matches or
        /// the list is empty.
        /// </summary>
        private Request FindResource(string id, string path)
        {
            bool byId = SafeLength(id) > 0;
            for (int i = 0; i < resources.Count(); i++)
            {
                Request resource = (Request)resources.Get(i);
                if (byId && CompareIgnoreCase(id, resource.GetId()) == 0) return resource;
                if (SafeLength(path) > 0 && CompareIgnoreCase(path, resource.GetPath()) == 0) return resource;
            }
            return null;
        }
        /// <summary>
        /// GETs item metadata for the given id or path plus relative path and parses it into
        /// resource.
        /// </summary>
        protected internal void FetchResource(string id, string path, string relative, Request resource)
        {
            TextBuilder url = new TextBuilder();
            BuildItemUrl("", id, path, relative, "", url);
            Execute(url.GetString(), MethodGet, "");
            ParseResource("/json", resource);
        }
        /// <summary>
        /// With SiteId, that site's child sites are listed; otherwise a site search with an empty
        /// term is run. Only ids are selected.
        /// </summary>
        private void ListSubSites(TextBuilder result)
        {
            TextBuilder url = new TextBuilder();
            StringList ids = new StringList();
            url.Set("/sites");
            if (siteId.Length() > 0)
            {
                url.AppendFormat("/%s/sites", new object[] { siteId.GetString() });
            }
            else
            {
                AddQueryParam("search", "");
            }
            AddQueryParam("$select", "id");
            Execute(url.GetString(), MethodGet, "");
            base.SetPath("/json/value");
            int count = GetChildCount();
            // Pages are followed through @odata.nextLink as absolute URLs until a page has no next
            // link or no entries; JSON array positions start at 1.
            while (count > 0)
            {
                for (int i = 1; i <= count; i++)
                {
                    WriteIndexedPath("/json/value", i, "/id");
                    ids.Add(base.GetText());
                }
                if (TryGetValue("/json/@odata.nextLink", url))
                {
                    isAbsoluteUrl = skipQueryParams = true;
                    Execute(url.GetString(), MethodGet, "");
                    count = GetChildCount();
                }
                else count = 0;
            }
            // Ids are joined with semicolons, so two sites give idA;idB.
            Join(ids, ";", result);
        }
        private void ListUserGroups(TextBuilder result)
        {
            TextBuilder url = new TextBuilder();
            StringList ids = new StringList();
            url.Set("/me/memberOf");
            AddQueryParam("$select", "id");
            Execute(url.GetString(), MethodGet, "");
            base.SetPath("/json/value");
            int count = GetChildCount();
            while (count > 0)
            {
                for (int i = 1; i <= count; i++)
                {
                    WriteIndexedPath("/json/value", i, "/@odata.type");
                    if (CompareIgnoreCase("#microsoft.graph.group", base.GetText()) == 0)
                    {
                        WriteIndexedPath("/json/value", i, "/id");
                        ids.Add(base.GetText());
                    }
                }
                if (TryGetValue("/json/@odata.nextLink", url))
                {
                    isAbsoluteUrl = skipQueryParams = true;
                    Execute(url.GetString(), MethodGet, "");
                    count = GetChildCount();
                }
                else count = 0;
            }
            Join(ids, ";", result);
        }
        /// <summary>
        /// Shared by ListChanges (0), ListResources (1) and Search (2). A stored marker for the
        /// type is followed as an absolute URL with its own query. Otherwise a first-page URL is
        /// built and $top may be added.
        /// </summary>
        private void ListItems(int listType, string query)
        {
            TextBuilder url = new TextBuilder();
            bool usingMarker = true;
            switch (listType)
            {
            case 0:
                // The latest marker becomes a token=latest query parameter and is then cleared, so
                // the request falls through to the delta link or the built delta URL.
                if (changesMarker.MatchesIgnoreCase("latest"))
                {
                    AddQueryParam("token", "latest");
                    changesMarker.Clear();
                }
                if (changesMarker.Length() > 0)
                {
                    url.Set(changesMarker.GetString());
                }
                else if (deltaLink.Length() > 0)
                {
                    url.Set(deltaLink.GetString());
                }
                else
                {
                    // Changes start from the drive root's delta action, whatever item is selected.
                    BuildResourceUrl("delta", "", "", url);
                    usingMarker = false;
                }
                break;
            case 1:
                if (resourceMarker.Length() > 0)
                {
                    url.Set(resourceMarker.GetString());
                }
                else
                {
                    BuildSelectedResourceUrl("children", "", url);
                    usingMarker = false;
                }
                break;
            case 2:
                if (searchMarker.Length() > 0)
                {
                    url.Set(searchMarker.GetString());
                }
                else
                {
                    BuildSelectedResourceUrl("search", "", url);
                    // The query is URL-encoded inside the function-call form; Search("report") on
                    // the root gives /me/drive/root/search(q='report').
                    url.Append("(q='");
                    url.AppendEncoded(query);
                    url.Append("')");
                    usingMarker = false;
                }
                break;
            }
            if (!usingMarker && maxResults > 0)
            {
                AddQueryParam("$top", maxResults);
            }
            // Marker URLs are complete, so both the endpoint prefix and the query rebuild are
            // skipped.
            isAbsoluteUrl = skipQueryParams = usingMarker;
            Execute(url.GetString(), MethodGet, "");
            // Results accumulate only when AccumulatePages is on, the list type matches the
            // previous call and a marker was followed. A fresh first page always clears the list.
            bool keepResults = AccumulatePages && lastListType == listType;
            keepResults = keepResults ? usingMarker : keepResults;
            if (!keepResults)
            {
                resources.Clear();
            }
            ParseResources();
            switch (listType)
            {
            case 0:
                // A next link means more pages, and a delta link means the last page. Each setter
                // clears the other when its value is non-empty, so at most one of the two stays
                // set.
                SetChangesMarker(IsDefined("/json/@odata.nextLink") ? base.GetText() : "");
                ReplaceHistory(IsDefined("/json/@odata.deltaLink") ? base.GetText() : "");
                break;
            case 1:
                SetResourceMarker(IsDefined("/json/@odata.nextLink") ? base.GetText() : "");
                break;
            default:
                SetSearchMarker(IsDefined("/json/@odata.nextLink") ? base.GetText() : "");
                break;
            }
            // Recorded after parsing so the next call can tell whether it continues the same
            // listing.
            lastListType = listType;
        }
        /// <summary>
        /// Each entry of /json/value is parsed into a new DriveInfo, appended to drives and fired
        /// as a DriveList event. Paths use 1-based indices such as /json/value/[1].
        /// </summary>
        private void ParseDrives()
        {
            TextBuilder path = new TextBuilder();
            base.SetPath("/json/value");
            for (int count = GetChildCount(), i = 1; i <= count; i++)
            {
                DriveInfo drive = new DriveInfo();
                path.SetFormat("/json/value/[%d]", new object[] { i });
                ParseDrive(path.GetString(), drive);
                drives.Add(drive);
                FireDriveList(drive.GetId(), drive.GetName(), drive.GetDescription(), drive.GetDriveType(), drive.GetOwnerId(), drive.GetOwnerName());
            }
        }
        /// <summary>
        /// Each field is copied only when present. Group owner values are read after user owner
        /// values, so a group owner wins when both exist.
        /// </summary>
        private void ParseDrive(string path, DriveInfo drive)
        {
            if (IsDefinedPair(path, "/quota/deleted"))
            {
                drive.SetQuotaDeleted(GetLongValue());
            }
            if (IsDefinedPair(path, "/description"))
            {
                drive.SetDescription(base.GetText());
            }
            if (IsDefinedPair(path, "/id"))
            {
                drive.SetId(base.GetText());
            }
            if (IsDefinedPair(path, "/name"))
            {
                drive.SetName(base.GetText());
            }
            if (IsDefinedPair(path, "/owner/user/id"))
            {
                drive.SetOwnerId(base.GetText());
            }
            if (IsDefinedPair(path, "/owner/user/displayName"))
            {
                drive.SetOwnerName(base.GetText());
            }
            if (IsDefinedPair(path, "/owner/group/id"))
            {
                drive.SetOwnerId(base.GetText());
            }
            if (IsDefinedPair(path, "/owner/group/displayName"))
            {
                drive.SetOwnerName(base.GetText());
            }
            if (IsDefinedPair(path, "/quota/remaining"))
            {
                drive.SetQuotaRemaining(GetLongValue());
            }
            if (IsDefinedPair(path, "/quota/state"))
            {
                drive.SetQuotaState(ParseQuotaState(base.GetText()));
            }
            if (IsDefinedPair(path, "/quota/total"))
            {
                drive.SetQuotaTotal(GetLongValue());
            }
            if (IsDefinedPair(path, "/driveType"))
            {
                drive.SetDriveType(ParseDriveType(base.GetText()));
            }
            if (IsDefinedPair(path, "/quota/used"))
            {
                drive.SetQuotaUsed(GetLongValue());
            }
        }
        /// <summary>
        /// Each entry of /json/value becomes a new Request that is appended to resources and fired
        /// as a ResourceList event.
        /// </summary>
        private void ParseResources()
        {
            TextBuilder path = new TextBuilder();
            base.SetPath("/json/value");
            for (int count = GetChildCount(), i = 1; i <= count; i++)
            {
                Request resource = new Request();
                path.SetFormat("/json/value/[%d]", new object[] { i });
                ParseResource(path.GetString(), resource);
                resources.Add(resource);
                FireResourceList(resource.GetId(), resource.GetName(), resource.GetPath(), resource.GetDescription(), resource.GetResourceType(), resource.GetModifiedTime(), resource.GetMimeType(), resource.GetSize(), resource.GetETag(), resource.IsDeleted());
            }
        }

        /// <summary>
        /// Copies the item's fields when they are present. deleted and resource type are always
        /// set: type 0 when a file facet exists, 1 otherwise.
        /// </summary>
        private void ParseResource(string path, Request resource)
        {
            TextBuilder parentPath = new TextBuilder();
            if (IsDefinedPair(path, "/folder/childCount"))
            {
                resource.SetChildCount(GetIntValue());
            }
            if (IsDefinedPair(path, "/fileSystemInfo/createdDateTime"))
            {
                resource.SetClientCreatedTime(base.GetText());
            }
            if (IsDefinedPair(path, "/fileSystemInfo/lastModifiedDateTime"))
            {
                resource.SetClientModifiedTime(base.GetText());
            }
            if (IsDefinedPair(path, "/file/hashes/crc32Hash"))
            {
                resource.SetCrc32Hash(base.GetText());
            }
            if (IsDefinedPair(path, "/createdDateTime"))
            {
                resource.SetCreatedTime(base.GetText());
            }
            resource.SetDeleted(IsDefinedPair(path, "/deleted"));
            if (IsDefinedPair(path, "/description"))
            {
                resource.SetDescription(base.GetText());
            }
            if (IsDefinedPair(path, "/parentReference/driveId"))
            {
                resource.SetDriveId(base.GetText());
            }
            if (IsDefinedPair(path, "/eTag"))
            {
                resource.SetETag(base.GetText());
            }
            if (IsDefinedPair(path, "/id"))
            {
                resource.SetId(base.GetText());
            }
            if (IsDefinedPair(path, "/file/mimeType"))
            {
                resource.SetMimeType(base.GetText());
            }
            if (IsDefinedPair(path, "/lastModifiedDateTime"))
            {
                resource.SetModifiedTime(base.GetText());
            }
            if (IsDefinedPair(path, "/name"))
            {
                resource.SetName(base.GetText());
            }
            if (IsDefinedPair(path, "/parentReference/id"))
            {
                resource.SetParentId(base.GetText());
            }
            // The path is reset first, so an item without parentReference/path ends up with an
            // empty path.
            resource.SetPath("");
            if (IsDefinedPair(path, "/parentReference/path"))
            {
                parentPath.Set(base.GetText());
                // The text after the first colon becomes the parent path. /drive/root:/Docs gives
                // /Docs, and for name a.txt the item path /Docs/a.txt.
                resource.SetParentPath(parentPath.SubstringFrom(parentPath.IndexOf(':') + 1));
                if (parentPath.Length() > 0)
                {
                    parentPath.SetFormat("%s/%s", new object[] { resource.GetParentPath(), resource.GetName() });
                    resource.SetPath(parentPath.GetString());
                }
            }
            if (IsDefinedPair(path, "/file/hashes/quickXorHash"))
            {
                resource.SetQuickXorHash(base.GetText());
            }
            if (IsDefinedPair(path, "/file/hashes/sha1Hash"))
            {
                resource.SetSha1Hash(base.GetText());
            }
            if (IsDefinedPair(path, "/size"))
            {
                resource.SetSize(GetLongValue());
            }
            resource.SetResourceType(IsDefinedPair(path, "/file") ? 0 : 1);
            if (IsDefinedPair(path, "/webUrl"))
            {
                resource.SetWebUrl(base.GetText());
            }
            // Algorithms are tried from 2 down to 0, and the first one with a non-empty hash stays
            // selected; if none has a hash, algorithm 0 is left set.
            for (int algorithm = 2; algorithm >= 0; algorithm--)
            {
                resource.SetHashAlgorithm(algorithm);
                if (SafeLength(resource.GetHash()) > 0) return;
            }
        }
        /// <summary>
        /// Reads the session expiry and the start of the first expected range into startByte, so
        /// 26- or 26-99 gives 26. A range with no dash after its first character throws 600.
        /// </summary>
        private void ParseUploadProgress()
        {
            TextBuilder expectedRange = new TextBuilder();
            jsonWriter.SelectPath("/json/expirationDateTime");
            uploadExpDate.Set(jsonWriter.GetValue());
            jsonWriter.SelectPath("/json/nextExpectedRanges/[1]");
            expectedRange.Set(jsonWriter.GetValue());
            int dash = expectedRange.IndexOf('-');
            if (dash > 0)
            {
                expectedRange.KeepRange(0, dash);
                startByte = expectedRange.ParseLong();
            }
            else throw new ProviderException(600, "Could not parse upload response.");
        }
        private void UpdateConflictBehavior()
        {
            // Rename wins when RenameIfExists is set, then replace when overwrite is on, otherwise
            // fail.
            conflictBehavior.Set(renameIfExists ? "rename" : overwrite ? "replace" : "fail");
        }
        /// <summary>
        /// POSTs an item description to createUploadSession. The returned uploadUrl goes into
        /// resumeUrl and expirationDateTime into uploadExpDate; if either is missing, error 600 is
        /// thrown.
        /// </summary>
        private void CreateUploadSession(Request resource, bool isNew)
        {
            TextBuilder url = new TextBuilder();
            TextBuilder requestHeaders = new TextBuilder();
            TextBuilder savedHeaders = new TextBuilder();
            savedHeaders.Set(this.GetOtherHeaders());
            requestHeaders.Set(this.GetOtherHeaders());
            if (requestHeaders.Length() > 0 && !requestHeaders.EndsWith("\r\n"))
            {
                requestHeaders.Append("\r\n");
            }
            // An existing item is guarded by If-Match on its ETag, so the upload applies only to
            // the version that was read.
            if (!isNew && SafeLength(resource.GetETag()) > 0)
            {
                requestHeaders.AppendFormat("If-Match: %s\r\n", new object[] { resource.GetETag() });
            }
            // A new file is addressed by the selected item plus its name; an existing one by the
            // path from its metadata.
            if (isNew)
            {
                BuildSelectedResourceUrl("createUploadSession", resource.GetName(), url);
            }
            else
            {
                BuildResourceUrl("createUploadSession", "", resource.GetPath(), url);
            }
            UpdateConflictBehavior();
            SetupWriter();
            resultWriter.StartObject();
            resultWriter.WriteName("item");
            resultWriter.StartObject();
            // Existing items always use replace; new ones use the computed conflict behavior.
            resultWriter.WriteProperty("@microsoft.graph.conflictBehavior", isNew ? conflictBehavior.GetString() : "replace", JsonString);
            if (isNew)
            {
                resultWriter.WriteProperty("name", resource.GetName(), JsonString);
                if (clientCreatedTime.Length() > 0 || clientModifiedTime.Length() > 0)
                {
                    resultWriter.WriteName("fileSystemInfo");
                    resultWriter.StartObject();
                    WriteValue("createdDateTime", clientCreatedTime.GetString(), JsonString);
                    WriteValue("lastModifiedDateTime", clientModifiedTime.GetString(), JsonString);
                    resultWriter.EndObject();
                }
            }
            resultWriter.EndObject();
            resultWriter.EndObject();
            try
            {
                SetOtherHeaders(requestHeaders.GetString());
                Execute(url.GetString(), MethodPost, resultWriter.GetJson());
            }
            finally
            {
                SetOtherHeaders(savedHeaders.GetString());
            }
            if (!(TryGetValue("/json/expirationDateTime", uploadExpDate) && TryGetValue("/json/uploadUrl", resumeUrl))) throw new ProviderException(600, "Failed to create upload session.");
        }
        /// <summary>
        /// Only the literal root, ignoring case, is looked up. A GET with $select=id on the current
        /// drive's root puts the real id in its place; any other value is left as it is.
        /// </summary>
        private void ResolveRootId(TextBuilder id)
        {
            if (!id.MatchesIgnoreCase("root")) return;
            TextBuilder url = new TextBuilder();
            BuildDrivePath(url);
            url.Append("/root");
            AddQueryParam("$select", "id");
            Execute(url.GetString(), MethodGet, "");
            base.SetPath("/json/id");
            id.Set(base.GetText());
        }

        /// <summary>
        /// Sends nothing for a folder or for an existing file with no data. An empty new file gets
        /// a single zero-length PUT. Anything else goes through an upload session, sent whole or in
        /// fragments.
        /// </summary>
        private void Upload(Request resource, bool isNew)
        {
            // Resuming needs the earlier session URL; startByte above 0 without one throws 609
            // before anything is prepared.
            if (resumableUpload && startByte > 0L && resumeUrl.Length() == 0) throw new ProviderException(609, "ResumeURL must be set before attempting to resume an upload.");
            PrepareUpload();
            TextBuilder tempFile = new TextBuilder();
            bool usedTempFile = false;
            long size = GetUploadSize(resourceData);
            if (!(resource.GetResourceType() == 0 && (size != 0L || isNew))) return;
            // Encryption writes the data to a temporary file, and the encrypted file size replaces
            // the plain size from here on.
            if ((size > 0L || uploadStream != null) && ShouldEncrypt())
            {
                CreateTempFilePath(tempFile);
                EncryptToFile(tempFile.GetString(), true, resourceData, uploadStream);
                usedTempFile = true;
                size = GetFileSize(tempFile.GetString());
            }
            TextBuilder savedContentType = new TextBuilder();
            TextBuilder savedHeaders = new TextBuilder();
            int savedMode = GetRequestMode();
            try
            {
                savedContentType.Set(GetContentType());
                savedHeaders.Set(this.GetOtherHeaders());
                ResetTransferState();
                // inUploadSequence stops SendData from resetting transfer state between the
                // requests of one upload.
                inUploadSequence = true;
                // An empty file skips the session. It is created by one PUT to the content action
                // with the conflict behavior as a query parameter and Content-Length 0.
                if (size == 0L)
                {
                    TextBuilder url = new TextBuilder();
                    BuildSelectedResourceUrl("content", resource.GetName(), url);
                    UpdateConflictBehavior();
                    AddQueryParam("@microsoft.graph.conflictBehavior", conflictBehavior.GetString());
                    SetContentType("application/octet-stream");
                    try
                    {
                        SetContentLength(0L);
                        Execute(url.GetString(), MethodPut, "");
                    }
                    finally
                    {
                        ClearContentLength();
                    }
                }
                else
                {
                    // A resumed upload reuses its existing session; otherwise a new session is
                    // created.
                    if (!(resumableUpload && startByte > 0L))
                    {
                        CreateUploadSession(resource, isNew);
                    }
                    SetContentType("application/octet-stream");
                    if (resumableUpload)
                    {
                        // Request mode 0 is used for fragmented sending and restored in the
                        // finally block.
                        SetRequestMode(0);
                        UploadInFragments(size, resourceData, tempFile.GetString());
                    }
                    else
                    {
                        UploadWhole(size, tempFile.GetString());
                    }
                }
            }
            finally
            {
                // Cleanup runs even after a failure: the temporary file is deleted, and content
                // type, headers, request mode and flags are restored.
                if (usedTempFile) DeleteFile(tempFile.GetString());
                SetContentType(savedContentType.GetString());
                SetOtherHeaders(savedHeaders.GetString());
                SetRequestMode(savedMode);
                inUploadSequence = false;
                ResetRequestFlags();
            }
        }
        private void RequireSelectedResource()
        {
            // Every operation on the selected item needs RemoteId or RemotePath; with neither,
            // error 604 is thrown.
            if (remoteId.Length() == 0 && remotePath.Length() == 0) throw new ProviderException(604, "A resource must be selected using RemoteId or RemotePath before attempting this operation.");
        }

        /// <summary>
        /// Sends a PATCH built from the resource: name, description, parent, and client times when
        /// set. The parent is given by id (with root resolved) or else by path. If-Match carries
        /// the ETag, and afterwards the client times are copied into the resource.
        /// </summary>
        private void PatchResource(Request resource)
        {
            TextBuilder url = new TextBuilder();
            TextBuilder requestHeaders = new TextBuilder();
            TextBuilder savedHeaders = new TextBuilder();
            TextBuilder parent = new TextBuilder();
            savedHeaders.Set(this.GetOtherHeaders());
            requestHeaders.Set(this.GetOtherHeaders());
            if (requestHeaders.Length() > 0 && !requestHeaders.EndsWith("\r\n"))
            {
                requestHeaders.Append("\r\n");
            }
            if (SafeLength(resource.GetETag()) > 0)
            {
                requestHeaders.AppendFormat("If-Match: %s\r\n", new object[] { resource.GetETag() });
            }
            BuildResourceUrl("", resource.GetId(), resource.GetPath(), url);
            UpdateConflictBehavior();
            SetupWriter();
            resultWriter.StartObject();
            resultWriter.WriteProperty("@microsoft.graph.conflictBehavior", conflictBehavior.GetString(), JsonString);
            resultWriter.WriteProperty("name", resource.GetName(), JsonString);
            WriteValue("description", resource.GetDescription(), JsonString);
            parent.Set(resource.GetParentId());
            ResolveRootId(parent);
            if (parent.Length() > 0)
            {
                resultWriter.WriteName("parentReference");
                resultWriter.StartObject();
                resultWriter.WriteProperty("id", parent.GetString(), JsonString);
                resultWriter.EndObject();
            }
            else if (SafeLength(resource.GetParentPath()) > 0)
            {
                // A parent path such as /Docs is sent as /drive/root:/Docs.
                parent.Set("/drive/root:");
                parent.Append(resource.GetParentPath());
                resultWriter.WriteName("parentReference");
                resultWriter.StartObject();
                resultWriter.WriteProperty("path", parent.GetString(), JsonString);
                resultWriter.EndObject();
            }
            if (clientCreatedTime.Length() > 0 || clientModifiedTime.Length() > 0)
            {
                resultWriter.WriteName("fileSystemInfo");
                resultWriter.StartObject();
                WriteValue("createdDateTime", clientCreatedTime.GetString(), JsonString);
                WriteValue("lastModifiedDateTime", clientModifiedTime.GetString(), JsonString);
                resultWriter.EndObject();
            }
            resultWriter.EndObject();
            try
            {
                SetOtherHeaders(requestHeaders.GetString());
                Execute(url.GetString(), MethodPatch, resultWriter.GetJson());
            }
            finally
            {
                SetOtherHeaders(savedHeaders.GetString());
            }
            if (clientCreatedTime.Length() > 0)
            {
                resource.SetClientCreatedTime(clientCreatedTime.GetString());
            }
            if (clientModifiedTime.Length() > 0)
            {
                resource.SetClientModifiedTime(clientModifiedTime.GetString());
            }
        }
        private void UploadWhole(long size, string tempFile)
        {
            // Sends all content in one PUT with a Content-Range covering every byte, so size 10
            // gives bytes 0-9/10. That header replaces the other headers, which Upload restores
            // afterwards.
            SetContentRangeHeader(0L, size - 1L, size);
            bool fromMemory = UseMemoryData(tempFile);
            // In-memory sending with no bytes returns without making a request.
            if (fromMemory && resourceData.Length() == 0) return;
            try
            {
                SetContentLength(size);
                urlIsEncoded = isAbsoluteUrl = omitAuthorization = true;
                if (fromMemory)
                {
                    SendData(resumeUrl.GetString(), MethodPut, resourceData.ToArray(), resourceData.Length(), true);
                }
                else
                {
                    Execute(resumeUrl.GetString(), MethodPut, "");
                }
            }
            finally
            {
                ClearContentLength();
            }
        }
        /// <summary>
        /// Sends one fragment to the session URL with its own Content-Range. With startByte 0, a
        /// 320-byte fragment and a total of 1000, the header reads bytes 0-319/1000.
        /// </summary>
        protected internal override void OnFragmentWritten(ByteBuffer fragment, long totalSize)
        {
            urlIsEncoded = isAbsoluteUrl = omitAuthorization = true;
            SetContentRangeHeader(startByte, startByte + fragment.Length() - 1L, totalSize);
            SendData(resumeUrl.GetString(), MethodPut, fragment.ToArray(), fragment.Length(), true);
            // startByte is set to totalSize; a 202 reply then replaces it with the start of the
            // next expected range through ParseUploadProgress.
            startByte = totalSize;
            TextBuilder status = new TextBuilder();
            status.Set(base.GetStatusLine());
            if (status.Contains("202")) ParseUploadProgress();
        }
        /// <summary>
        /// The other-headers block becomes just this Content-Range line, replacing whatever headers
        /// were there.
        /// </summary>
        private void SetContentRangeHeader(long first, long last, long total)
        {
            TextBuilder header = new TextBuilder();
            header.Append("Content-Range: bytes ");
            header.AppendNumber(first);
            header.AppendChar('-');
            header.AppendNumber(last);
            header.AppendChar('/');
            header.AppendNumber(total);
            header.Append("\r\n");
            SetOtherHeaders(header.GetString());
        }
        /// <summary>
        /// Prefixes the endpoint and /v1.0 unless the URL is absolute. Unless skipQueryParams is
        /// set, it then rebuilds the query from caller parameters, earlier queued ones and the
        /// URL's own pairs.
        /// </summary>
        private void BuildRequestUrl(string path, TextBuilder url)
        {
            HeaderEntry entry;
            if (!isAbsoluteUrl)
            {
                url.Set(endpoint.GetString());
                url.Append("/v1.0");
            }
            url.Append(path);
            url.Normalize();
            if (skipQueryParams) return;
            // Caller parameters are queued before the URL's own pairs are read back.
            for (int i = 0; i < queryParams.Count(); i++)
            {
                entry = (HeaderEntry)queryParams.Get(i);
                AddQueryParam(entry.GetName(), entry.GetValue());
            }
            // Any existing query is cut off and its pairs are queued again, so all parameters pass
            // through the same encoding. A pair starting with = is dropped, and a pair with no =
            // gets an empty value.
            int queryStart = url.IndexOf('?');
            if (queryStart > -1)
            {
                StringList pairs = new StringList();
                Split(url.SubstringFrom(queryStart + 1), "&", pairs);
                url.KeepRange(0, queryStart);
                TextBuilder name = new TextBuilder();
                TextBuilder value = new TextBuilder();
                for (int i = 0; i < pairs.Count(); i++)
                {
                    name.Set(pairs.Get(i));
                    int equals = name.IndexOf('=');
                    if (equals >= 0 && equals < name.Length() - 1)
                    {
                        if (equals <= 0) continue;
                        value.Set(name.SubstringFrom(equals + 1));
                        name.KeepRange(0, equals);
                    }
                    else
                    {
                        value.Clear();
                    }
                    // When the URL is already encoded, names and values are decoded first and
                    // UTF-8 bytes turned back into text, so AppendEncoded below does not encode
                    // them twice.
                    if (urlIsEncoded)
                    {
                        name.Decode();
                        value.Decode();
                        if (Codec.IsUtf8(value.ToBytes()))
                        {
                            value.SetUtf8(value.ToBytes());
                        }
                    }
                    AddQueryParam(name.GetString(), value.GetString());
                }
            }
            // Queued parameters are appended in order, the first after ? and the rest after &; two
            // entries give ?a=1&b=2, with each name and value encoded.
            for (int i = 0; i < pendingQueryParams.Count(); i++)
            {
                entry = (HeaderEntry)pendingQueryParams.Get(i);
                url.AppendChar(i > 0 ? '&' : '?');
                url.AppendEncoded(entry.GetName());
                url.AppendChar('=');
                url.AppendEncoded(entry.GetValue());
            }
        }

        /// <summary>
        /// Common send path: a negative length means the whole array. The URL is built by
        /// BuildRequestUrl, the body is set and the request performed.
        /// </summary>
        protected internal override void SendData(string url, int method, byte[] data, int length, bool flag)
        {
            if (length < 0) length = data.Length;
            TextBuilder requestUrl = new TextBuilder();
            TextBuilder savedAuthorization = new TextBuilder();
            try
            {
                // Session and monitor URLs are sent without the Authorization value, which is put
                // back afterwards when it was non-empty.
                if (omitAuthorization)
                {
                    savedAuthorization.Set(GetAuthorization());
                    SetAuthorization("");
                }
                BuildRequestUrl(url, requestUrl);
                SetUrl(requestUrl.GetString());
                SetRequestBody(data, 0, length);
                PerformRequest(method, flag);
            }
            finally
            {
                if (savedAuthorization.Length() > 0)
                {
                    SetAuthorization(savedAuthorization.GetString());
                }
                // Transfer state is kept during an upload sequence so fragments can continue;
                // otherwise it is reset after each request.
                if (!inUploadSequence) ResetTransferState();
                ClearRequestBody();
                ResetRequestFlags();
            }
        }

        protected internal override void FinishTransfer()
        {
            // Clears all four per-request flags, so the next request is relative, authorized and
            // has its query rebuilt unless it sets them again.
            skipQueryParams = isAbsoluteUrl = omitAuthorization = urlIsEncoded = false;
            base.FinishTransfer();
        }

        /// <summary>
        /// Turns an error response into an exception worded Server Error [code]: message from the
        /// JSON error object, or the raw body when it does not parse. Text containing accessDenied,
        /// unauthenticated or Unauthorized gives 603, anything else 600; it never returns normally.
        /// </summary>
        protected internal override void WriteRequestLog(TextBuilder response)
        {
            TextBuilder message = new TextBuilder();
            SetupJsonWriter();
            try
            {
                jsonWriter.SetInput(response.GetString());
                jsonWriter.Parse();
                message.Set("Server Error");
                if (IsDefined("/json/error/code"))
                {
                    message.AppendFormat(" [%s]: ", new object[] { base.GetText() });
                }
                else
                {
                    message.Append(": ");
                }
                jsonWriter.SelectPath("/json/error/message");
                message.Append(jsonWriter.GetValue());
            }
            catch (System.Exception)
            {
                message.SetBytes(response.ToBytes());
            }
            if (message.Contains("accessDenied") || message.Contains("unauthenticated") || message.Contains("Unauthorized"))
            {
                throw new ProviderException(603, message.GetString());
            }
            throw new ProviderException(600, message.GetString());
        }

        public void FireDriveList(string id, string name, string description, int driveType, string ownerId, string ownerName)
        {
            // With no IOneDrive owner the event is dropped.
            if (events != null)
            {
                events.FireDriveList(id, name, description, driveType, ownerId, ownerName);
            }
        }
        public override void FireFragmentComplete(int fragmentNumber, int fragmentCount, bool[] interrupt)
        {
            // Fragment events go to the owner, which can set interrupt to signal back.
            if (events != null)
            {
                events.FireFragmentComplete(fragmentNumber, fragmentCount, interrupt);
            }
        }
        public void FireResourceList(string id, string name, string path, string description, int resourceType, string modifiedTime, string mimeType, long size, string eTag, bool deleted)
        {
            // Forwards each parsed item to the owner, field by field, in the same order used by
            // ParseResources and GetResourceInfo.
            if (events != null)
            {
                events.FireResourceList(id, name, path, description, resourceType, modifiedTime, mimeType, size, eTag, deleted);
            }
        }
    }
}
