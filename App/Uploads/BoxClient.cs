using System;
using System.IO;
using System.Text;

namespace App.Uploads
{
    /// <summary>
    /// Receives the items a <see cref="BoxClient"/> folder listing finds.
    /// </summary>
    internal interface IBoxListener
    {
        /// <summary>
        /// One item of a listed folder.
        /// </summary>
        void FireItemList(string id, string name, bool isFolder, long size, string modifiedAt);
    }

    /// <summary>
    /// Box client (content API 2.0; the caller's Authorization value is sent as given) with the
    /// jobs TransferController runs for provider 1. A path is resolved to an item id folder by
    /// folder from the root folder "0"; names match without regard to case, as Box compares them.
    /// Requests go to https://api.box.com and https://upload.box.com unless Config Endpoint names
    /// one base URL for both.
    /// </summary>
    internal class BoxClient : JsonXPathAdapter
    {
        private const int PageSize = 1000;
        private readonly IBoxListener listener;
        private readonly TextBuilder endpoint = new TextBuilder();
        private readonly ByteBuffer responseData = new ByteBuffer();
        private string requestContentType = "";

        /// <summary>
        /// A client whose events go to owner (when it is an <see cref="IBoxListener"/>).
        /// </summary>
        public BoxClient(object owner, object context) : base(owner, context)
        {
            listener = owner as IBoxListener;
        }

        /// <summary>
        /// Serves Endpoint and passes every other name on.
        /// </summary>
        protected internal override string GetAttributeValue(ConfigProperty property)
        {
            return property.IsNamed("Endpoint") ? UrlSetting(property, endpoint) : base.GetAttributeValue(property);
        }

        /// <summary>
        /// Lists a folder: one event per item.
        /// </summary>
        public void ListFolderItems(string path)
        {
            bool isFolder;
            string id = Find(path, true);
            ListFolder(id, null, out isFolder);
        }

        /// <summary>
        /// Tells whether a file or folder exists at a path.
        /// </summary>
        public bool ItemExists(string path)
        {
            bool isFolder;
            return Resolve(path, out isFolder).Length > 0;
        }

        /// <summary>
        /// Deletes a file.
        /// </summary>
        public void DeleteFileItem(string path)
        {
            Send(ApiUrl("/files/" + Find(path, false)), 6, null);
        }

        /// <summary>
        /// Creates a folder in the folder at parent.
        /// </summary>
        public void CreateFolderIn(string parent, string name)
        {
            Send(ApiUrl("/folders"), 2, Attributes(name, Find(parent, true)));
        }

        /// <summary>
        /// Deletes a folder with its contents.
        /// </summary>
        public void DeleteFolderTree(string path)
        {
            string id = Find(path, true);
            SetExtraField("recursive", "true");
            Send(ApiUrl("/folders/" + id), 6, null);
        }

        /// <summary>
        /// Renames the file or folder at a path within its folder.
        /// </summary>
        public void RenameItem(string path, string newName)
        {
            bool isFolder;
            string id = Resolve(path, out isFolder);
            if (id.Length == 0)
            {
                throw new ProviderException(600, "Item not found: " + path);
            }
            SetupWriter();
            resultWriter.StartObject();
            resultWriter.WriteProperty("name", newName, 2);
            resultWriter.EndObject();
            Send(ApiUrl((isFolder ? "/folders/" : "/files/") + id), 5, resultWriter.GetJson());
        }

        /// <summary>
        /// Downloads a file to the local file or download stream (or into memory), from StartByte
        /// on, decrypting when encryption is set.
        /// </summary>
        public void DownloadItem(string path)
        {
            string url = ApiUrl("/files/" + Find(path, false) + "/content");
            TextBuilder range = new TextBuilder();
            BuildRangeHeader(range);
            try
            {
                if (range.Length() > 0)
                {
                    SetOtherHeaders("Range: " + range.GetString() + "\r\n");
                }
                // Box answers with a redirect to the file's download URL.
                SetFollowRedirects(1);
                CheckResumeDownload(true);
                StartDownload(true);
                SendText(url, 1, "", false);
            }
            finally
            {
                SetOtherHeaders("");
                SetFollowRedirects(0);
                ResetForNewTransfer();
            }
            CompleteDownload(responseData, true);
        }

