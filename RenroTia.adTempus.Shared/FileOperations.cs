using System;
using System.Runtime.Serialization;

namespace RenroTia.adTempus.Shared.FileOperations
{
    /// <summary>
    /// Connection settings of a file service, serialized as one data contract.
    /// </summary>
    [DataContract]
    [KnownType(typeof(FTPServiceDefinition))]
    [KnownType(typeof(SFTPServiceDefinition))]
    public class FileServiceProviderDefinition
    {
        /// <summary>
        /// The proxy to connect through; null for none.
        /// </summary>
        [DataMember]
        public ProxySettings ProxySettings { get; set; }

        /// <summary>
        /// Seconds between connection retries.
        /// </summary>
        [DataMember]
        public int? ConnectionRetryDelay { get; set; }

        /// <summary>
        /// Connection attempts after the first.
        /// </summary>
        [DataMember]
        public int? MaxConnectionRetries { get; set; }

        /// <summary>
        /// Retries of a failed operation.
        /// </summary>
        [DataMember]
        public int? MaxOperationRetries { get; set; }

        /// <summary>
        /// Network timeout in seconds.
        /// </summary>
        [DataMember]
        public int? NetworkTimeout { get; set; }

        /// <summary>
        /// Seconds between operation retries.
        /// </summary>
        [DataMember]
        public int? OperationRetryDelay { get; set; }

        /// <summary>
        /// Server port.
        /// </summary>
        [DataMember]
        public int Port { get; set; }

        /// <summary>
        /// Keep the server's file time on downloaded files.
        /// </summary>
        [DataMember]
        public bool PreserveTimestampOnDownload { get; set; }

        /// <summary>
        /// Keep the local file time on uploaded files.
        /// </summary>
        [DataMember]
        public bool PreserveTimestampOnUpload { get; set; }

        /// <summary>
        /// Read timeout in seconds.
        /// </summary>
        [DataMember]
        public int? ReadTimeout { get; set; }

        /// <summary>
        /// Host name or address of the server.
        /// </summary>
        [DataMember]
        public string ServerAddress { get; set; }

        /// <summary>
        /// Check the server's key or certificate.
        /// </summary>
        [DataMember]
        public bool ValidateServerCertificate { get; set; }

        /// <summary>
        /// Reads a definition serialized with the data contract serializer: an FTP definition for
        /// service type "ftp", an SFTP definition for "sftp" (either case), null for any other type.
        /// </summary>
        public static FileServiceProviderDefinition DeserializeDefinition(string serviceType, string serialized)
        {
            if (string.Equals(serviceType, "ftp", StringComparison.OrdinalIgnoreCase))
            {
                return SerializationUtility.DataContractDeserialize<FTPServiceDefinition>(serialized);
            }
            if (string.Equals(serviceType, "sftp", StringComparison.OrdinalIgnoreCase))
            {
                return SerializationUtility.DataContractDeserialize<SFTPServiceDefinition>(serialized);
            }
            return null;
        }
    }

    /// <summary>
    /// Settings of an SFTP service.
    /// </summary>
    [DataContract]
    public class SFTPServiceDefinition : FileServiceProviderDefinition
    {
        /// <summary>
        /// Identification string the client sends.
        /// </summary>
        [DataMember]
        public string ClientIdentifier { get; set; }

        /// <summary>
        /// Local address to connect from.
        /// </summary>
        [DataMember]
        public string ClientIPAddress { get; set; }

        /// <summary>
        /// Character set of file names on the server.
        /// </summary>
        [DataMember]
        public string FilenameCharset { get; set; }

        /// <summary>
        /// Cipher to use instead of negotiating one.
        /// </summary>
        [DataMember]
        public string ForceCipher { get; set; }

        /// <summary>
        /// Use protocol version 3 only.
        /// </summary>
        [DataMember]
        public bool ForceV3 { get; set; }

        /// <summary>
        /// Expected fingerprint of the server's host key.
        /// </summary>
        [DataMember]
        public string HostKeyFingerprint { get; set; }
    }

