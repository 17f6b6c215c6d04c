using System;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using App.Uploads;

namespace nsoftware.IPWorksCloud
{
    /// <summary>
    /// The storage services the component talks to (code 5 is not a service).
    /// </summary>
    public enum CloudstorageServiceProviders
    {
        /// <summary>Amazon S3.</summary>
        AmazonS3 = 0,
        /// <summary>Box.</summary>
        Box = 1,
        /// <summary>Dropbox.</summary>
        Dropbox = 2,
        /// <summary>Google Drive.</summary>
        GoogleDrive = 3,
        /// <summary>OneDrive.</summary>
        OneDrive = 4,
        /// <summary>Azure Blob storage.</summary>
        AzureBlob = 6,
        /// <summary>Wasabi.</summary>
        Wasabi = 7,
        /// <summary>DigitalOcean Spaces.</summary>
        DigitalOcean = 8,
        /// <summary>Google Cloud Storage.</summary>
        GoogleStorage = 9,
        /// <summary>HDFS over WebHDFS.</summary>
        HDFS = 10,
        /// <summary>Azure Files.</summary>
        AzureFile = 11,
        /// <summary>Backblaze B2.</summary>
        BackblazeB2 = 12,
        /// <summary>IBM Cloud Object Storage.</summary>
        IBM = 13,
        /// <summary>Linode Object Storage.</summary>
        Linode = 14
    }

    /// <summary>
    /// Lists, uploads, downloads, deletes, renames files and makes and removes directories on one
    /// cloud storage service at a time. Each operation runs through the transfer engine; its events
    /// come back as the Cloudstorage*EventArgs events.
    /// </summary>
    public class Cloudstorage : ITransferEvents
    {
        private readonly TransferController tc;

        /// <summary>
        /// A new component with every setting at its default.
        /// </summary>
        public Cloudstorage()
        {
            tc = new TransferController(this, this);
        }

        /// <summary>Fires once for each entry a listing returns.</summary>
        public event EventHandler<CloudstorageDirListEventArgs> OnDirList;
        /// <summary>Fires when a transfer ends.</summary>
        public event EventHandler<CloudstorageEndTransferEventArgs> OnEndTransfer;
        /// <summary>Fires on an error that does not end the operation.</summary>
        public event EventHandler<CloudstorageErrorEventArgs> OnError;
        /// <summary>Fires with log messages.</summary>
        public event EventHandler<CloudstorageLogEventArgs> OnLog;
        /// <summary>Fires with the progress of a transfer.</summary>
        public event EventHandler<CloudstorageProgressEventArgs> OnProgress;
        /// <summary>Fires while the server's certificate is checked; set Accept to trust it.</summary>
        public event EventHandler<CloudstorageSSLServerAuthenticationEventArgs> OnSSLServerAuthentication;
        /// <summary>Fires with the progress of the secure connection.</summary>
        public event EventHandler<CloudstorageSSLStatusEventArgs> OnSSLStatus;
        /// <summary>Fires when a transfer starts.</summary>
        public event EventHandler<CloudstorageStartTransferEventArgs> OnStartTransfer;
        /// <summary>Fires as data is transferred.</summary>
        public event EventHandler<CloudstorageTransferEventArgs> OnTransfer;

        /// <summary>
        /// The account the service is signed into with (keys, account name, user…).
        /// </summary>
        public CloudStorageAccount Account
        {
            get { return new CloudStorageAccount(tc.GetSettings()); }
            set { Run(() => tc.SetSettings(value.Unwrap())); }
        }

        /// <summary>
        /// The OAuth Authorization value for the services that take one.
        /// </summary>
        public string Authorization
        {
            get { return tc.GetLocalPath(); }
            set { Run(() => tc.SetLocalPath(value)); }
        }

        /// <summary>
        /// The entries of the last listing.
        /// </summary>
        public CSDirEntryList DirList
        {
            get { return new CSDirEntryList(tc.GetDirList(), true); }
        }

        /// <summary>
        /// The client-side encryption algorithm (0 = none).
        /// </summary>
        public int EncryptionAlgorithm
        {
            get { return tc.GetEncryptionAlgorithm(); }
            set { Run(() => tc.SetEncryptionAlgorithm(value)); }
        }

        /// <summary>
        /// The password the client-side encryption key is derived from.
        /// </summary>
        public string EncryptionPassword
        {
            get { return tc.GetEncryptionPassword(); }
            set { Run(() => tc.SetEncryptionPassword(value)); }
        }

        /// <summary>
        /// False while an operation runs.
        /// </summary>
        public bool Idle
        {
            get { return tc.IsIdle(); }
        }

        /// <summary>
        /// The local file an upload reads or a download writes.
        /// </summary>
        public string LocalFile
        {
            get { return tc.GetLocalFilePath(); }
            set { Run(() => tc.SetLocalFilePath(value)); }
        }

