/*
 * Carries one file service provider's connection settings as XML between parts of the program, in
 * two forms. Each setting's setter raises that setting's Set flag; WriteXml writes an element only
 * for flagged settings, and TryReadXml writes the value straight into the field and raises the
 * flag again. The settings can also be packed into an FTP or SFTP definition object. When the
 * target DTO version is below 500, CustomWriteXml serializes that definition into one
 * SerializedServiceDefinition element; on reading, CustomReadXml stores the text and AfterReadXml
 * unpacks it after all elements are in, so the definition's values win. ServiceType chooses which
 * definition type is built or parsed, so it has to hold the right value before either step.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using System.Xml;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.FileOperations;
namespace RenroTia.adTempus.EntityCore
{
  /// <summary>
  /// Data transfer object for one file service provider. Every setting has a matching Set flag, and
  /// only settings whose flag is true are written to XML. This lets a partial update be told apart
  /// from an explicit default. The secret fields also carry a HasValue flag.
  /// </summary>
  public class FileServiceProviderDTO : ADTObjectDTO, System.Xml.Serialization.IXmlSerializable
  {
    private string m_ServerAddress;
    /// <summary>
    /// Set flags are public so callers can clear or set them without changing the value. The
    /// setters below always set them to true.
    /// </summary>
    public bool ServerAddressSet;
    private string m_ServiceType;
    public bool ServiceTypeSet;
    /// <summary>
    /// Nullable so that "no value" is kept apart from 0. The Set flag is separate: PortSet can be
    /// true while Port is null, which means null was assigned on purpose.
    /// </summary>
    private int? m_Port;
    public bool PortSet;
    private string m_ServiceName;
    public bool ServiceNameSet;
    /// <summary>
    /// Held as a plain int. WriteToFtpServiceDefinition casts it to FTPEncryptionType and
    /// ReadFromFtpServiceDefinition casts it back, so the number goes through unchanged either way.
    /// </summary>
    private int m_EncryptionType;
    public bool EncryptionTypeSet;
    private bool m_UseModeZ;
    public bool UseModeZSet;
    private string m_UserID;
    public bool UserIDSet;
    private string m_Account;
    public bool AccountSet;
    private string m_PasswordEncrypted;
    public bool PasswordEncryptedSet;
    /// <summary>
    /// Public and writable, so it can disagree with the stored text. The PasswordEncrypted setter
    /// and the PasswordEncryptedHasValue case in TryReadXml both assign it.
    /// </summary>
    public bool PasswordEncryptedHasValue;
    private string m_ClientIdentifier;
    public bool ClientIdentifierSet;
    private string m_InitializationCommands;
    public bool InitializationCommandsSet;
    private string m_ProxyUserID;
    public bool ProxyUserIDSet;
    private bool m_AutoFeat;
    public bool AutoFeatSet;
    private string m_ClientIpaddress;
    public bool ClientIpaddressSet;
    private string m_ProxyPasswordEncrypted;
    public bool ProxyPasswordEncryptedSet;
    public bool ProxyPasswordEncryptedHasValue;
    private bool m_Enabled;
    public bool EnabledSet;
    private string m_FilenameCharset;
    public bool FilenameCharsetSet;
    /// <summary>
    /// Only the FTP definition carries this setting; WriteToSftpServiceDefinition leaves it out.
    /// </summary>
    private FileTransferMode m_TransferMode;
    public bool TransferModeSet;
    private string m_ForceCipher;
    public bool ForceCipherSet;
    private string m_PrivateKeyEncrypted;
    public bool PrivateKeyEncryptedSet;
    public bool PrivateKeyEncryptedHasValue;
    private string m_TimeZoneID;
    public bool TimeZoneIDSet;
    private bool m_ForceSftpV3;
    public bool ForceSftpV3Set;
    private bool m_PreserveTimestampOnDownload;
    public bool PreserveTimestampOnDownloadSet;
    private bool m_PreserveTimestampOnUpload;
    public bool PreserveTimestampOnUploadSet;
    /// <summary>
    /// Decides whether WriteCommonDefinitionFields builds a ProxySettings block at all, so the
    /// other proxy fields reach a definition only when this is not None.
    /// </summary>
    private ProxyType m_ProxyType;
    public bool ProxyTypeSet;
    private string m_ProxyAddress;
    public bool ProxyAddressSet;
    private bool m_UsePassiveMode;
    public bool UsePassiveModeSet;
    private bool m_PassiveUseHostAddr;
    public bool PassiveUseHostAddrSet;
    private int? m_ProxyPort;
    public bool ProxyPortSet;
    private int? m_MaxConnectionRetries;
    public bool MaxConnectionRetriesSet;
    /// <summary>
    /// Held as an int and copied as it is to and from ProxySettings.AuthMethod, with no cast on
    /// either side.
    /// </summary>
    private int m_ProxyAuthMethod;
    public bool ProxyAuthMethodSet;
    private int? m_ConnectionRetryDelay;
    public bool ConnectionRetryDelaySet;
    private string m_ProxyPrivateKeyEncrypted;
    public bool ProxyPrivateKeyEncryptedSet;
    public bool ProxyPrivateKeyEncryptedHasValue;
    private int? m_OperationRetryDelay;
    public bool OperationRetryDelaySet;
    private string m_ProxyHostKeyThumbprint;
    public bool ProxyHostKeyThumbprintSet;
    private int? m_MaxOperationRetries;
    public bool MaxOperationRetriesSet;
    private int? m_NetworkTimeout;
    public bool NetworkTimeoutSet;
    private int? m_ReadTimeout;
    public bool ReadTimeoutSet;
    private bool m_ValidateServerCertificate;
    public bool ValidateServerCertificateSet;
    /// <summary>
    /// One field with two meanings: the SFTP definition maps it to HostKeyFingerprint, and the FTP
    /// definition maps it to ClientCertificateThumbprint. Which one applies depends on ServiceType
    /// when the definition is built or read.
    /// </summary>
    private string m_HostCertificateThumbprint;
    public bool HostCertificateThumbprintSet;
    /// <summary>
    /// In the FTP definition only a 128-or-null form of this setting survives a write and read.
    /// Details are at the Require128BitEncryption mapping below.
    /// </summary>
    private int? m_MinimumEncryptionLevel;
    public bool MinimumEncryptionLevelSet;
    private bool m_UseUnencryptedCommandChannel;
    public bool UseUnencryptedCommandChannelSet;
    private bool m_UseUnencryptedDataChannel;
    public bool UseUnencryptedDataChannelSet;
    private bool m_IgnoreCommandFailures;
    public bool IgnoreCommandFailuresSet;
    private int? m_ActivePortRangeStart;
    public bool ActivePortRangeStartSet;
    private int? m_ActivePortRangeEnd;
    public bool ActivePortRangeEndSet;
    private string m_PassiveHostAddress;
    public bool PassiveHostAddressSet;
    private string m_ClientCertificateStore;
    public bool ClientCertificateStoreSet;
    private string m_ClientCertificateSubject;
    public bool ClientCertificateSubjectSet;
    private bool m_UseTempFile;
    public bool UseTempFileSet;
    /// <summary>
    /// Holds the serialized definition text as it was read. WriteXml never writes this stored text
    /// back out; CustomWriteXml builds a new string from the current settings each time.
    /// </summary>
    private string m_SerializedServiceDefinition;
    public bool SerializedServiceDefinitionSet;

    public string ServerAddress
    {
      get { return m_ServerAddress; }
      // Assigning null, or the same value again, still sets the flag, so WriteXml will pass the
      // value to XmlUtil.WriteValue on the next write.
      set { m_ServerAddress = value; ServerAddressSet = true; }
    }
    public string ServiceType
    {
      get { return m_ServiceType; }
      set { m_ServiceType = value; ServiceTypeSet = true; }
    }
    public int? Port
    {
      get { return m_Port; }
      // Assigning null sets PortSet to true and keeps Port at null, which is a different state
      // from never assigning it.
      set { m_Port = value; PortSet = true; }
    }
    public string ServiceName
    {
      get { return m_ServiceName; }
      set { m_ServiceName = value; ServiceNameSet = true; }
    }
    public int EncryptionType
    {
      get { return m_EncryptionType; }
      // No range check here. Any int is kept and is later cast to FTPEncryptionType as it is.
      set { m_EncryptionType = value; EncryptionTypeSet = true; }
    }
    public bool UseModeZ
    {
      get { return m_UseModeZ; }
      set { m_UseModeZ = value; UseModeZSet = true; }
    }
    public string UserID
    {
      get { return m_UserID; }
      set { m_UserID = value; UserIDSet = true; }
    }
    public string Account
    {
      get { return m_Account; }
      set { m_Account = value; AccountSet = true; }
    }
    public string PasswordEncrypted
    {
      // Returns the stored encrypted text as it is; nothing in this class decrypts it.
      get { return m_PasswordEncrypted; }
      // HasValue is false for both null and empty strings. It follows every assignment, so setting
      // "" after a real value clears it.
      set { m_PasswordEncrypted = value; PasswordEncryptedSet = true; PasswordEncryptedHasValue = !String.IsNullOrEmpty(value); }
    }
    public string ClientIdentifier
    {
      get { return m_ClientIdentifier; }
      set { m_ClientIdentifier = value; ClientIdentifierSet = true; }
    }
    public string InitializationCommands
    {
      get { return m_InitializationCommands; }
      set { m_InitializationCommands = value; InitializationCommandsSet = true; }
    }
    public string ProxyUserID
    {
      get { return m_ProxyUserID; }
      set { m_ProxyUserID = value; ProxyUserIDSet = true; }
    }
    public bool AutoFeat
    {
      get { return m_AutoFeat; }
      set { m_AutoFeat = value; AutoFeatSet = true; }
    }
    public string ClientIpaddress
    {
      get { return m_ClientIpaddress; }
      set { m_ClientIpaddress = value; ClientIpaddressSet = true; }
    }
    public string ProxyPasswordEncrypted
    {
      get { return m_ProxyPasswordEncrypted; }
      // Same HasValue rule as PasswordEncrypted. For example, null gives false and "abc" gives
      // true, and assigning "" later turns it back to false.
      set { m_ProxyPasswordEncrypted = value; ProxyPasswordEncryptedSet = true; ProxyPasswordEncryptedHasValue = !String.IsNullOrEmpty(value); }
    }
    public bool Enabled
    {
      get { return m_Enabled; }
      set { m_Enabled = value; EnabledSet = true; }
    }
    public string FilenameCharset
    {
      get { return m_FilenameCharset; }
      set { m_FilenameCharset = value; FilenameCharsetSet = true; }
    }
    public FileTransferMode TransferMode
    {
      get { return m_TransferMode; }
      set { m_TransferMode = value; TransferModeSet = true; }
    }
    public string ForceCipher
    {
      get { return m_ForceCipher; }
      set { m_ForceCipher = value; ForceCipherSet = true; }
    }
    public string PrivateKeyEncrypted
    {
      get { return m_PrivateKeyEncrypted; }
      // Same HasValue rule: the flag is recomputed from the new text on every assignment.
      set { m_PrivateKeyEncrypted = value; PrivateKeyEncryptedSet = true; PrivateKeyEncryptedHasValue = !String.IsNullOrEmpty(value); }
    }
    public string TimeZoneID
    {
      get { return m_TimeZoneID; }
      set { m_TimeZoneID = value; TimeZoneIDSet = true; }
    }
    public bool ForceSftpV3
    {
      get { return m_ForceSftpV3; }
      set { m_ForceSftpV3 = value; ForceSftpV3Set = true; }
    }
    public bool PreserveTimestampOnDownload
    {
      get { return m_PreserveTimestampOnDownload; }
      set { m_PreserveTimestampOnDownload = value; PreserveTimestampOnDownloadSet = true; }
    }
    public bool PreserveTimestampOnUpload
    {
      get { return m_PreserveTimestampOnUpload; }
      set { m_PreserveTimestampOnUpload = value; PreserveTimestampOnUploadSet = true; }
    }
    public ProxyType ProxyType
    {
      get { return m_ProxyType; }
      // Setting None here makes WriteCommonDefinitionFields drop every proxy setting from the next
      // built definition, even though the proxy fields keep their values in this DTO.
      set { m_ProxyType = value; ProxyTypeSet = true; }
    }
    public string ProxyAddress
    {
      get { return m_ProxyAddress; }
      set { m_ProxyAddress = value; ProxyAddressSet = true; }
    }
    public bool UsePassiveMode
    {
      get { return m_UsePassiveMode; }
      set { m_UsePassiveMode = value; UsePassiveModeSet = true; }
    }
    public bool PassiveUseHostAddr
    {
      get { return m_PassiveUseHostAddr; }
      set { m_PassiveUseHostAddr = value; PassiveUseHostAddrSet = true; }
    }
    public int? ProxyPort
    {
      get { return m_ProxyPort; }
      set { m_ProxyPort = value; ProxyPortSet = true; }
    }
    public int? MaxConnectionRetries
    {
      get { return m_MaxConnectionRetries; }
      set { m_MaxConnectionRetries = value; MaxConnectionRetriesSet = true; }
    }
    public int ProxyAuthMethod
    {
      get { return m_ProxyAuthMethod; }
      set { m_ProxyAuthMethod = value; ProxyAuthMethodSet = true; }
    }
    public int? ConnectionRetryDelay
    {
      get { return m_ConnectionRetryDelay; }
      set { m_ConnectionRetryDelay = value; ConnectionRetryDelaySet = true; }
    }
    public string ProxyPrivateKeyEncrypted
    {
      get { return m_ProxyPrivateKeyEncrypted; }
      // Same HasValue rule as the other encrypted secrets.
      set { m_ProxyPrivateKeyEncrypted = value; ProxyPrivateKeyEncryptedSet = true; ProxyPrivateKeyEncryptedHasValue = !String.IsNullOrEmpty(value); }
    }
    public int? OperationRetryDelay
    {
      get { return m_OperationRetryDelay; }
      set { m_OperationRetryDelay = value; OperationRetryDelaySet = true; }
    }
    public string ProxyHostKeyThumbprint
    {
      get { return m_ProxyHostKeyThumbprint; }
      set { m_ProxyHostKeyThumbprint = value; ProxyHostKeyThumbprintSet = true; }
    }
    public int? MaxOperationRetries
    {
      get { return m_MaxOperationRetries; }
      set { m_MaxOperationRetries = value; MaxOperationRetriesSet = true; }
    }
    public int? NetworkTimeout
    {
      get { return m_NetworkTimeout; }
      set { m_NetworkTimeout = value; NetworkTimeoutSet = true; }
    }
    public int? ReadTimeout
    {
      get { return m_ReadTimeout; }
      set { m_ReadTimeout = value; ReadTimeoutSet = true; }
    }
    public bool ValidateServerCertificate
    {
      get { return m_ValidateServerCertificate; }
      set { m_ValidateServerCertificate = value; ValidateServerCertificateSet = true; }
    }
    public string HostCertificateThumbprint
    {
      get { return m_HostCertificateThumbprint; }
      set { m_HostCertificateThumbprint = value; HostCertificateThumbprintSet = true; }
    }
    public int? MinimumEncryptionLevel
    {
      get { return m_MinimumEncryptionLevel; }
      // Any int or null is accepted here. The FTP definition mapping is what later reduces the
      // value to 128 or null.
      set { m_MinimumEncryptionLevel = value; MinimumEncryptionLevelSet = true; }
    }
    public bool UseUnencryptedCommandChannel
    {
      get { return m_UseUnencryptedCommandChannel; }
      set { m_UseUnencryptedCommandChannel = value; UseUnencryptedCommandChannelSet = true; }
    }
    public bool UseUnencryptedDataChannel
    {
      get { return m_UseUnencryptedDataChannel; }
      set { m_UseUnencryptedDataChannel = value; UseUnencryptedDataChannelSet = true; }
    }
    public bool IgnoreCommandFailures
    {
      get { return m_IgnoreCommandFailures; }
      set { m_IgnoreCommandFailures = value; IgnoreCommandFailuresSet = true; }
    }
    public int? ActivePortRangeStart
    {
      get { return m_ActivePortRangeStart; }
      set { m_ActivePortRangeStart = value; ActivePortRangeStartSet = true; }
    }
    public int? ActivePortRangeEnd
    {
      get { return m_ActivePortRangeEnd; }
      set { m_ActivePortRangeEnd = value; ActivePortRangeEndSet = true; }
    }
    public string PassiveHostAddress
    {
      get { return m_PassiveHostAddress; }
      set { m_PassiveHostAddress = value; PassiveHostAddressSet = true; }
    }
    public string ClientCertificateStore
    {
      get { return m_ClientCertificateStore; }
      set { m_ClientCertificateStore = value; ClientCertificateStoreSet = true; }
    }
    public string ClientCertificateSubject
    {
      get { return m_ClientCertificateSubject; }
      set { m_ClientCertificateSubject = value; ClientCertificateSubjectSet = true; }
    }
    public bool UseTempFile
    {
      get { return m_UseTempFile; }
      set { m_UseTempFile = value; UseTempFileSet = true; }
    }

    /// <summary>
    /// Every Set flag starts false. A new DTO written right away gives the base output, the four
    /// HasValue elements (all false) and nothing else: with ServiceType null,
    /// WriteToServiceDefinition returns null, so CustomWriteXml adds no definition.
    /// </summary>
    public FileServiceProviderDTO() : base()
    {
    }
    /// <summary>
    /// Key name used for this class by the shared DTO infrastructure.
    /// </summary>
    public override string ClassKeyName
    {
      get { return "FileServiceProvider"; }
    }
    /// <summary>
    /// Left out of both XML and data contract serialization; the value is fixed for this class.
    /// </summary>
    [System.Xml.Serialization.XmlIgnore]
    [System.Runtime.Serialization.IgnoreDataMember]
    public override RenroTia.adTempus.Shared.ClassID CID
    {
      get
      {
        // Fixed for every instance. It is not read from XML or from any field.
        return RenroTia.adTempus.Shared.ClassID.FileServiceProvider;
      }
    }

		/// <summary>
		/// Returns true when the element under the reader was taken by this class or its base, and
		/// false otherwise. Each case assigns the backing field and then its Set flag by hand, so
		/// the property setters and their HasValue logic are not run while reading.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
		{
			// The base class gets the first chance at each element. Only names it does not claim
			// reach the cases below.
			if (base.TryReadXml(context, reader)) return true;
			// Only LocalName is compared, so a namespace prefix on an element does not affect
			// matching. The comparison is case-sensitive against the names WriteXml uses.
			switch(reader.LocalName)
			{
        case "ServerAddress":
          // The current value is passed as the fallback for ReadValue. The element also marks the
          // field as set, even when the value it holds is the same as the default.
          this.m_ServerAddress = XmlUtil.ReadValue(reader, this.ServerAddress);
          this.ServerAddressSet = true;
          return true;
        case "ServiceType":
          this.m_ServiceType = XmlUtil.ReadValue(reader, this.ServiceType);
          this.ServiceTypeSet = true;
          return true;
        case "Port":
          // The type of the fallback argument decides which ReadValue is used, so Port is read as
          // int? and EncryptionType below as int.
          this.m_Port = XmlUtil.ReadValue(reader, this.Port);
          this.PortSet = true;
          return true;
        case "ServiceName":
          this.m_ServiceName = XmlUtil.ReadValue(reader, this.ServiceName);
          this.ServiceNameSet = true;
          return true;
        case "EncryptionType":
          this.m_EncryptionType = XmlUtil.ReadValue(reader, this.EncryptionType);
          this.EncryptionTypeSet = true;
          return true;
        case "UseModeZ":
          this.m_UseModeZ = XmlUtil.ReadValue(reader, this.UseModeZ);
          this.UseModeZSet = true;
          return true;
        case "UserID":
          this.m_UserID = XmlUtil.ReadValue(reader, this.UserID);
          this.UserIDSet = true;
          return true;
        case "Account":
          this.m_Account = XmlUtil.ReadValue(reader, this.Account);
          this.AccountSet = true;
          return true;
        case "PasswordEncrypted":
          // Writing to the field rather than the property keeps the setter from recomputing
          // PasswordEncryptedHasValue. That flag then depends only on its own element, whatever
          // order the two arrive in.
          this.m_PasswordEncrypted = XmlUtil.ReadValue(reader, this.PasswordEncrypted);
          this.PasswordEncryptedSet = true;
          return true;
        // The HasValue flags are taken from the XML as written and are not worked out again from
        // the secret. The secret element may be missing while this flag is still true.
        case "PasswordEncryptedHasValue":
          // The fallback is the constant false, not the current flag, unlike the setting cases
          // that pass their current value.
          this.PasswordEncryptedHasValue = XmlUtil.ReadValue(reader, false);
          return true;
        case "ClientIdentifier":
          this.m_ClientIdentifier = XmlUtil.ReadValue(reader, this.ClientIdentifier);
          this.ClientIdentifierSet = true;
          return true;
        case "InitializationCommands":
          this.m_InitializationCommands = XmlUtil.ReadValue(reader, this.InitializationCommands);
          this.InitializationCommandsSet = true;
          return true;
        case "ProxyUserID":
          this.m_ProxyUserID = XmlUtil.ReadValue(reader, this.ProxyUserID);
          this.ProxyUserIDSet = true;
          return true;
        case "AutoFeat":
          this.m_AutoFeat = XmlUtil.ReadValue(reader, this.AutoFeat);
          this.AutoFeatSet = true;
          return true;
        case "ClientIpaddress":
          this.m_ClientIpaddress = XmlUtil.ReadValue(reader, this.ClientIpaddress);
          this.ClientIpaddressSet = true;
          return true;
        case "ProxyPasswordEncrypted":
          this.m_ProxyPasswordEncrypted = XmlUtil.ReadValue(reader, this.ProxyPasswordEncrypted);
          this.ProxyPasswordEncryptedSet = true;
          return true;
        case "ProxyPasswordEncryptedHasValue":
          this.ProxyPasswordEncryptedHasValue = XmlUtil.ReadValue(reader, false);
          return true;
        case "Enabled":
          this.m_Enabled = XmlUtil.ReadValue(reader, this.Enabled);
          this.EnabledSet = true;
          return true;
        case "FilenameCharset":
          this.m_FilenameCharset = XmlUtil.ReadValue(reader, this.FilenameCharset);
          this.FilenameCharsetSet = true;
          return true;
        case "TransferMode":
          // Enum settings name their type explicitly on ReadValue. The same form is used for
          // ProxyType below.
          this.m_TransferMode = XmlUtil.ReadValue<FileTransferMode>(reader, this.TransferMode);
          this.TransferModeSet = true;
          return true;
        case "ForceCipher":
          this.m_ForceCipher = XmlUtil.ReadValue(reader, this.ForceCipher);
          this.ForceCipherSet = true;
          return true;
        case "PrivateKeyEncrypted":
          this.m_PrivateKeyEncrypted = XmlUtil.ReadValue(reader, this.PrivateKeyEncrypted);
          this.PrivateKeyEncryptedSet = true;
          return true;
        case "PrivateKeyEncryptedHasValue":
          this.PrivateKeyEncryptedHasValue = XmlUtil.ReadValue(reader, false);
          return true;
        case "TimeZoneID":
          this.m_TimeZoneID = XmlUtil.ReadValue(reader, this.TimeZoneID);
          this.TimeZoneIDSet = true;
          return true;
        case "ForceSftpV3":
          this.m_ForceSftpV3 = XmlUtil.ReadValue(reader, this.ForceSftpV3);
          this.ForceSftpV3Set = true;
          return true;
        case "PreserveTimestampOnDownload":
          this.m_PreserveTimestampOnDownload = XmlUtil.ReadValue(reader, this.PreserveTimestampOnDownload);
          this.PreserveTimestampOnDownloadSet = true;
          return true;
        case "PreserveTimestampOnUpload":
          this.m_PreserveTimestampOnUpload = XmlUtil.ReadValue(reader, this.PreserveTimestampOnUpload);
          this.PreserveTimestampOnUploadSet = true;
          return true;
        case "ProxyType":
          this.m_ProxyType = XmlUtil.ReadValue<ProxyType>(reader, this.ProxyType);
          this.ProxyTypeSet = true;
          return true;
        case "ProxyAddress":
          this.m_ProxyAddress = XmlUtil.ReadValue(reader, this.ProxyAddress);
          this.ProxyAddressSet = true;
          return true;
        case "UsePassiveMode":
          this.m_UsePassiveMode = XmlUtil.ReadValue(reader, this.UsePassiveMode);
          this.UsePassiveModeSet = true;
          return true;
        case "PassiveUseHostAddr":
          this.m_PassiveUseHostAddr = XmlUtil.ReadValue(reader, this.PassiveUseHostAddr);
          this.PassiveUseHostAddrSet = true;
          return true;
        case "ProxyPort":
          this.m_ProxyPort = XmlUtil.ReadValue(reader, this.ProxyPort);
          this.ProxyPortSet = true;
          return true;
        case "MaxConnectionRetries":
          this.m_MaxConnectionRetries = XmlUtil.ReadValue(reader, this.MaxConnectionRetries);
          this.MaxConnectionRetriesSet = true;
          return true;
        case "ProxyAuthMethod":
          this.m_ProxyAuthMethod = XmlUtil.ReadValue(reader, this.ProxyAuthMethod);
          this.ProxyAuthMethodSet = true;
          return true;
        case "ConnectionRetryDelay":
          this.m_ConnectionRetryDelay = XmlUtil.ReadValue(reader, this.ConnectionRetryDelay);
          this.ConnectionRetryDelaySet = true;
          return true;
        case "ProxyPrivateKeyEncrypted":
          this.m_ProxyPrivateKeyEncrypted = XmlUtil.ReadValue(reader, this.ProxyPrivateKeyEncrypted);
          this.ProxyPrivateKeyEncryptedSet = true;
          return true;
        case "ProxyPrivateKeyEncryptedHasValue":
          this.ProxyPrivateKeyEncryptedHasValue = XmlUtil.ReadValue(reader, false);
          return true;
        case "OperationRetryDelay":
          this.m_OperationRetryDelay = XmlUtil.ReadValue(reader, this.OperationRetryDelay);
          this.OperationRetryDelaySet = true;
          return true;
        case "ProxyHostKeyThumbprint":
          this.m_ProxyHostKeyThumbprint = XmlUtil.ReadValue(reader, this.ProxyHostKeyThumbprint);
          this.ProxyHostKeyThumbprintSet = true;
          return true;
        case "MaxOperationRetries":
          this.m_MaxOperationRetries = XmlUtil.ReadValue(reader, this.MaxOperationRetries);
          this.MaxOperationRetriesSet = true;
          return true;
        case "NetworkTimeout":
          this.m_NetworkTimeout = XmlUtil.ReadValue(reader, this.NetworkTimeout);
          this.NetworkTimeoutSet = true;
          return true;
        case "ReadTimeout":
          this.m_ReadTimeout = XmlUtil.ReadValue(reader, this.ReadTimeout);
          this.ReadTimeoutSet = true;
          return true;
        case "ValidateServerCertificate":
          this.m_ValidateServerCertificate = XmlUtil.ReadValue(reader, this.ValidateServerCertificate);
          this.ValidateServerCertificateSet = true;
          return true;
        case "HostCertificateThumbprint":
          this.m_HostCertificateThumbprint = XmlUtil.ReadValue(reader, this.HostCertificateThumbprint);
          this.HostCertificateThumbprintSet = true;
          return true;
        case "MinimumEncryptionLevel":
          this.m_MinimumEncryptionLevel = XmlUtil.ReadValue(reader, this.MinimumEncryptionLevel);
          this.MinimumEncryptionLevelSet = true;
          return true;
        case "UseUnencryptedCommandChannel":
          this.m_UseUnencryptedCommandChannel = XmlUtil.ReadValue(reader, this.UseUnencryptedCommandChannel);
          this.UseUnencryptedCommandChannelSet = true;
          return true;
        case "UseUnencryptedDataChannel":
          this.m_UseUnencryptedDataChannel = XmlUtil.ReadValue(reader, this.UseUnencryptedDataChannel);
          this.UseUnencryptedDataChannelSet = true;
          return true;
        case "IgnoreCommandFailures":
          this.m_IgnoreCommandFailures = XmlUtil.ReadValue(reader, this.IgnoreCommandFailures);
          this.IgnoreCommandFailuresSet = true;
          return true;
        case "ActivePortRangeStart":
          this.m_ActivePortRangeStart = XmlUtil.ReadValue(reader, this.ActivePortRangeStart);
          this.ActivePortRangeStartSet = true;
          return true;
        case "ActivePortRangeEnd":
          this.m_ActivePortRangeEnd = XmlUtil.ReadValue(reader, this.ActivePortRangeEnd);
          this.ActivePortRangeEndSet = true;
          return true;
        case "PassiveHostAddress":
          this.m_PassiveHostAddress = XmlUtil.ReadValue(reader, this.PassiveHostAddress);
          this.PassiveHostAddressSet = true;
          return true;
        case "ClientCertificateStore":
          this.m_ClientCertificateStore = XmlUtil.ReadValue(reader, this.ClientCertificateStore);
          this.ClientCertificateStoreSet = true;
          return true;
        case "ClientCertificateSubject":
          this.m_ClientCertificateSubject = XmlUtil.ReadValue(reader, this.ClientCertificateSubject);
          this.ClientCertificateSubjectSet = true;
          return true;
        case "UseTempFile":
          this.m_UseTempFile = XmlUtil.ReadValue(reader, this.UseTempFile);
          this.UseTempFileSet = true;
          return true;
			      // Names not listed here go to CustomReadXml, which handles
			      // SerializedServiceDefinition and then defers to the base class.
			      default:
				      return this.CustomReadXml(context, reader);
			}
		}
		
		public override void WriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
		{
			// An object that was already written in this context is written only as a "ref"
			// attribute carrying its UniqueID. This keeps shared or cyclic references from being
			// written twice. No elements follow it.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
			}
			// The base class writes its own output ahead of every element of this class.
			base.WriteXml(context, writer);
			// The base class can mark this object as a reference only; in that case no field
			// elements are written.
			if (this.IsReference) return;
			// Example: a DTO where only Port = 21 was assigned writes a Port element, the four
			// HasValue elements, and no other element from this class.
			if (this.ServerAddressSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ServerAddress", this.ServerAddress);
      if (this.ServiceTypeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ServiceType", this.ServiceType);
      if (this.PortSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Port", this.Port);
      if (this.ServiceNameSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ServiceName", this.ServiceName);
      if (this.EncryptionTypeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "EncryptionType", this.EncryptionType);
      if (this.UseModeZSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "UseModeZ", this.UseModeZ);
      if (this.UserIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "UserID", this.UserID);
      if (this.AccountSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Account", this.Account);
      // The secret is written whenever its Set flag is true, including when its text is null or
      // empty; HasValue is what tells a reader which case it is.
      if (this.PasswordEncryptedSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "PasswordEncrypted", this.PasswordEncrypted);
      // The HasValue flags are written on every call, even when the secret itself is not, so a
      // reader can tell whether a secret exists without receiving its text.
      XmlUtil.WriteValue(writer, TargetDTOVersion, "PasswordEncryptedHasValue", this.PasswordEncryptedHasValue);
      if (this.ClientIdentifierSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ClientIdentifier", this.ClientIdentifier);
      if (this.InitializationCommandsSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "InitializationCommands", this.InitializationCommands);
      if (this.ProxyUserIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ProxyUserID", this.ProxyUserID);
      if (this.AutoFeatSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "AutoFeat", this.AutoFeat);
      if (this.ClientIpaddressSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ClientIpaddress", this.ClientIpaddress);
      if (this.ProxyPasswordEncryptedSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ProxyPasswordEncrypted", this.ProxyPasswordEncrypted);
      XmlUtil.WriteValue(writer, TargetDTOVersion, "ProxyPasswordEncryptedHasValue", this.ProxyPasswordEncryptedHasValue);
      if (this.EnabledSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", this.Enabled);
      if (this.FilenameCharsetSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "FilenameCharset", this.FilenameCharset);
      // Enum settings are written with their type given explicitly, matching the typed ReadValue
      // calls in TryReadXml.
      if (this.TransferModeSet) XmlUtil.WriteValue<FileTransferMode>(writer, TargetDTOVersion, "TransferMode", this.TransferMode);
      if (this.ForceCipherSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ForceCipher", this.ForceCipher);
      if (this.PrivateKeyEncryptedSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "PrivateKeyEncrypted", this.PrivateKeyEncrypted);
      XmlUtil.WriteValue(writer, TargetDTOVersion, "PrivateKeyEncryptedHasValue", this.PrivateKeyEncryptedHasValue);
      if (this.TimeZoneIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "TimeZoneID", this.TimeZoneID);
      if (this.ForceSftpV3Set) XmlUtil.WriteValue(writer, TargetDTOVersion, "ForceSftpV3", this.ForceSftpV3);
      if (this.PreserveTimestampOnDownloadSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "PreserveTimestampOnDownload", this.PreserveTimestampOnDownload);
      if (this.PreserveTimestampOnUploadSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "PreserveTimestampOnUpload", this.PreserveTimestampOnUpload);
      if (this.ProxyTypeSet) XmlUtil.WriteValue<ProxyType>(writer, TargetDTOVersion, "ProxyType", this.ProxyType);
      if (this.ProxyAddressSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ProxyAddress", this.ProxyAddress);
      if (this.UsePassiveModeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "UsePassiveMode", this.UsePassiveMode);
      if (this.PassiveUseHostAddrSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "PassiveUseHostAddr", this.PassiveUseHostAddr);
      if (this.ProxyPortSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ProxyPort", this.ProxyPort);
      if (this.MaxConnectionRetriesSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "MaxConnectionRetries", this.MaxConnectionRetries);
      if (this.ProxyAuthMethodSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ProxyAuthMethod", this.ProxyAuthMethod);
      if (this.ConnectionRetryDelaySet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ConnectionRetryDelay", this.ConnectionRetryDelay);
      if (this.ProxyPrivateKeyEncryptedSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ProxyPrivateKeyEncrypted", this.ProxyPrivateKeyEncrypted);
      XmlUtil.WriteValue(writer, TargetDTOVersion, "ProxyPrivateKeyEncryptedHasValue", this.ProxyPrivateKeyEncryptedHasValue);
      if (this.OperationRetryDelaySet) XmlUtil.WriteValue(writer, TargetDTOVersion, "OperationRetryDelay", this.OperationRetryDelay);
      if (this.ProxyHostKeyThumbprintSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ProxyHostKeyThumbprint", this.ProxyHostKeyThumbprint);
      if (this.MaxOperationRetriesSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "MaxOperationRetries", this.MaxOperationRetries);
      if (this.NetworkTimeoutSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "NetworkTimeout", this.NetworkTimeout);
      if (this.ReadTimeoutSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ReadTimeout", this.ReadTimeout);
      if (this.ValidateServerCertificateSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ValidateServerCertificate", this.ValidateServerCertificate);
      if (this.HostCertificateThumbprintSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "HostCertificateThumbprint", this.HostCertificateThumbprint);
      if (this.MinimumEncryptionLevelSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "MinimumEncryptionLevel", this.MinimumEncryptionLevel);
      if (this.UseUnencryptedCommandChannelSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "UseUnencryptedCommandChannel", this.UseUnencryptedCommandChannel);
      if (this.UseUnencryptedDataChannelSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "UseUnencryptedDataChannel", this.UseUnencryptedDataChannel);
      if (this.IgnoreCommandFailuresSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "IgnoreCommandFailures", this.IgnoreCommandFailures);
      if (this.ActivePortRangeStartSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ActivePortRangeStart", this.ActivePortRangeStart);
      if (this.ActivePortRangeEndSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ActivePortRangeEnd", this.ActivePortRangeEnd);
      if (this.PassiveHostAddressSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "PassiveHostAddress", this.PassiveHostAddress);
      if (this.ClientCertificateStoreSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ClientCertificateStore", this.ClientCertificateStore);
      if (this.ClientCertificateSubjectSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ClientCertificateSubject", this.ClientCertificateSubject);
      if (this.UseTempFileSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "UseTempFile", this.UseTempFile);
      // Runs last, so a SerializedServiceDefinition element, when one is written, comes after
      // every individual element. The reader does not depend on this order, because it switches on
      // names and applies the definition in AfterReadXml.
      this.CustomWriteXml(context, writer);
		}		public string SerializedServiceDefinition
		{
		  // Assigning the text here does not unpack it. Unpacking happens in AfterReadXml when the
		  // flag is set, or when ReadFromServiceDefinition is called.
		  get { return  m_SerializedServiceDefinition; }
		  set { m_SerializedServiceDefinition = value;  SerializedServiceDefinitionSet = true; }
		}
    /// <summary>
    /// Fills the part both definition types share, which is only the proxy block. Each builder
    /// calls it right after creating its definition, before the type-specific fields.
    /// </summary>
    private void WriteCommonDefinitionFields(FileServiceProviderDefinition settings)
    {
      // With no proxy, ProxySettings is null. The other proxy fields are then not carried over,
      // even if they hold values.
      if (this.ProxyType == ProxyType.None)
      {
        settings.ProxySettings = null;
      }
      else
      {
        // A new ProxySettings is created each call and replaces whatever the definition held.
        settings.ProxySettings = new ProxySettings();
        settings.ProxySettings.AuthMethod = this.ProxyAuthMethod;
        settings.ProxySettings.HostKeyFingerprint = this.ProxyHostKeyThumbprint;
        settings.ProxySettings.ProxyAddress = this.ProxyAddress;
        // Passed as a nullable value, so a null ProxyPort stays null here, unlike Port, which is
        // turned into 0.
        settings.ProxySettings.ProxyPort = this.ProxyPort;
        // The ProxyType enum is stored as its underlying int; ReadCommonDefinitionFields casts it
        // back.
        settings.ProxySettings.ProxyType = (int)this.ProxyType;
      }
    }
    /// <summary>
    /// Copies only the settings that an SFTP definition holds. FTP-only settings such as Account or
    /// TransferMode are not included.
    /// </summary>
    private SFTPServiceDefinition WriteToSftpServiceDefinition()
    {
      // A new definition is created on each call. Fields of this DTO that the SFTP definition does
      // not hold are left out.
      SFTPServiceDefinition settings = new SFTPServiceDefinition();
      this.WriteCommonDefinitionFields(settings);
      settings.ClientIdentifier = this.ClientIdentifier;
      settings.ClientIPAddress = this.ClientIpaddress;
      settings.ConnectionRetryDelay = this.ConnectionRetryDelay;
      settings.FilenameCharset = this.FilenameCharset;
      settings.ForceCipher = this.ForceCipher;
      settings.ForceV3 = this.ForceSftpV3;
      // The SFTP definition receives HostCertificateThumbprint as HostKeyFingerprint.
      // ReadFromSftpServiceDefinition maps it back the same way.
      settings.HostKeyFingerprint = this.HostCertificateThumbprint;
      settings.MaxConnectionRetries = this.MaxConnectionRetries;
      settings.MaxOperationRetries = this.MaxOperationRetries;
      settings.NetworkTimeout = this.NetworkTimeout;
      settings.OperationRetryDelay = this.OperationRetryDelay;
			// A null Port becomes 0 in the definition. Reading it back gives Port 0 rather than
			// null.
			settings.Port = this.Port.GetValueOrDefault();
      settings.PreserveTimestampOnDownload = this.PreserveTimestampOnDownload;
      settings.PreserveTimestampOnUpload = this.PreserveTimestampOnUpload;
      settings.ReadTimeout = this.ReadTimeout;
      settings.ServerAddress = this.ServerAddress;
      // The last of the SFTP fields. The proxy block set by WriteCommonDefinitionFields is kept,
      // since no line here touches ProxySettings.
      settings.ValidateServerCertificate = this.ValidateServerCertificate;
      return settings;
    }
    /// <summary>
    /// Copies only the settings that an FTP definition holds. SFTP-only settings such as
    /// ForceSftpV3 or ForceCipher are not included.
    /// </summary>
    private FTPServiceDefinition WriteToFtpServiceDefinition()
    {
      // A new FTP definition on each call, filled with the proxy block first and then the FTP
      // fields.
      FTPServiceDefinition settings = new FTPServiceDefinition();
      this.WriteCommonDefinitionFields(settings);
      settings.Account = this.Account;
      settings.ActivePortRangeEnd = this.ActivePortRangeEnd;
      settings.ActivePortRangeStart = this.ActivePortRangeStart;
      settings.AutoFeat = this.AutoFeat;
      // The FTP definition receives HostCertificateThumbprint as ClientCertificateThumbprint, not
      // as a host key fingerprint as in the SFTP mapping.
      settings.ClientCertificateThumbprint = this.HostCertificateThumbprint;
      settings.ConnectionRetryDelay = this.ConnectionRetryDelay;
      // The int is cast straight to the enum. A value with no named member is kept as its number
      // and is not rejected.
      settings.EncryptionType = (FTPEncryptionType)this.EncryptionType;
      settings.IgnoreCommandFailures = this.IgnoreCommandFailures;
      settings.InitializationCommands = this.InitializationCommands;
      settings.MaxConnectionRetries = this.MaxConnectionRetries;
      settings.MaxOperationRetries = this.MaxOperationRetries;
      settings.NetworkTimeout = this.NetworkTimeout;
      settings.OperationRetryDelay = this.OperationRetryDelay;
      settings.PassiveHostAddress = this.PassiveHostAddress;
      settings.PassiveUseHostAddr = this.PassiveUseHostAddr;
			// Same null-to-0 rule as the SFTP builder: a null Port is stored as 0.
			settings.Port = this.Port.GetValueOrDefault();
      settings.PreserveTimestampOnDownload = this.PreserveTimestampOnDownload;
      settings.PreserveTimestampOnUpload = this.PreserveTimestampOnUpload;
      settings.ReadTimeout = this.ReadTimeout;
      // Only a level of 128 or more sets the flag; a null or lower level leaves it at the
      // definition's default. Only 128 or null comes back on reading, so a stored 256 reads back
      // as 128 and a stored 64 reads back as null.
      if (this.MinimumEncryptionLevel != null && this.MinimumEncryptionLevel.Value >= 128) settings.Require128BitEncryption = true;
      settings.ServerAddress = this.ServerAddress;
      settings.TimeZoneID = this.TimeZoneID;
      // Copied as the enum value with no cast, since the DTO and the definition use the same
      // FileTransferMode type.
      settings.TransferMode = this.TransferMode;
      settings.UseModeZ = this.UseModeZ;
      settings.UsePassiveMode = this.UsePassiveMode;
      settings.UseUnencryptedCommandChannel = this.UseUnencryptedCommandChannel;
      settings.UseUnencryptedDataChannel = this.UseUnencryptedDataChannel;
      settings.ValidateServerCertificate = this.ValidateServerCertificate;
      return settings;
    }
    internal FileServiceProviderDefinition WriteToServiceDefinition()
    {
      // ServiceType is compared without regard to case, so "SFTP" and "sftp" both match. Any other
      // value, including null or empty, gives null, and CustomWriteXml then writes no definition.
      if (String.Equals(this.ServiceType, "sftp", StringComparison.OrdinalIgnoreCase))
      {
        // "sftp" is tested first. The two tests can't both match, so the order only affects which
        // branch is reached first.
        return this.WriteToSftpServiceDefinition();
      }
      if (String.Equals(this.ServiceType, "ftp", StringComparison.OrdinalIgnoreCase))
      {
        return this.WriteToFtpServiceDefinition();
      }
      return null;
    }
    /// <summary>
    /// The opposite of WriteCommonDefinitionFields. Proxy values always go through the property
    /// setters, so their Set flags end up true whichever branch runs.
    /// </summary>
    private void ReadCommonDefinitionFields(FileServiceProviderDefinition settings)
    {
      // A definition without proxy settings clears every proxy field and sets ProxyType to None.
      // Because the setters are used, all of these fields are also marked as set.
      if (settings.ProxySettings != null)
      {
        this.ProxyAuthMethod = settings.ProxySettings.AuthMethod;
        this.ProxyHostKeyThumbprint = settings.ProxySettings.HostKeyFingerprint;
        this.ProxyAddress = settings.ProxySettings.ProxyAddress;
        this.ProxyPort = settings.ProxySettings.ProxyPort;
        // Casts the stored int back to ProxyType. A number with no named member is kept as that
        // number.
        this.ProxyType = (ProxyType)settings.ProxySettings.ProxyType;
      }
      else
      {
        this.ProxyAuthMethod = 0;
        this.ProxyHostKeyThumbprint = null;
        this.ProxyAddress = null;
        this.ProxyPort = null;
        this.ProxyType = ProxyType.None;
      }
    }
    /// <summary>
    /// Internal, so it can also be called outside AfterReadXml. It uses the current ServiceType and
    /// SerializedServiceDefinition values each time it runs.
    /// </summary>
    internal void ReadFromServiceDefinition()
    {
      // A null or empty definition leaves every setting as read from XML.
      if (String.IsNullOrEmpty(this.SerializedServiceDefinition))
      {
        return;
      }
      // ServiceType is passed with the text, so ServiceType must already hold the value that
      // matches the serialized definition. When the result is neither an FTP nor an SFTP
      // definition, including null, nothing is changed.
      FileServiceProviderDefinition settings = FileServiceProviderDefinition.DeserializeDefinition(this.ServiceType, this.SerializedServiceDefinition);
      // Each branch returns after copying, so at most one of the two readers runs for a given
      // definition.
      var ftpSettings = settings as FTPServiceDefinition;
      if (ftpSettings != null)
      {
        this.ReadFromFtpServiceDefinition(ftpSettings);
        return;
      }
      var sftpSettings = settings as SFTPServiceDefinition;
      if (sftpSettings != null)
      {
        this.ReadFromSftpServiceDefinition(sftpSettings);
        return;
      }
    }
    
    /// <summary>
    /// Every setting copied here goes through its property setter and becomes marked as set.
    /// Settings the SFTP definition does not hold are left unchanged.
    /// </summary>
    private void ReadFromSftpServiceDefinition(SFTPServiceDefinition settings)
    {
      // The common proxy fields and the SFTP fields don't overlap, so running the common part
      // first does not change the result.
      this.ReadCommonDefinitionFields(settings);
      this.ClientIdentifier = settings.ClientIdentifier;
      this.ClientIpaddress = settings.ClientIPAddress;
      this.ConnectionRetryDelay = settings.ConnectionRetryDelay;
      this.FilenameCharset = settings.FilenameCharset;
      this.ForceCipher = settings.ForceCipher;
      this.ForceSftpV3 = settings.ForceV3;
      // The SFTP HostKeyFingerprint goes back into HostCertificateThumbprint, which is the same
      // field the FTP reader fills from ClientCertificateThumbprint.
      this.HostCertificateThumbprint = settings.HostKeyFingerprint;
      this.MaxConnectionRetries = settings.MaxConnectionRetries;
      this.MaxOperationRetries = settings.MaxOperationRetries;
      this.NetworkTimeout = settings.NetworkTimeout;
      this.OperationRetryDelay = settings.OperationRetryDelay;
      // The definition holds a plain port number, so Port comes back non-null here. Example: Port
      // null, written as 0, reads back as 0 with PortSet true.
      this.Port = settings.Port;
      this.PreserveTimestampOnDownload = settings.PreserveTimestampOnDownload;
      this.PreserveTimestampOnUpload = settings.PreserveTimestampOnUpload;
      this.ReadTimeout = settings.ReadTimeout;
      this.ServerAddress = settings.ServerAddress;
      this.ValidateServerCertificate = settings.ValidateServerCertificate;
    }
    
    /// <summary>
    /// Every setting copied here goes through its property setter and becomes marked as set.
    /// Settings the FTP definition does not hold keep whatever value the XML gave them.
    /// </summary>
    private void ReadFromFtpServiceDefinition(FTPServiceDefinition settings)
    {
      this.ReadCommonDefinitionFields(settings);
      this.Account = settings.Account;
      this.ActivePortRangeEnd = settings.ActivePortRangeEnd;
      this.ActivePortRangeStart = settings.ActivePortRangeStart;
      this.AutoFeat = settings.AutoFeat;
      // ClientCertificateThumbprint from the FTP definition goes into HostCertificateThumbprint,
      // the reverse of the mapping in WriteToFtpServiceDefinition.
      this.HostCertificateThumbprint = settings.ClientCertificateThumbprint;
      this.ConnectionRetryDelay = settings.ConnectionRetryDelay;
      // The enum is cast back to its int value, so a number with no named member comes back
      // unchanged.
      this.EncryptionType = (int)settings.EncryptionType;
      this.IgnoreCommandFailures = settings.IgnoreCommandFailures;
      this.InitializationCommands = settings.InitializationCommands;
      this.MaxConnectionRetries = settings.MaxConnectionRetries;
      this.MaxOperationRetries = settings.MaxOperationRetries;
      this.NetworkTimeout = settings.NetworkTimeout;
      this.OperationRetryDelay = settings.OperationRetryDelay;
      this.PassiveHostAddress = settings.PassiveHostAddress;
      this.PassiveUseHostAddr = settings.PassiveUseHostAddr;
      this.Port = settings.Port;
      this.PreserveTimestampOnDownload = settings.PreserveTimestampOnDownload;
      this.PreserveTimestampOnUpload = settings.PreserveTimestampOnUpload;
      this.ReadTimeout = settings.ReadTimeout;
      // The single flag maps to either 128 or null. A finer level can't be carried through this
      // definition.
      if (settings.Require128BitEncryption)
      {
        this.MinimumEncryptionLevel = 128;
      }
      else
      {
        this.MinimumEncryptionLevel = null;
      }
      this.ServerAddress = settings.ServerAddress;
      this.TimeZoneID = settings.TimeZoneID;
      this.TransferMode = settings.TransferMode;
      this.UseModeZ = settings.UseModeZ;
      this.UsePassiveMode = settings.UsePassiveMode;
      this.UseUnencryptedCommandChannel = settings.UseUnencryptedCommandChannel;
      this.UseUnencryptedDataChannel = settings.UseUnencryptedDataChannel;
      this.ValidateServerCertificate = settings.ValidateServerCertificate;
    }
    protected override void AfterReadXml()
    {
      // The base class finishes its post-read work before the definition is unpacked.
      base.AfterReadXml();
      // ReadFromServiceDefinition runs after every element has been read. Values from the
      // definition therefore overwrite the same settings read from their own elements, and it also
      // sets their Set flags through the property setters.
      if (this.SerializedServiceDefinitionSet)
      {
        // Example: XML with a ServerAddress element of "a" and a definition holding "b" ends with
        // ServerAddress "b". Because this runs after every element is read, ServiceType is already
        // set whatever order the elements came in.
        this.ReadFromServiceDefinition();
      }
    }
    protected override void CustomWriteXml(DTOSerializationContext context, System.Xml.XmlWriter writer)
    {
      // Base output is written ahead of the definition element.
      base.CustomWriteXml(context, writer);
      // The serialized definition is added only when TargetDTOVersion is below 500. From
      // 500 on, the individual elements written by WriteXml are the only form. Below 500 both
      // forms are written, and the reader applies the definition last.
      if (this.TargetDTOVersion < 500)
      {
        // Example: with ServiceType "FTP" and TargetDTOVersion 400, an FTP definition is built and
        // written. With ServiceType "ftps", WriteToServiceDefinition returns null and nothing is
        // added.
        FileServiceProviderDefinition def = this.WriteToServiceDefinition();
        if (def != null)
        {
          // The definition is written as a data contract XML string inside one element, so older
          // readers can deserialize it as a whole.
          var strValue = SerializationUtility.DataContractSerialize(def);
          // The element name matches the one CustomReadXml looks for, so a reader of this class
          // picks the text up into SerializedServiceDefinition.
          XmlUtil.WriteValue(writer, TargetDTOVersion, "SerializedServiceDefinition", strValue);
        }
      }
    }
    /// <summary>
    /// TryReadXml calls this for any element name it does not list, so this is the only place the
    /// SerializedServiceDefinition element is read.
    /// </summary>
    protected override bool CustomReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
    {
      if (reader.LocalName == "SerializedServiceDefinition")
      {
        // Stored in the field directly so the Set flag is set here, in the same way as the other
        // elements read by TryReadXml.
        this.m_SerializedServiceDefinition = XmlUtil.ReadValue(reader, this.SerializedServiceDefinition);
        this.SerializedServiceDefinitionSet = true;
        return true;
      }
      // Any other name goes to the base class, and its return value decides whether TryReadXml
      // reports the element as consumed.
      return base.CustomReadXml(context, reader);
    }
  }
}