    /// <summary>
    /// Settings of an FTP service.
    /// </summary>
    [DataContract]
    public class FTPServiceDefinition : FileServiceProviderDefinition
    {
        /// <summary>
        /// Account name sent after logon.
        /// </summary>
        [DataMember]
        public string Account { get; set; }

        /// <summary>
        /// Last local port for active mode.
        /// </summary>
        [DataMember]
        public int? ActivePortRangeEnd { get; set; }

        /// <summary>
        /// First local port for active mode.
        /// </summary>
        [DataMember]
        public int? ActivePortRangeStart { get; set; }

        /// <summary>
        /// Ask the server for its features after logon.
        /// </summary>
        [DataMember]
        public bool AutoFeat { get; set; }

        /// <summary>
        /// Thumbprint of the client certificate.
        /// </summary>
        [DataMember]
        public string ClientCertificateThumbprint { get; set; }

        /// <summary>
        /// Go on when an initialization command fails.
        /// </summary>
        [DataMember]
        public bool IgnoreCommandFailures { get; set; }

        /// <summary>
        /// Commands sent after logon.
        /// </summary>
        [DataMember]
        public string InitializationCommands { get; set; }

        /// <summary>
        /// Address to use for passive data connections.
        /// </summary>
        [DataMember]
        public string PassiveHostAddress { get; set; }

        /// <summary>
        /// Use the control connection's address for passive data connections.
        /// </summary>
        [DataMember]
        public bool PassiveUseHostAddr { get; set; }

        /// <summary>
        /// Require a cipher of at least 128 bits.
        /// </summary>
        [DataMember]
        public bool Require128BitEncryption { get; set; }

        /// <summary>
        /// Time zone of the server's file times.
        /// </summary>
        [DataMember]
        public string TimeZoneID { get; set; }

        /// <summary>
        /// Compress transfers (MODE Z).
        /// </summary>
        [DataMember]
        public bool UseModeZ { get; set; }

        /// <summary>
        /// Use passive data connections.
        /// </summary>
        [DataMember]
        public bool UsePassiveMode { get; set; }

        /// <summary>
        /// Send commands unencrypted.
        /// </summary>
        [DataMember]
        public bool UseUnencryptedCommandChannel { get; set; }

        /// <summary>
        /// Send data unencrypted.
        /// </summary>
        [DataMember]
        public bool UseUnencryptedDataChannel { get; set; }

        // The two enums are kept as numbers, so a value with no named member still serializes.
        [DataMember(Name = "EncryptionType")]
        private int m_EncryptionType;

        [DataMember(Name = "TransferMode")]
        private int m_TransferMode;

        /// <summary>
        /// Kind of encryption used.
        /// </summary>
        public FTPEncryptionType EncryptionType
        {
            get { return (FTPEncryptionType)m_EncryptionType; }
            set { m_EncryptionType = (int)value; }
        }

        /// <summary>
        /// Transfer mode used.
        /// </summary>
        public FileTransferMode TransferMode
        {
            get { return (FileTransferMode)m_TransferMode; }
            set { m_TransferMode = (int)value; }
        }
    }

    /// <summary>
    /// Proxy through which a file service connects.
    /// </summary>
    [DataContract]
    public class ProxySettings
    {
        /// <summary>
        /// How the proxy authenticates, as a number.
        /// </summary>
        [DataMember]
        public int AuthMethod { get; set; }

        /// <summary>
        /// Expected fingerprint of the proxy's host key.
        /// </summary>
        [DataMember]
        public string HostKeyFingerprint { get; set; }

        /// <summary>
        /// Host name or address of the proxy.
        /// </summary>
        [DataMember]
        public string ProxyAddress { get; set; }

        /// <summary>
        /// Proxy port.
        /// </summary>
        [DataMember]
        public int? ProxyPort { get; set; }

        /// <summary>
        /// Kind of proxy, as the number of a ProxyType value.
        /// </summary>
        [DataMember]
        public int ProxyType { get; set; }
    }
}