        /// <summary>
        /// Uploads the local file or upload stream as a new version of the file at a path.
        /// </summary>
        public void UploadNewVersion(string path)
        {
            Upload(UploadUrl("/files/" + Find(path, false) + "/content"), "{}", Path.GetFileName(path));
        }

        /// <summary>
        /// Uploads the local file or upload stream as a new file in the folder at parent.
        /// </summary>
        public void UploadNewFile(string parent, string name)
        {
            Upload(UploadUrl("/files/content"), Attributes(name, Find(parent, true)), name);
        }

        /// <summary>
        /// Sends as it is given; the body's Content-Type applies to this request only.
        /// </summary>
        protected internal override void SendData(string url, int verb, byte[] data, int length, bool last)
        {
            if (length < 0)
            {
                length = data.Length;
            }
            try
            {
                SetContentType(requestContentType);
                SetUrl(WithExtraFields(url));
                SetRequestBody(data, 0, length);
                SendRequest(verb, last);
            }
            finally
            {
                SetContentType("");
                requestContentType = "";
                FinishTransfer();
            }
        }

        /// <summary>
        /// Reads Box's JSON error object and throws it (603 when the token is refused).
        /// </summary>
        protected internal override void WriteRequestLog(TextBuilder response)
        {
            TextBuilder message = new TextBuilder();
            TextBuilder code = new TextBuilder();
            TextBuilder text = new TextBuilder();
            try
            {
                WriteResponseLog(response);
                TryGetValue("/json/code", code);
                TryGetValue("/json/message", text);
                message.Assign("Server Error [" + code.GetString() + "]: " + text.GetString());
            }
            catch (Exception)
            {
                message.Assign(response.GetString());
            }
            throw new ProviderException(code.EqualsText("unauthorized") ? 603 : 600, message.GetString());
        }

        private void Send(string url, int verb, string json)
        {
            requestContentType = json == null ? "" : "application/json";
            SendText(url, verb, json ?? "", true);
        }

        /// <summary>
        /// Posts the content as multipart/form-data: the attributes part, then the file part.
        /// </summary>
        private void Upload(string url, string attributes, string fileName)
        {
            byte[] content = ReadUploadData();
            string boundary = "----BoxUpload" + Guid.NewGuid().ToString("N");
            MemoryStream body = new MemoryStream();
            Write(body, "--" + boundary + "\r\nContent-Disposition: form-data; name=\"attributes\"\r\n\r\n" + attributes + "\r\n");
            Write(body, "--" + boundary + "\r\nContent-Disposition: form-data; name=\"file\"; filename=\"" + fileName.Replace("\"", "") + "\"\r\nContent-Type: application/octet-stream\r\n\r\n");
            body.Write(content, 0, content.Length);
            Write(body, "\r\n--" + boundary + "--\r\n");
            requestContentType = "multipart/form-data; boundary=" + boundary;
            SendData(url, 2, body.ToArray(), (int)body.Length, true);
        }

        /// <summary>
        /// The bytes to upload: the local file or the rest of the upload stream, encrypted first
        /// when encryption is set.
        /// </summary>
        private byte[] ReadUploadData()
        {
            CheckLocalFileReadable();
            TextBuilder tempFile = new TextBuilder();
            string source = GetLocalFilePath();
            try
            {
                if (HasEncryptionInput())
                {
                    LoadTempFileText(tempFile);
                    ProcessEncryption(tempFile.GetString(), true, new ByteBuffer(), UploadStream);
                    source = tempFile.GetString();
                }
                if (TextLength(source) > 0)
                {
                    return File.ReadAllBytes(source);
                }
                MemoryStream copy = new MemoryStream();
                UploadStream.inner.CopyTo(copy);
                return copy.ToArray();
            }
            catch (IOException e)
            {
                throw new ProviderException(611, "Cannot read the upload data: " + e.Message);
            }
            finally
            {
                DeleteLocalFile(tempFile.GetString());
            }
        }

