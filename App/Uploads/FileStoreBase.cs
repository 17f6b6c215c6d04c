using System;

namespace App.Uploads
{
    /// <summary>
    /// Receives the entries a <see cref="FileStoreBase"/> listing finds.
    /// </summary>
    internal interface IFileStoreListener
    {
        /// <summary>
        /// One share (at account level), directory or file; size and time are 0 and "" where the
        /// listing gives none.
        /// </summary>
        void FireFileList(string name, bool isDirectory, long size, string lastModified);
    }

    /// <summary>
    /// Azure Files REST client (x-ms-version 2019-02-02, SharedKey): the shares of an account and
    /// the directories and files of the selected share. The service URL is
    /// https://{account}.file.core.windows.net unless Config URL names another.
    /// </summary>
    internal class FileStoreBase : ClientBase
    {
        private const string ApiVersion = "2019-02-02";
        private const int MaxRangeSize = 4194304;
        private readonly RequestSigner signer;
        private readonly IFileStoreListener listener;
        private readonly TextBuilder accountName = new TextBuilder();
        private readonly TextBuilder accessKey = new TextBuilder();
        private readonly TextBuilder shareName = new TextBuilder();
        private readonly TextBuilder serviceUrl = new TextBuilder();
        private readonly TextBuilder shareMarker = new TextBuilder();
        private readonly TextBuilder directoryMarker = new TextBuilder();
        private readonly TextBuilder uploadUrl = new TextBuilder();
        private readonly ByteBuffer responseData = new ByteBuffer();

        /// <summary>
        /// A client whose events go to owner (when it is an <see cref="IFileStoreListener"/>).
        /// </summary>
        public FileStoreBase(object owner, object context) : base(owner, context)
        {
            listener = owner as IFileStoreListener;
            signer = new RequestSigner(context);
        }

        /// <summary>
        /// Serves URL and passes every other name on.
        /// </summary>
        protected internal override string GetAttributeValue(ConfigProperty property)
        {
            return property.IsNamed("URL") ? UrlSetting(property, serviceUrl) : base.GetAttributeValue(property);
        }

        /// <summary>
        /// Sets the account access key (base64).
        /// </summary>
        public void SetAccountKey(string key)
        {
            accessKey.Assign(key);
        }

        /// <summary>
        /// Sets the account name.
        /// </summary>
        public void SetStorageAccount(string account)
        {
            accountName.Assign(account);
        }

        /// <summary>
        /// Selects the share the other calls work in.
        /// </summary>
        public void UseShare(string share)
        {
            shareName.Assign(share);
        }

        /// <summary>
        /// The marker of the next page of shares ("" after the last page).
        /// </summary>
        public string GetShareMarker()
        {
            return shareMarker.GetString();
        }

        /// <summary>
        /// The marker of the next page of a directory listing ("" after the last page).
        /// </summary>
        public string GetDirectoryMarker()
        {
            return directoryMarker.GetString();
        }

        /// <summary>
        /// Lists one page of the account's shares, from the share marker on.
        /// </summary>
        public void ListShares()
        {
            SetExtraField("comp", "list");
            SetExtraFieldIfSet("marker", shareMarker.GetString());
            Send(ServiceUrl() + "/", 1, true);
            shareMarker.Clear();
            TryReadValue("/EnumerationResults/NextMarker", shareMarker);
            TextBuilder name = new TextBuilder();
            TextBuilder modified = new TextBuilder();
            for (int i = 1; HasIndexedPath("/EnumerationResults/Shares", i, ""); i++)
            {
                name.Clear();
                modified.Clear();
                TryReadValue("/EnumerationResults/Shares/[" + i + "]/Name", name);
                TryReadValue("/EnumerationResults/Shares/[" + i + "]/Properties/Last-Modified", modified);
                if (listener != null)
                {
                    listener.FireFileList(name.GetString(), true, 0, modified.GetString());
                }
            }
        }

