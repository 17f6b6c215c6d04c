/*
 * Holds a remote agent's settings and state as a data transfer object that can round-trip through
 * XML. Each value lives in a private field paired with a public Set flag. The public setters and
 * TryReadXml both raise that flag, and WriteXml writes a value only when its flag is raised, so
 * the XML carries just the values that were assigned or read. Reading goes one element at a time:
 * the base class gets the first chance, then the switch matches the element's local name, and any
 * name it does not know goes to CustomReadXml. Writing runs base.WriteXml, stops there for
 * reference DTOs, then writes the flagged properties and the flagged related collections.
 */
using RenroTia.adTempus.Shared;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;

namespace RenroTia.adTempus.EntityCore
{
public partial class RemoteAgentDTO : ADTObjectDTO, IXmlSerializable
{
	#region Private Variables
	/// <summary>
	/// Each field has a public flag beside it that records whether the value was assigned, not
	/// whether it differs from the default. For example, Enabled reads false both when it was never
	/// set and when it was set to false; only EnabledSet tells WriteXml which case applies.
	/// </summary>
	private System.String m_Name;
	/// <summary>
	/// The flag is a public writable field, so a caller can clear it to keep Name out of the XML,
	/// or raise it to write the current value. The setter and TryReadXml only ever raise it.
	/// </summary>
	public System.Boolean NameSet;
	
	private System.String m_ServerAddress;
	public System.Boolean ServerAddressSet;
	
	private System.Boolean m_Enabled;
	public System.Boolean EnabledSet;
	
	private System.Int32 m_SupportedModes;
	public System.Boolean SupportedModesSet;
	
	private System.Int32 m_AllowedModes;
	public System.Boolean AllowedModesSet;
	
	/// <summary>
	/// The value is nullable, so assigning null through the property still raises AgentNumberSet,
	/// and WriteXml then passes null to XmlUtil.WriteValue. Priority below works the same way.
	/// </summary>
	private System.Nullable<System.Int32> m_AgentNumber;
	public System.Boolean AgentNumberSet;
	
	private System.Boolean m_IsConnected;
	public System.Boolean IsConnectedSet;
	
	private System.String m_LastErrorMessage;
	public System.Boolean LastErrorMessageSet;
	
	private System.String m_Certificate;
	public System.Boolean CertificateSet;
	
	private System.Nullable<System.Int32> m_Priority;
	public System.Boolean PrioritySet;
	
	private System.String m_ServerVersion;
	public System.Boolean ServerVersionSet;
	
	private System.String m_ConfigurationReport;
	public System.Boolean ConfigurationReportSet;
	
	/// <summary>
	/// TryReadXml passes this shared type as an explicit type argument to XmlUtil.ReadValue, as it
	/// also does for ConnectionOptions.
	/// </summary>
	private RenroTia.adTempus.Shared.AgentSoftwareUpdateStatus m_UpdateStatus;
	public System.Boolean UpdateStatusSet;
	
	private System.String m_UpdateLog;
	public System.Boolean UpdateLogSet;
	
	private RenroTia.adTempus.Shared.AgentConnectionOptions m_ConnectionOptions;
	public System.Boolean ConnectionOptionsSet;

	private System.String m_CertificateIdentity;
	public System.Boolean CertificateIdentitySet;

	private System.Boolean m_ValidateCertificate;
	public System.Boolean ValidateCertificateSet;

	#endregion
	#region Public Properties
	/// <summary>
	/// Every property below follows one pattern: the getter returns the field as it is, and the
	/// setter stores the value and raises the matching Set flag, even when the new value equals the
	/// old one.
	/// </summary>
	public System.String Name
	{
		get
		{
			return m_Name;
		}
		set
		{
			m_Name = value;
			NameSet = true;
		}
	}
	
	public System.String ServerAddress
	{
		get
		{
			return m_ServerAddress;
		}
		set
		{
			m_ServerAddress = value;
			ServerAddressSet = true;
		}
	}
	