        private static void Write(MemoryStream body, string text)
        {
            byte[] bytes = Encoding.UTF8.GetBytes(text);
            body.Write(bytes, 0, bytes.Length);
        }

        /// <summary>
        /// {"name": name, "parent": {"id": parentId}}.
        /// </summary>
        private string Attributes(string name, string parentId)
        {
            SetupWriter();
            resultWriter.StartObject();
            resultWriter.WriteProperty("name", name, 2);
            resultWriter.WriteName("parent");
            resultWriter.StartObject();
            resultWriter.WriteProperty("id", parentId, 2);
            resultWriter.EndObject();
            resultWriter.EndObject();
            return resultWriter.GetJson();
        }

        /// <summary>
        /// The id of the item at a path, which must exist and be a folder (or a file).
        /// </summary>
        private string Find(string path, bool folder)
        {
            bool isFolder;
            string id = Resolve(path, out isFolder);
            if (id.Length == 0 || isFolder != folder)
            {
                throw new ProviderException(600, (folder ? "Folder" : "File") + " not found: " + path);
            }
            return id;
        }

        /// <summary>
        /// The id of the item at a path ("" when there is none); the root is folder "0".
        /// </summary>
        private string Resolve(string path, out bool isFolder)
        {
            string id = "0";
            isFolder = true;
            foreach (string name in (path ?? "").Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
            {
                if (!isFolder)
                {
                    return "";
                }
                id = ListFolder(id, name, out isFolder);
                if (id.Length == 0)
                {
                    return "";
                }
            }
            return id;
        }

        /// <summary>
        /// Reads a folder's items page by page. With a name, returns the id of the item so named
        /// ("" when absent); without one, raises an event per item and returns "".
        /// </summary>
        private string ListFolder(string folderId, string name, out bool isFolder)
        {
            isFolder = false;
            TextBuilder id = new TextBuilder();
            TextBuilder itemName = new TextBuilder();
            TextBuilder type = new TextBuilder();
            TextBuilder size = new TextBuilder();
            TextBuilder modified = new TextBuilder();
            int offset = 0;
            int total;
            int count;
            do
            {
                SetExtraField("fields", "name,size,modified_at");
                SetExtraField("limit", PageSize);
                SetExtraField("offset", offset);
                Send(ApiUrl("/folders/" + folderId + "/items"), 1, null);
                TryGetValue("/json/total_count", size);
                total = ParseInt(size.GetString());
                SetPath("/json/entries");
                count = GetChildCount();
                for (int i = 1; i <= count; i++)
                {
                    string item = "/json/entries/[" + i + "]";
                    TryGetValue(item + "/id", id);
                    TryGetValue(item + "/name", itemName);
                    TryGetValue(item + "/type", type);
                    if (name != null)
                    {
                        if (CompareIgnoreCase(itemName.GetString(), name) == 0)
                        {
                            isFolder = type.EqualsText("folder");
                            return id.GetString();
                        }
                        continue;
                    }
                    size.Clear();
                    modified.Clear();
                    TryGetValue(item + "/size", size);
                    TryGetValue(item + "/modified_at", modified);
                    if (listener != null)
                    {
                        listener.FireItemList(id.GetString(), itemName.GetString(), type.EqualsText("folder"), ParseLong(size.GetString()), modified.GetString());
                    }
                }
                offset += count;
            }
            while (count > 0 && offset < total);
            return "";
        }

        private string ApiUrl(string route)
        {
            return (endpoint.Length() > 0 ? endpoint.GetString() : "https://api.box.com") + "/2.0" + route;
        }

        private string UploadUrl(string route)
        {
            return (endpoint.Length() > 0 ? endpoint.GetString() : "https://upload.box.com") + "/api/2.0" + route;
        }
    }
}