        /// <summary>
        /// Lists one page of a directory of the selected share ("" = its top level), from the
        /// directory marker on.
        /// </summary>
        public void ListShareDirectory(string directory)
        {
            SetExtraField("restype", "directory");
            SetExtraField("comp", "list");
            SetExtraFieldIfSet("marker", directoryMarker.GetString());
            Send(ItemUrl(directory), 1, true);
            directoryMarker.Clear();
            TryReadValue("/EnumerationResults/NextMarker", directoryMarker);
            TextBuilder name = new TextBuilder();
            TextBuilder size = new TextBuilder();
            for (int i = 1; HasIndexedPath("/EnumerationResults/Entries", i, ""); i++)
            {
                bool isDirectory = GetName() == "Directory";
                name.Clear();
                size.Clear();
                TryReadValue("/EnumerationResults/Entries/[" + i + "]/Name", name);
                TryReadValue("/EnumerationResults/Entries/[" + i + "]/Properties/Content-Length", size);
                if (listener != null)
                {
                    listener.FireFileList(name.GetString(), isDirectory, ParseLong(size.GetString()), "");
                }
            }
        }

        /// <summary>
        /// Creates the selected share.
        /// </summary>
        public void CreateShare()
        {
            SetExtraField("restype", "share");
            Send(ItemUrl(""), 5, false);
        }

        /// <summary>
        /// Deletes the selected share with its contents.
        /// </summary>
        public void DeleteShare()
        {
            SetExtraField("restype", "share");
            Send(ItemUrl(""), 6, false);
        }

        /// <summary>
        /// Creates a directory in the selected share (its parent must exist).
        /// </summary>
        public void CreateShareDirectory(string name)
        {
            SetExtraField("restype", "directory");
            SetFileProperties("Directory");
            Send(ItemUrl(name), 5, false);
        }

        /// <summary>
        /// Deletes an empty directory of the selected share.
        /// </summary>
        public void DeleteShareDirectory(string name)
        {
            SetExtraField("restype", "directory");
            Send(ItemUrl(name), 6, false);
        }

        /// <summary>
        /// Deletes a file of the selected share.
        /// </summary>
        public void DeleteShareFile(string name)
        {
            Send(ItemUrl(name), 6, false);
        }

        /// <summary>
        /// Reads a file's properties; throws a ProviderException when it does not exist.
        /// </summary>
        public void GetFileProperties(string name)
        {
            Send(ItemUrl(name), 3, false);
        }

        /// <summary>
        /// Downloads a file to the local file or download stream (or into memory), from StartByte
        /// on, decrypting when encryption is set.
        /// </summary>
        public void DownloadShareFile(string name)
        {
            TextBuilder range = new TextBuilder();
            BuildRangeHeader(range);
            if (range.Length() > 0)
            {
                AddFormField("x-ms-range", range.GetString());
            }
            try
            {
                CheckResumeDownload(true);
                StartDownload(true);
                Send(ItemUrl(name), 1, false);
            }
            finally
            {
                ResetForNewTransfer();
            }
            CompleteDownload(responseData, true);
        }

        /// <summary>
        /// Creates a file from the local file or upload stream (encrypted first when encryption is
        /// set) and writes its content in ranges of at most 4 MiB.
        /// </summary>
        public void UploadShareFile(string name)
        {
            CheckLocalFileReadable();
            ByteBuffer data = new ByteBuffer();
            TextBuilder tempFile = new TextBuilder();
            long size = GetRemainingUploadLength(data);
            try
            {
                if (HasEncryptionInput())
                {
                    LoadTempFileText(tempFile);
                    ProcessEncryption(tempFile.GetString(), true, data, UploadStream);
                    size = GetRemoteFileSize(tempFile.GetString());
                }
                uploadUrl.Assign(ItemUrl(name));
                AddFormField("x-ms-type", "file");
                AddFormField("x-ms-content-length", size.ToString());
                SetFileProperties("None");
                Send(uploadUrl.GetString(), 5, false);
                UploadFragments(size, data, tempFile.GetString());
            }
            finally
            {
                DeleteLocalFile(tempFile.GetString());
            }
        }