	public System.Boolean Enabled
	{
		get
		{
			return m_Enabled;
		}
		set
		{
			m_Enabled = value;
			EnabledSet = true;
		}
	}
	
	public System.Int32 SupportedModes
	{
		get
		{
			return m_SupportedModes;
		}
		set
		{
			m_SupportedModes = value;
			SupportedModesSet = true;
		}
	}
	
	public System.Int32 AllowedModes
	{
		get
		{
			return m_AllowedModes;
		}
		set
		{
			m_AllowedModes = value;
			AllowedModesSet = true;
		}
	}
	
	public System.Nullable<System.Int32> AgentNumber
	{
		get
		{
			return m_AgentNumber;
		}
		set
		{
			m_AgentNumber = value;
			AgentNumberSet = true;
		}
	}
	
	public System.Boolean IsConnected
	{
		get
		{
			return m_IsConnected;
		}
		set
		{
			m_IsConnected = value;
			IsConnectedSet = true;
		}
	}
	
	public System.String LastErrorMessage
	{
		get
		{
			return m_LastErrorMessage;
		}
		set
		{
			m_LastErrorMessage = value;
			LastErrorMessageSet = true;
		}
	}
	
	public System.String Certificate
	{
		get
		{
			return m_Certificate;
		}
		set
		{
			m_Certificate = value;
			CertificateSet = true;
		}
	}
	
	public System.Nullable<System.Int32> Priority
	{
		get
		{
			return m_Priority;
		}
		set
		{
			m_Priority = value;
			PrioritySet = true;
		}
	}
	
	public System.String ServerVersion
	{
		get
		{
			return m_ServerVersion;
		}
		set
		{
			m_ServerVersion = value;
			ServerVersionSet = true;
		}
	}
	
	public System.String ConfigurationReport
	{
		get
		{
			return m_ConfigurationReport;
		}
		set
		{
			m_ConfigurationReport = value;
			ConfigurationReportSet = true;
		}
	}
	
	public RenroTia.adTempus.Shared.AgentSoftwareUpdateStatus UpdateStatus
	{
		get
		{
			return m_UpdateStatus;
		}
		set
		{
			m_UpdateStatus = value;
			UpdateStatusSet = true;
		}
	}
	
	public System.String UpdateLog
	{
		get
		{
			return m_UpdateLog;
		}
		set
		{
			m_UpdateLog = value;
			UpdateLogSet = true;
		}
	}
	
	public RenroTia.adTempus.Shared.AgentConnectionOptions ConnectionOptions
	{
		get
		{
			return m_ConnectionOptions;
		}
		set
		{
			m_ConnectionOptions = value;
			ConnectionOptionsSet = true;
		}
	}

	public System.String CertificateIdentity
	{
		get
		{
			return m_CertificateIdentity;
		}
		set
		{
			m_CertificateIdentity = value;
			CertificateIdentitySet = true;
		}
	}
	
	public System.Boolean ValidateCertificate
	{
		get
		{
			return m_ValidateCertificate;
		}
		set
		{
			m_ValidateCertificate = value;
			ValidateCertificateSet = true;
		}
	}
	
	#endregion
    #region Constructors
    #region Default Constructor
    /// <summary>
    /// A new instance has every Set flag false, so none of the properties or collections declared
    /// here is written until something assigns it.
    /// </summary>
    public RemoteAgentDTO()
        : base()
    {
    }
    #endregion
    #endregion
    #region Public Methods
    /// <summary>
    /// A fixed key for this DTO class, returned as a literal rather than taken from the type name.
    /// </summary>
    public override string ClassKeyName
	{
		get { return "RemoteAgent"; }
    }                     

	/// <summary>
	/// These attributes keep CID out of both DataContract and XmlSerializer output. It is a
	/// constant class identifier, and WriteXml does not write it either.
	/// </summary>
	[IgnoreDataMember()]
	[XmlIgnore()]
	public override ClassID CID
	{
		get { return ClassID.RemoteAgent; }
	}
	#endregion
	#region Related Collections
	private DTOCollection<RemoteAgentCredentialProfileDTO> m_CredentialProfiles;
	public System.Boolean CredentialProfilesSet;
	
