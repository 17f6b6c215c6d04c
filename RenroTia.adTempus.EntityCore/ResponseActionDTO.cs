/*
 * An abstract DTO for a response action: a nullable sequence, an enabled flag, extension ID and
 * data, a description override, a name and a related Response. Every value sits in a private field
 * paired with a public Set flag; the setters and TryReadXml raise the flag, and WriteXml writes
 * only flagged values, followed by the Response. SetSequenceNumber assigns Sequence only when the
 * number differs, so repeating the same number does not raise SequenceSet. Elements that neither
 * the base class nor the switch claims go to CustomReadXml.
 */
using RenroTia.adTempus.Shared;
using System.Xml;
using System.Xml.Serialization;

namespace RenroTia.adTempus.EntityCore
{
public abstract partial class ResponseActionDTO : ADTObjectDTO, IXmlSerializable, ISequencedCollectionMember
{
	#region Private Variables
	/// <summary>
	/// Because the value is nullable, null counts as unequal to every number in SetSequenceNumber's
	/// comparison.
	/// </summary>
	private System.Nullable<System.Int32> m_Sequence;
	public System.Boolean SequenceSet;
	
	/// <summary>
	/// As with the other flags, false is returned both when Enabled is unset and when it was set to
	/// false; EnabledSet tells the two apart for WriteXml.
	/// </summary>
	private System.Boolean m_Enabled;
	public System.Boolean EnabledSet;
	
	private System.String m_UserInterfaceExtensionID;
	public System.Boolean UserInterfaceExtensionIDSet;
	
	private System.String m_UserInterfaceExtensionData;
	public System.Boolean UserInterfaceExtensionDataSet;
	
	private System.String m_DescriptionOverride;
	public System.Boolean DescriptionOverrideSet;
	
	private System.String m_Name;
	public System.Boolean NameSet;
	
	#endregion
	#region Public Properties
	public System.Nullable<System.Int32> Sequence
	{
		get
		{
			return m_Sequence;
		}
		set
		{
			m_Sequence = value;
			SequenceSet = true;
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
	
	public System.String UserInterfaceExtensionID
	{
		get
		{
			return m_UserInterfaceExtensionID;
		}
		set
		{
			m_UserInterfaceExtensionID = value;
			UserInterfaceExtensionIDSet = true;
		}
	}
	
	public System.String UserInterfaceExtensionData
	{
		get
		{
			return m_UserInterfaceExtensionData;
		}
		set
		{
			m_UserInterfaceExtensionData = value;
			UserInterfaceExtensionDataSet = true;
		}
	}
	
	public System.String DescriptionOverride
	{
		get
		{
			return m_DescriptionOverride;
		}
		set
		{
			m_DescriptionOverride = value;
			DescriptionOverrideSet = true;
		}
	}
	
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
	
	#endregion
    #region Constructors
    #region Default Constructor
    public ResponseActionDTO()
        : base()
    {
    }
    #endregion
    #endregion
    #region Public Methods
    #region SetSequenceNumber
    /// <summary>
    /// Compares the int with the nullable Sequence. When Sequence is null or holds a different
    /// number, the property setter runs and raises SequenceSet; when they are equal, nothing
    /// changes. For example, with Sequence null, passing 2 gives Sequence 2 with SequenceSet true,
    /// and passing 2 again leaves both as they are.
    /// </summary>
    public void SetSequenceNumber(string ParentNavigatorName, int newSequenceNumber)
    {
        if (newSequenceNumber != Sequence)
        {
            Sequence = newSequenceNumber;
        }
    }
    #endregion

    public override string ClassKeyName
	{
		get { return "ResponseAction"; }
    }                     
	#endregion
	#region Related Collections
	/// <summary>
	/// ResponseDTO.Actions holds ResponseActionDTO items, so a Response and its actions can refer
	/// to each other through this property.
	/// </summary>
	private ResponseDTO m_Response;
	public System.Boolean ResponseSet;
	
	#region Public Properties
	public ResponseDTO Response
	{
		get
		{
			return m_Response;
		}
		set
		{
			m_Response = value;
			ResponseSet = true;
		}
	}
	
	#endregion
	#endregion
    #region Override Methods
    #region ReadXML
    protected override bool TryReadXml(DTOSerializationContext context, System.Xml.XmlReader reader)
    {
        if (base.TryReadXml(context, reader))
        {
            return true;
        }

        // Cases match on the element's local name, so the element order in the XML does not
        // matter. Each case sets the field and raises its flag directly, just as the setter would.
        switch (reader.LocalName)
        {
            #region Properties
            case "Sequence":
                m_Sequence = XmlUtil.ReadValue(reader, Sequence);
                SequenceSet = true;
                return true;
            case "Enabled":
                m_Enabled = XmlUtil.ReadValue(reader, Enabled);
                EnabledSet = true;
                return true;
            case "UserInterfaceExtensionID":
                m_UserInterfaceExtensionID = XmlUtil.ReadValue(reader, UserInterfaceExtensionID);
                UserInterfaceExtensionIDSet = true;
                return true;
            case "UserInterfaceExtensionData":
                m_UserInterfaceExtensionData = XmlUtil.ReadValue(reader, UserInterfaceExtensionData);
                UserInterfaceExtensionDataSet = true;
                return true;
            case "DescriptionOverride":
                m_DescriptionOverride = XmlUtil.ReadValue(reader, DescriptionOverride);
                DescriptionOverrideSet = true;
                return true;
            case "Name":
                m_Name = XmlUtil.ReadValue(reader, Name);
                NameSet = true;
                return true;
            #endregion
            #region Related Collections
            // ReadRelatedDTO fills m_Response and ResponseSet through out parameters.
            case "Response":
                ReadRelatedDTO(context, reader, "Response", out m_Response, out ResponseSet);
                return true;
            #endregion
            default:
                return CustomReadXml(context, reader);
        }
	}
	#endregion
	#region WriteXml
	public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
    {
        // An object already in context.WrittenObjects is written only as a ref attribute with its
        // UniqueID. For example, a Response that is met again through an action's Response
        // property is written as a ref rather than in full.
        if (context.WrittenObjects.Contains(this))
        {
            writer.WriteAttributeString("ref", UniqueID.ToString());
            return;
        }

        base.WriteXml(context, writer);

		// A reference DTO carries only what base.WriteXml wrote.
		if (IsReference)
		{
			return;
		}

		#region Properties
        // Each property is written only when its flag is raised, using TargetDTOVersion; an unset
        // property leaves no element.
        if (SequenceSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "Sequence", Sequence);

        if (EnabledSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", Enabled);

        if (UserInterfaceExtensionIDSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "UserInterfaceExtensionID", UserInterfaceExtensionID);

        if (UserInterfaceExtensionDataSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "UserInterfaceExtensionData", UserInterfaceExtensionData);

        if (DescriptionOverrideSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "DescriptionOverride", DescriptionOverride);

        if (NameSet)
            XmlUtil.WriteValue(writer, TargetDTOVersion, "Name", Name);
        #endregion

		#region Related Collections
        // The related Response is written after all the scalar properties.
        if (ResponseSet)
            WriteRelatedDTO(context, writer, "Response", Response);
        #endregion

    }
    #endregion
    #endregion
}
}
