using System;
using System.ComponentModel;
using App.Uploads;

namespace App.Uploads
{
    /// <summary>
    /// Design-time helper of the public value types: the property names to show and whether the
    /// object is worth serializing.
    /// </summary>
    public interface IDescriptiveProps
    {
        /// <summary>Names of the properties that describe the object.</summary>
        string[] GetDescriptiveProps();

        /// <summary>True when the object holds values worth serializing.</summary>
        bool GetShouldSerialize();
    }

    /// <summary>Entry of a directory listing, behind the public CSDirEntry.</summary>
    internal class DirListItem : ICloneable
    {
        private readonly string fileName = "";
        private readonly string fileTime = "";
        private readonly bool isDir;
        private readonly long fileSize;
        private readonly string fileId = "";

        public DirListItem() { }

        public DirListItem(string fileName, string fileTime, bool isDir, long fileSize, string fileId)
        {
            this.fileName = fileName ?? "";
            this.fileTime = fileTime ?? "";
            this.isDir = isDir;
            this.fileSize = fileSize;
            this.fileId = fileId ?? "";
        }

        /// <summary>Name of the file or folder.</summary>
        public string getFileName() { return fileName; }

        /// <summary>Size in bytes.</summary>
        public long getFileSize() { return fileSize; }

        /// <summary>Modification time text.</summary>
        public string getFileTime() { return fileTime; }

        /// <summary>True for a folder.</summary>
        public bool getIsDir() { return isDir; }

        /// <summary>The provider's own id or normalized name of the item.</summary>
        public string GetFileId() { return fileId; }

        /// <summary>A copy of this entry.</summary>
        public object Clone() { return MemberwiseClone(); }
    }

    /// <summary>Account settings behind the public CloudStorageAccount.</summary>
    internal class NativeCloudStorageAccount : ICloneable
    {
        private string accessKey = "", account = "", applicationKey = "", applicationKeyId = "", hadoopUrl = "";
        private string password = "", projectId = "", secretKey = "", user = "";
        private int authMechanism;

        /// <summary>Access key.</summary>
        public string getAccessKey() { return accessKey; }
        public void setAccessKey(string value) { accessKey = value ?? ""; }

        /// <summary>Account name.</summary>
        public string getAccount() { return account; }
        public void setAccount(string value) { account = value ?? ""; }

        /// <summary>Application key.</summary>
        public string getApplicationKey() { return applicationKey; }
        public void setApplicationKey(string value) { applicationKey = value ?? ""; }

        /// <summary>Application key id.</summary>
        public string getApplicationKeyId() { return applicationKeyId; }
        public void setApplicationKeyId(string value) { applicationKeyId = value ?? ""; }

        /// <summary>Auth mechanism (HDFS).</summary>
        public int getAuthMechanism() { return authMechanism; }
        public void setAuthMechanism(int value) { authMechanism = value; }

        /// <summary>HDFS URL.</summary>
        public string getHadoopURL() { return hadoopUrl; }
        public void setHadoopURL(string value) { hadoopUrl = value ?? ""; }

        /// <summary>Password.</summary>
        public string getPassword() { return password; }
        public void setPassword(string value) { password = value ?? ""; }

        /// <summary>Project id.</summary>
        public string getProjectId() { return projectId; }
        public void setProjectId(string value) { projectId = value ?? ""; }

        /// <summary>Secret key.</summary>
        public string getSecretKey() { return secretKey; }
        public void setSecretKey(string value) { secretKey = value ?? ""; }

        /// <summary>User.</summary>
        public string getUser() { return user; }
        public void setUser(string value) { user = value ?? ""; }

        /// <summary>Clears all settings.</summary>
        public void Clear()
        {
            accessKey = account = applicationKey = applicationKeyId = hadoopUrl = password = projectId = secretKey = user = "";
            authMechanism = 0;
        }

        /// <summary>A copy of these settings.</summary>
        public object Clone() { return MemberwiseClone(); }
    }

    /// <summary>Native item behind the public BoxResource.</summary>
    internal class NativeBoxResource : ICloneable
    {
        /// <summary>A copy of this item.</summary>
        public object Clone() { return MemberwiseClone(); }
    }

    /// <summary>Part record of a large upload (B2).</summary>
    internal class ElementState
    {
        private int level;
        private string name = "", description = "";
        private long offset, length;

        /// <summary>Part number.</summary>
        public int GetLevel() { return level; }
        public void SetLevel(int value) { level = value; }

        /// <summary>Content MD5.</summary>
        public string GetName() { return name; }
        public void SetName(string value) { name = value ?? ""; }

        /// <summary>Content SHA1.</summary>
        public string GetDescription() { return description; }
        public void SetDescription(string value) { description = value ?? ""; }

        /// <summary>Content length.</summary>
        public long GetOffset() { return offset; }
        public void SetOffset(long value) { offset = value; }

        /// <summary>Upload timestamp.</summary>
        public long GetLength() { return length; }
        public void SetLength(long value) { length = value; }
    }

    /// <summary>Small text builder for request XML.</summary>
    internal class RequestXmlBuilder
    {
        private readonly TextBuilder text = new TextBuilder();

        /// <summary>Replaces the text.</summary>
        public void Assign(string value) { text.Assign(value); }

        /// <summary>Appends formatted text (%s).</summary>
        public void AppendFormat(string format, string arg) { text.AppendFormat(format, arg); }

        /// <summary>Appends text.</summary>
        public void Append(string value) { text.Append(value); }

        /// <summary>The text.</summary>
        public string GetText() { return text.GetString(); }
    }
}

namespace nsoftware.IPWorksCloud
{
    /// <summary>Error raised by the cloud storage components.</summary>
    public class IPWorksCloudException : Exception
    {
        private readonly int code;

        internal IPWorksCloudException(ProviderException inner) : base(inner.Message, inner)
        {
            code = inner.GetCode();
        }

        /// <summary>The error code.</summary>
        public int Code { get { return code; } }
    }

    /// <summary>Auth mechanism of an HDFS account.</summary>
    public enum CSAuthMechanisms
    {
        /// <summary>No authentication.</summary>
        camNone = 0,
        /// <summary>User name as a query parameter.</summary>
        camSimple = 1,
        /// <summary>HTTP Basic.</summary>
        camBasic = 2,
        /// <summary>NTLM.</summary>
        camNTLM = 3,
        /// <summary>Negotiate (Kerberos).</summary>
        camNegotiate = 4,
        /// <summary>OAuth bearer token.</summary>
        camOAuth = 5
    }

    /// <summary>Dropbox account type.</summary>
    public enum DropboxAccountTypes
    {
        /// <summary>Basic.</summary>
        atBasic = 0,
        /// <summary>Pro.</summary>
        atPro = 1,
        /// <summary>Business (and any other type).</summary>
        atBusiness = 2
    }

    /// <summary>A Box item.</summary>
    public class BoxResource : ICloneable
    {
        private readonly NativeBoxResource obj;

        public BoxResource() { obj = new NativeBoxResource(); }

        internal BoxResource(NativeBoxResource obj) { this.obj = obj; }

        internal NativeBoxResource Unwrap() { return obj; }

        /// <summary>A copy of this item.</summary>
        public object Clone() { return new BoxResource((NativeBoxResource)obj.Clone()); }
    }

    /// <summary>The Box component; its licence provider sets the runtime licence key.</summary>
    public class Box : Component
    {
        /// <summary>The runtime licence key.</summary>
        public string RuntimeLicense { get; set; }
    }
}