	private DTOCollection<JobVariableDTO> m_JobVariables;
	public System.Boolean JobVariablesSet;
	
	#region Public Properties
	public DTOCollection<RemoteAgentCredentialProfileDTO> CredentialProfiles
	{
		// Reading this property on a null field creates an empty collection and raises
		// CredentialProfilesSet. Merely touching the getter therefore makes WriteXml emit a
		// CredentialProfiles element, even if nothing is added. If the setter stored null, the
		// flag is already raised, so WriteXml's call to this getter swaps the null for a new empty
		// collection and writes that.
		get
		{
			if (m_CredentialProfiles == null)
			{
				m_CredentialProfiles =  new DTOCollection<RemoteAgentCredentialProfileDTO>();
				CredentialProfilesSet = true;
			}
			return m_CredentialProfiles;
		}
		set
		{
			m_CredentialProfiles = value;
			CredentialProfilesSet = true;
		}
	}
	
	public DTOCollection<JobVariableDTO> JobVariables
	{
		// Same lazy creation as CredentialProfiles: a read on a null field creates an empty
		// collection and raises JobVariablesSet.
		get
		{
			if (m_JobVariables == null)
			{
				m_JobVariables =  new DTOCollection<JobVariableDTO>();
				JobVariablesSet = true;
			}
			return m_JobVariables;
		}
		set
		{
			m_JobVariables = value;
			JobVariablesSet = true;
		}
	}
	