        /// <summary>
        /// Writes one fragment at StartByte as Put Range requests and moves StartByte past it.
        /// </summary>
        protected internal override void OnFragmentWritten(ByteBuffer fragment, long total)
        {
            byte[] bytes = fragment.ToArray();
            for (int offset = 0; offset < bytes.Length; offset += MaxRangeSize)
            {
                byte[] range = new byte[Math.Min(MaxRangeSize, bytes.Length - offset)];
                Array.Copy(bytes, offset, range, 0, range.Length);
                SetExtraField("comp", "range");
                AddFormField("x-ms-write", "update");
                AddFormField("x-ms-range", "bytes=" + StartByte + "-" + (StartByte + range.Length - 1));
                SendData(uploadUrl.GetString(), 5, range, range.Length, false);
                StartByte += range.Length;
            }
        }

        /// <summary>
        /// Adds the version, signs with SharedKey (Config URL as given, path-style) and sends.
        /// </summary>
        protected internal override void SendData(string url, int verb, byte[] data, int length, bool last)
        {
            if (length < 0)
            {
                length = data.Length;
            }
            try
            {
                if (accountName.Length() == 0)
                {
                    throw new ProviderException(603, "Account must be set.");
                }
                string requestUrl = WithExtraFields(url);
                AddFormField("x-ms-version", ApiVersion);
                TextBuilder method = new TextBuilder();
                TextBuilder authorization = new TextBuilder();
                GetHttpMethodName(verb, method);
                signer.SetCredentials(accountName.GetString(), accessKey.GetString());
                signer.SetContentLength(length);
                signer.Sign(method.GetString(), requestUrl, ExtraFields, FormFields, authorization);
                TextBuilder headers = new TextBuilder();
                foreach (HeaderEntry header in FormFields)
                {
                    headers.Append(header.GetName() + ": " + header.GetValue() + "\r\n");
                }
                SetOtherHeaders(headers.GetString());
                SetAuthorization(authorization.GetString());
                SetUrl(requestUrl);
                SetRequestBody(data, 0, length);
                SendRequest(verb, last);
            }
            finally
            {
                FinishTransfer();
            }
        }

        /// <summary>
        /// A HEAD error has no body: its x-ms-error-code header names the error.
        /// </summary>
        protected internal override void OnErrorResponse()
        {
            string code = FindHeaderValue("x-ms-error-code");
            if (TextLength(code) > 0)
            {
                throw new ProviderException(code == "AuthenticationFailed" ? 603 : 600, "Server Error [" + code + "]: " + DescribeStatus(GetStatusLine()));
            }
        }

        /// <summary>
        /// Reads the service's XML error body and throws it (603 for an authentication failure).
        /// </summary>
        protected internal override void WriteRequestLog(TextBuilder response)
        {
            TextBuilder message = new TextBuilder();
            try
            {
                WriteResponseLog(response);
                SetPath("/Error/Code");
                message.Assign("Server Error [" + GetText() + "]");
                if (TryMoveTo("/Error/Message"))
                {
                    message.Append(": " + GetText());
                }
            }
            catch (Exception)
            {
                message.Assign(response.GetString());
            }
            throw new ProviderException(message.Contains("AuthenticationFailed") ? 603 : 600, message.GetString());
        }

        private void Send(string url, int verb, bool parse)
        {
            SendData(url, verb, new byte[0], 0, parse);
        }

        /// <summary>
        /// The SMB properties a new file or directory needs from version 2019-02-02 on.
        /// </summary>
        private void SetFileProperties(string attributes)
        {
            AddFormField("x-ms-file-permission", "inherit");
            AddFormField("x-ms-file-attributes", attributes);
            AddFormField("x-ms-file-creation-time", "now");
            AddFormField("x-ms-file-last-write-time", "now");
        }

        private string ServiceUrl()
        {
            return serviceUrl.Length() > 0 ? serviceUrl.GetString() : "https://" + accountName.GetString() + ".file.core.windows.net";
        }

        /// <summary>
        /// The URL of a path in the selected share ("" = the share).
        /// </summary>
        private string ItemUrl(string path)
        {
            if (shareName.Length() == 0)
            {
                throw new ProviderException(604, "RemotePath must be specified.");
            }
            TextBuilder url = new TextBuilder();
            url.Assign(ServiceUrl() + "/");
            url.AppendEncoded(shareName.GetString());
            string trimmed = (path ?? "").Trim('/');
            if (trimmed.Length > 0)
            {
                url.AppendChar('/');
                RequestSigner.AppendEncodedPath(trimmed, url);
            }
            return url.GetString();
        }
    }
}