        /// <summary>
        /// The local address connections are made from.
        /// </summary>
        public string LocalHost
        {
            get { return tc.GetLocalHost(); }
            set { Run(() => tc.SetLocalHost(value)); }
        }

        /// <summary>
        /// Whether an upload or download may replace an existing file.
        /// </summary>
        public bool Overwrite
        {
            get { return tc.GetOverwrite(); }
            set { Run(() => tc.SetOverwrite(value)); }
        }

        /// <summary>
        /// The remote file of an upload, download or rename; a name mask for listings.
        /// </summary>
        public string RemoteFile
        {
            get { return tc.GetRemoteFile(); }
            set { Run(() => tc.SetRemoteFile(value)); }
        }

        /// <summary>
        /// The current remote directory ("/bucket/folder"); setting it changes to that directory.
        /// </summary>
        public string RemotePath
        {
            get { return tc.GetRemoteDirectory(); }
            set { ChangeRemotePath(value); }
        }

        /// <summary>
        /// The storage service.
        /// </summary>
        public CloudstorageServiceProviders ServiceProvider
        {
            get { return (CloudstorageServiceProviders)tc.GetServiceProvider(); }
            set { Run(() => tc.SetServiceProvider((int)value)); }
        }

        /// <summary>
        /// The HTTP proxy host ("" = none).
        /// </summary>
        public string ProxyServer
        {
            get { return tc.GetProxySettings().Server; }
            set { tc.GetProxySettings().Server = value ?? ""; }
        }

        /// <summary>
        /// The HTTP proxy port.
        /// </summary>
        public int ProxyPort
        {
            get { return tc.GetProxySettings().Port; }
            set { tc.GetProxySettings().Port = value; }
        }

        /// <summary>
        /// The HTTP proxy user.
        /// </summary>
        public string ProxyUser
        {
            get { return tc.GetProxySettings().User; }
            set { tc.GetProxySettings().User = value ?? ""; }
        }

        /// <summary>
        /// The HTTP proxy password.
        /// </summary>
        public string ProxyPassword
        {
            get { return tc.GetProxySettings().Password; }
            set { tc.GetProxySettings().Password = value ?? ""; }
        }

        /// <summary>
        /// The firewall (tunnelling proxy) host ("" = none).
        /// </summary>
        public string FirewallHost
        {
            get { return tc.GetFirewallSettings().Host; }
            set { tc.GetFirewallSettings().Host = value ?? ""; }
        }

        /// <summary>
        /// The firewall port.
        /// </summary>
        public int FirewallPort
        {
            get { return tc.GetFirewallSettings().Port; }
            set { tc.GetFirewallSettings().Port = value; }
        }

        /// <summary>
        /// The firewall user.
        /// </summary>
        public string FirewallUser
        {
            get { return tc.GetFirewallSettings().User; }
            set { tc.GetFirewallSettings().User = value ?? ""; }
        }

        /// <summary>
        /// The firewall password.
        /// </summary>
        public string FirewallPassword
        {
            get { return tc.GetFirewallSettings().Password; }
            set { tc.GetFirewallSettings().Password = value ?? ""; }
        }

        /// <summary>
        /// The client certificate sent to servers that ask for one (null = none).
        /// </summary>
        public X509Certificate SSLCert
        {
            get { return tc.GetSslSettings() == null ? null : tc.GetSslSettings().Certificate; }
            set { tc.SetSslSettings(new SslSettings { Certificate = value }); }
        }

        /// <summary>
        /// The server certificate of the last secure connection (null = none).
        /// </summary>
        public X509Certificate SSLServerCert
        {
            get { return tc.GetRemoteInfo() == null ? null : tc.GetRemoteInfo().Certificate; }
        }

        /// <summary>
        /// The byte a download resumes at.
        /// </summary>
        public long StartByte
        {
            get { return tc.GetStartByte(); }
            set { Run(() => tc.SetStartByte(value)); }
        }

        /// <summary>
        /// The HTTP timeout in seconds.
        /// </summary>
        public int Timeout
        {
            get { return tc.GetTimeout(); }
            set { Run(() => tc.SetTimeout(value)); }
        }

        /// <summary>
        /// Gets ("Name") or sets ("Name=Value") a configuration setting; returns the value or "".
        /// </summary>
        public string Config(string configurationString)
        {
            string result = null;
            Run(() => result = tc.Config(configurationString));
            return result;
        }

        /// <summary>
        /// Changes RemotePath: absolute ("/bucket/dir") or relative, with "." and "..".
        /// </summary>
        public void ChangeRemotePath(string remotePath)
        {
            Run(() => tc.ChangeRemoteDirectory(remotePath));
        }

        /// <summary>
        /// Lists RemotePath into DirListEntries and the DirList event.
        /// </summary>
        public void ListDirectory()
        {
            Run(tc.ListDirectory);
        }