	#endregion
	#endregion
    #region Override Methods
    #region ReadXML
    /// <summary>
    /// Consumes the element at the reader's current position and returns whether it was handled.
    /// The base class is asked first, so its elements take precedence over any case with the same
    /// name here.
    /// </summary>
    protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
    {
        if (base.TryReadXml(context, reader))
        {
            return true;
        }

        // Matching uses only LocalName, so the order of the elements in the XML makes no
        // difference to the result.
        switch (reader.LocalName)
        {
            #region Properties
            // Each property case assigns the backing field and raises its flag directly, which
            // leaves the same state the setter would.
            case "Name":
                m_Name = XmlUtil.ReadValue(reader, Name);
                NameSet = true;
                return true;
            case "ServerAddress":
                m_ServerAddress = XmlUtil.ReadValue(reader, ServerAddress);
                ServerAddressSet = true;
                return true;
            case "Enabled":
                m_Enabled = XmlUtil.ReadValue(reader, Enabled);
                EnabledSet = true;
                return true;
            case "SupportedModes":
                m_SupportedModes = XmlUtil.ReadValue(reader, SupportedModes);
                SupportedModesSet = true;
                return true;
            case "AllowedModes":
                m_AllowedModes = XmlUtil.ReadValue(reader, AllowedModes);
                AllowedModesSet = true;
                return true;
            case "AgentNumber":
                m_AgentNumber = XmlUtil.ReadValue(reader, AgentNumber);
                AgentNumberSet = true;
                return true;
            case "IsConnected":
                m_IsConnected = XmlUtil.ReadValue(reader, IsConnected);
                IsConnectedSet = true;
                return true;
            case "LastErrorMessage":
                m_LastErrorMessage = XmlUtil.ReadValue(reader, LastErrorMessage);
                LastErrorMessageSet = true;
                return true;
            case "Certificate":
                m_Certificate = XmlUtil.ReadValue(reader, Certificate);
                CertificateSet = true;
                return true;
            case "Priority":
                m_Priority = XmlUtil.ReadValue(reader, Priority);
                PrioritySet = true;
                return true;
            case "ServerVersion":
                m_ServerVersion = XmlUtil.ReadValue(reader, ServerVersion);
                ServerVersionSet = true;
                return true;
            case "ConfigurationReport":
                m_ConfigurationReport = XmlUtil.ReadValue(reader, ConfigurationReport);
                ConfigurationReportSet = true;
                return true;
            case "UpdateStatus":
                m_UpdateStatus = XmlUtil.ReadValue<AgentSoftwareUpdateStatus>(reader, UpdateStatus);
                UpdateStatusSet = true;
                return true;
            case "UpdateLog":
                m_UpdateLog = XmlUtil.ReadValue(reader, UpdateLog);
                UpdateLogSet = true;
                return true;
            case "ConnectionOptions":
                m_ConnectionOptions = XmlUtil.ReadValue<AgentConnectionOptions>(reader, ConnectionOptions);
                ConnectionOptionsSet = true;
                return true;
            case "CertificateIdentity":
                m_CertificateIdentity = XmlUtil.ReadValue(reader, CertificateIdentity);
                CertificateIdentitySet = true;
                return true;
            case "ValidateCertificate":
                m_ValidateCertificate = XmlUtil.ReadValue(reader, ValidateCertificate);
                ValidateCertificateSet = true;
                return true;
            #endregion
            #region Related Collections
            // ReadRelatedCollection fills both the collection field and its flag through out
            // parameters, so the lazy getter plays no part while reading.
            case "CredentialProfiles":
                ReadRelatedCollection(context, reader, "CredentialProfiles", out m_CredentialProfiles, out CredentialProfilesSet);
                return true;
            case "JobVariables":
                ReadRelatedCollection(context, reader, "JobVariables", out m_JobVariables, out JobVariablesSet);
                return true;
            #endregion
            // Elements unknown to this class and to its base go to CustomReadXml, and its result
            // tells the caller whether the element was consumed.
            default:
                return CustomReadXml(context, reader);
        }
	}
	#endregion
	#region WriteXml
	public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
    {
        // A DTO already recorded in context.WrittenObjects is emitted only as a ref attribute
        // holding its UniqueID, instead of as a second full copy.
        if (context.WrittenObjects.Contains(this))
        {
            writer.WriteAttributeString("ref", UniqueID.ToString());
            return;
        }

        // Base content is written before the IsReference check, so a reference DTO still carries
        // everything base.WriteXml emits.
        base.WriteXml(context, writer);

		if (IsReference)
		{
			return;
		}

		#region Properties
        // A property is written only when its flag is raised, using TargetDTOVersion. An unset
        // property produces no element at all, so a reader sees it as absent rather than as a
        // default value.
        if (NameSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "Name", Name);

        if (ServerAddressSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "ServerAddress", ServerAddress);

        if (EnabledSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", Enabled);

        if (SupportedModesSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "SupportedModes", SupportedModes);

        if (AllowedModesSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "AllowedModes", AllowedModes);

        if (AgentNumberSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "AgentNumber", AgentNumber);

        if (IsConnectedSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "IsConnected", IsConnected);

        if (LastErrorMessageSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "LastErrorMessage", LastErrorMessage);

        if (CertificateSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "Certificate", Certificate);

        if (PrioritySet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "Priority", Priority);

        if (ServerVersionSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "ServerVersion", ServerVersion);

        if (ConfigurationReportSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "ConfigurationReport", ConfigurationReport);

        if (UpdateStatusSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "UpdateStatus", UpdateStatus);

        if (UpdateLogSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "UpdateLog", UpdateLog);

        if (ConnectionOptionsSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "ConnectionOptions", ConnectionOptions);

        if (CertificateIdentitySet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "CertificateIdentity", CertificateIdentity);

        if (ValidateCertificateSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "ValidateCertificate", ValidateCertificate);
        #endregion

		#region Related Collections
        // Collections are written after all properties. They go through the getters, so a flagged
        // null collection comes out as an empty one.
        if (CredentialProfilesSet)
            WriteRelatedCollection(context, writer, "CredentialProfiles", CredentialProfiles);

        if (JobVariablesSet)
            WriteRelatedCollection(context, writer, "JobVariables", JobVariables);
        #endregion

        // Runs last, so anything it writes follows the generated collections.
        CustomWriteXml(context, writer);
    }
    #endregion
    #endregion
}
}