        /// <summary>
        /// Uploads LocalFile or the upload stream to RemoteFile.
        /// </summary>
        public void Upload()
        {
            Run(tc.UploadFile);
        }

        /// <summary>
        /// Downloads RemoteFile to LocalFile or the download stream, from StartByte.
        /// </summary>
        public void Download()
        {
            Run(tc.DownloadFile);
        }

        /// <summary>
        /// Deletes a remote file (relative to RemotePath unless it starts with "/").
        /// </summary>
        public void DeleteFile(string fileName)
        {
            Run(() => tc.DeleteFile(fileName));
        }

        /// <summary>
        /// Makes a remote directory (a bucket or container at the top level).
        /// </summary>
        public void MakeDirectory(string directoryName)
        {
            Run(() => tc.MakeDirectory(directoryName));
        }

        /// <summary>
        /// Removes a remote directory (a bucket or container at the top level).
        /// </summary>
        public void RemoveDirectory(string directoryName)
        {
            Run(() => tc.RemoveDirectory(directoryName));
        }

        /// <summary>
        /// Renames RemoteFile within its directory.
        /// </summary>
        public void RenameFile(string newFileName)
        {
            Run(() => tc.RenameFile(newFileName));
        }

        /// <summary>
        /// Interrupts the running operation.
        /// </summary>
        public void Interrupt()
        {
            Run(tc.Cancel);
        }

        /// <summary>
        /// Returns every setting to its default.
        /// </summary>
        public void Reset()
        {
            Run(tc.Reset);
        }

        /// <summary>
        /// Downloads go to this stream instead of LocalFile (null: back to LocalFile).
        /// </summary>
        public void SetDownloadStream(Stream downloadStream)
        {
            Run(() => tc.SetDownloadStream(downloadStream == null ? null : new TransferStream(downloadStream)));
        }

        /// <summary>
        /// Uploads read this stream instead of LocalFile (null: back to LocalFile).
        /// </summary>
        public void SetUploadStream(Stream uploadStream)
        {
            Run(() => tc.SetUploadStream(uploadStream == null ? null : new TransferStream(uploadStream)));
        }

        private static void Run(Action action)
        {
            try
            {
                action();
            }
            catch (ProviderException ex)
            {
                throw new IPWorksCloudException(ex);
            }
        }

        void ITransferEvents.FireDirList(string fileName, bool isDir, long fileSize, string fileTime)
        {
            OnDirList?.Invoke(this, new CloudstorageDirListEventArgs { _FileName = fileName, _IsDir = isDir, _FileSize = fileSize, _FileTime = fileTime });
        }

        void ITransferEvents.FireEndTransfer(int direction)
        {
            OnEndTransfer?.Invoke(this, new CloudstorageEndTransferEventArgs { _Direction = direction });
        }

        void ITransferEvents.FireError(int code, string description)
        {
            OnError?.Invoke(this, new CloudstorageErrorEventArgs { _ErrorCode = code, _Description = description });
        }

        void ITransferEvents.FireLog(int level, string message, string type)
        {
            OnLog?.Invoke(this, new CloudstorageLogEventArgs { _LogLevel = level, _Message = message, _LogType = type });
        }

        void ITransferEvents.FireProgress(int direction, long bytesTransferred, long totalBytes, int percentDone)
        {
            OnProgress?.Invoke(this, new CloudstorageProgressEventArgs { _Direction = direction, _BytesTransferred = bytesTransferred, _TotalBytes = totalBytes, _PercentDone = percentDone });
        }

        void ITransferEvents.FireSSLServerAuthentication(byte[] certEncoded, string certSubject, string certIssuer, string status, bool[] accept)
        {
            CloudstorageSSLServerAuthenticationEventArgs e = new CloudstorageSSLServerAuthenticationEventArgs { _CertEncodedB = certEncoded, _CertSubject = certSubject, _CertIssuer = certIssuer, _Status = status, _Accept = accept[0] };
            OnSSLServerAuthentication?.Invoke(this, e);
            accept[0] = e.Accept;
        }

        void ITransferEvents.FireSSLStatus(string message)
        {
            OnSSLStatus?.Invoke(this, new CloudstorageSSLStatusEventArgs { _Message = message });
        }

        void ITransferEvents.FireStartTransfer(int direction)
        {
            OnStartTransfer?.Invoke(this, new CloudstorageStartTransferEventArgs { _Direction = direction });
        }

        void ITransferEvents.FireTransfer(int direction, long bytesTransferred, int percentDone, byte[] text)
        {
            OnTransfer?.Invoke(this, new CloudstorageTransferEventArgs { _Direction = direction, _BytesTransferred = bytesTransferred, _PercentDone = percentDone, _TextB = text });
        }
    }
}
