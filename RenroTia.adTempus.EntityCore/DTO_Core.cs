using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;
namespace RenroTia.adTempus.EntityCore {
/// <summary>DTO for ConditionStatus (ConditionStatus)</summary>
public class ConditionStatusDTO:ADTObjectDTO, IXmlSerializable {
  private Guid? m_ExecutionHistoryItemOID;
  /// <summary>Determines whether the ExecutionHistoryItemOID property has been loaded into this DTO</summary>
  public bool ExecutionHistoryItemOIDSet;
  /// <summary>Gets or sets the ExecutionHistoryItemOID property for this DTO</summary>
  public Guid? ExecutionHistoryItemOID { get { return m_ExecutionHistoryItemOID; } set { m_ExecutionHistoryItemOID = value; ExecutionHistoryItemOIDSet = true; } }
  private Guid m_ConditionOID;
  /// <summary>Determines whether the ConditionOID property has been loaded into this DTO</summary>
  public bool ConditionOIDSet;
  /// <summary>Gets or sets the ConditionOID property for this DTO</summary>
  public Guid ConditionOID { get { return m_ConditionOID; } set { m_ConditionOID = value; ConditionOIDSet = true; } }
  private Guid? m_ExecutionHistoryStepOID;
  /// <summary>Determines whether the ExecutionHistoryStepOID property has been loaded into this DTO</summary>
  public bool ExecutionHistoryStepOIDSet;
  /// <summary>Gets or sets the ExecutionHistoryStepOID property for this DTO</summary>
  public Guid? ExecutionHistoryStepOID { get { return m_ExecutionHistoryStepOID; } set { m_ExecutionHistoryStepOID = value; ExecutionHistoryStepOIDSet = true; } }
  private string m_ConditionDescription;
  /// <summary>Determines whether the ConditionDescription property has been loaded into this DTO</summary>
  public bool ConditionDescriptionSet;
  /// <summary>Gets or sets the ConditionDescription property for this DTO</summary>
  public string ConditionDescription { get { return m_ConditionDescription; } set { m_ConditionDescription = value; ConditionDescriptionSet = true; } }
  private ConditionState m_ConditionStatus;
  /// <summary>Determines whether the ConditionStatus property has been loaded into this DTO</summary>
  public bool ConditionStatusSet;
  /// <summary>Gets or sets the ConditionStatus property for this DTO</summary>
  public ConditionState ConditionStatus { get { return m_ConditionStatus; } set { m_ConditionStatus = value; ConditionStatusSet = true; } }
  private string m_AdditionalInformation;
  /// <summary>Determines whether the AdditionalInformation property has been loaded into this DTO</summary>
  public bool AdditionalInformationSet;
  /// <summary>Gets or sets the AdditionalInformation property for this DTO</summary>
  public string AdditionalInformation { get { return m_AdditionalInformation; } set { m_AdditionalInformation = value; AdditionalInformationSet = true; } }

  /// <summary>Default constructor that initializes this DTO with default values</summary>
  public ConditionStatusDTO() {}
  /// <summary>Gets the key name of this DTO as it is identified during serialization</summary>
  public override string ClassKeyName { 
    // This key is the name the DTO is identified by during serialization, so changing it changes
    // the serialized form.
    get { return "ConditionStatus"; } 
  }
  /// <summary>Gets the ClassID for this DTO</summary>
  [IgnoreDataMember]
  [XmlIgnore]
  public override ClassID CID { 
    get {
      return ClassID.ConditionStatus; 
    } 
  }
  private ExecutionHistoryItemDTO m_ExecutionHistoryItem;
  /// <summary>Determines whether the ExecutionHistoryItem property has been loaded into this DTO</summary>
  public bool ExecutionHistoryItemSet;
  /// <summary>Gets or sets the ExecutionHistoryItem property for this DTO</summary>
  public ExecutionHistoryItemDTO ExecutionHistoryItem { get { return m_ExecutionHistoryItem; } set { m_ExecutionHistoryItem = value; ExecutionHistoryItemSet = true; } }
  private ExecutionHistoryStepDTO m_ExecutionHistoryStep;
  /// <summary>Determines whether the ExecutionHistoryStep property has been loaded into this DTO</summary>
  public bool ExecutionHistoryStepSet;
  /// <summary>Gets or sets the ExecutionHistoryStep property for this DTO</summary>
  public ExecutionHistoryStepDTO ExecutionHistoryStep { get { return m_ExecutionHistoryStep; } set { m_ExecutionHistoryStep = value; ExecutionHistoryStepSet = true; } }

  /// <summary>
  /// Reads the xml data for this object from the given XmlReader
  /// </summary>
  /// <param name="context">The current serialization context</param>
  /// <param name="reader">XmlReader that is currently open and contains unread xml data for this object</param>
  protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader) {
    // The base class gets first chance at each element, so an element name it handles is never
    // seen by the switch below even if a case here has the same name.
    if (base.TryReadXml(context, reader)) return true;

    switch(reader.LocalName) {
      case "ExecutionHistoryItemOID":
        // The field is assigned directly rather than through the property, and the Set flag is
        // raised by hand; the current property value is passed to ReadValue and picks the overload
        // for the field's type.
        m_ExecutionHistoryItemOID = XmlUtil.ReadValue(reader, ExecutionHistoryItemOID); ExecutionHistoryItemOIDSet = true;
      return true;
      case "ConditionOID":
        m_ConditionOID = XmlUtil.ReadValue(reader, ConditionOID); ConditionOIDSet = true;
      return true;
      case "ExecutionHistoryStepOID":
        m_ExecutionHistoryStepOID = XmlUtil.ReadValue(reader, ExecutionHistoryStepOID); ExecutionHistoryStepOIDSet = true;
      return true;
      case "ConditionDescription":
        m_ConditionDescription = XmlUtil.ReadValue(reader, ConditionDescription); ConditionDescriptionSet = true;
      return true;
      case "ConditionStatus":
        m_ConditionStatus = XmlUtil.ReadValue(reader, ConditionStatus); ConditionStatusSet = true;
      return true;
      case "AdditionalInformation":
        m_AdditionalInformation = XmlUtil.ReadValue(reader, AdditionalInformation); AdditionalInformationSet = true;
      return true;
      case "ExecutionHistoryItem":
        // The related DTO is read through ReadRelatedDTO, which assigns both the backing field and
        // its Set flag through out parameters.
        ReadRelatedDTO<ExecutionHistoryItemDTO>(context, reader, "ExecutionHistoryItem", out m_ExecutionHistoryItem, out ExecutionHistoryItemSet);
      return true;
      case "ExecutionHistoryStep":
        ReadRelatedDTO<ExecutionHistoryStepDTO>(context, reader, "ExecutionHistoryStep", out m_ExecutionHistoryStep, out ExecutionHistoryStepSet);
      return true;
      default:
        // Element names not matched here go to CustomReadXml, which subclasses override to read
        // extra data; its return value tells the caller whether the element was used.
        return CustomReadXml(context, reader);
    }
  }


	/// <summary>
  /// Writes the xml representation of this object to the given XmlWriter
  /// </summary>
  /// <param name="context">The current serialization context</param>
  /// <param name="writer">XmlWriter that is currently open and can be written to</param>

  public override void WriteXml(DTOSerializationContext context, XmlWriter writer) {
    // An object already in WrittenObjects is emitted only as a "ref" attribute carrying its
    // UniqueID, so an object reached twice in one graph is written in full once and later
    // occurrences point back to it; this check must stay ahead of base.WriteXml, which is where
    // the object would otherwise be written out again.
    if (context.WrittenObjects.Contains(this)) {
        writer.WriteAttributeString("ref", UniqueID.ToString());
        return;
    }

    base.WriteXml(context, writer);
    // When the base writer marks this DTO as a reference, no field elements follow, so a reader
    // sees only the identity written by the base class.
    if (IsReference) return;

    // Each field is written only when its Set flag is true, so a DTO that was partly loaded sends
    // just the loaded fields and the receiver cannot mistake an unloaded field for a default value
    // such as Guid.Empty or null.
    if (ExecutionHistoryItemOIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionHistoryItemOID", ExecutionHistoryItemOID);
    if (ConditionOIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ConditionOID", ConditionOID);
    if (ExecutionHistoryStepOIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionHistoryStepOID", ExecutionHistoryStepOID);
    if (ConditionDescriptionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ConditionDescription", ConditionDescription);
    if (ConditionStatusSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "ConditionStatus", ConditionStatus);
    if (AdditionalInformationSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "AdditionalInformation", AdditionalInformation);
    // Related DTOs are written through WriteRelatedDTO with the same context, so a related object
    // already written in this pass can be sent as a reference rather than in full.
    if (ExecutionHistoryItemSet) WriteRelatedDTO(context, writer, "ExecutionHistoryItem", ExecutionHistoryItem);
    if (ExecutionHistoryStepSet) WriteRelatedDTO(context, writer, "ExecutionHistoryStep", ExecutionHistoryStep);


    // Custom data is written last, after every standard field, so subclass extras always follow
    // the generated elements.
    CustomWriteXml(context, writer);
  } // WriteXml


} // class ConditionStatusDTO
} // namespace RenroTia.adTempus.EntityCore
namespace RenroTia.adTempus.EntityCore {
/// <summary>DTO for CredentialProfile</summary>
public class CredentialProfileDTO:ADTObjectDTO, IXmlSerializable {
  private string m_UserID = null;
  /// <summary>Determines whether the UserID property has been loaded into this DTO</summary>
  public bool UserIDSet;
  /// <summary>Gets or sets the UserID property for this DTO</summary>
  public string UserID { get { return m_UserID; } set { m_UserID = value; UserIDSet = true; } }
  private string m_EncryptedPassword = null;
  /// <summary>Determines whether the EncryptedPassword property has been loaded into this DTO</summary>
  public bool EncryptedPasswordSet;
  /// <summary>Gets or sets the EncryptedPassword property for this DTO</summary>
  public string EncryptedPassword { get { return m_EncryptedPassword; } set { m_EncryptedPassword = value; EncryptedPasswordSet = true; EncryptedPasswordHasValue = !String.IsNullOrEmpty(value);} }
  /// <summary> Determines whether the EncryptedPassword property has a value.</summary>
  public bool EncryptedPasswordHasValue = false;
  private string m_CredentialType;
  /// <summary>Determines whether the CredentialType property has been loaded into this DTO</summary>
  public bool CredentialTypeSet;
  /// <summary>Gets or sets the CredentialType property for this DTO</summary>
  public string CredentialType { get { return m_CredentialType; } set { m_CredentialType = value; CredentialTypeSet = true; } }
  private string m_CredentialSelector;
  /// <summary>Determines whether the CredentialSelector property has been loaded into this DTO</summary>
  public bool CredentialSelectorSet;
  /// <summary>Gets or sets the CredentialSelector property for this DTO</summary>
  public string CredentialSelector { get { return m_CredentialSelector; } set { m_CredentialSelector = value; CredentialSelectorSet = true; } }
  private string m_CredentialTypeDisplay;
  /// <summary>Determines whether the CredentialTypeDisplay property has been loaded into this DTO</summary>
  public bool CredentialTypeDisplaySet;
  /// <summary>Gets or sets the CredentialTypeDisplay property for this DTO</summary>
  public string CredentialTypeDisplay { get { return m_CredentialTypeDisplay; } set { m_CredentialTypeDisplay = value; CredentialTypeDisplaySet = true; } }
  private bool m_IsLocalSystem = false;
  /// <summary>Determines whether the IsLocalSystem property has been loaded into this DTO</summary>
  public bool IsLocalSystemSet;
  /// <summary>Gets or sets the IsLocalSystem property for this DTO</summary>
  public bool IsLocalSystem { get { return m_IsLocalSystem; } set { m_IsLocalSystem = value; IsLocalSystemSet = true; } }
  private bool m_IssueExpirationAlerts = false;
  /// <summary>Determines whether the IssueExpirationAlerts property has been loaded into this DTO</summary>
  public bool IssueExpirationAlertsSet;
  /// <summary>Gets or sets the IssueExpirationAlerts property for this DTO</summary>
  public bool IssueExpirationAlerts { get { return m_IssueExpirationAlerts; } set { m_IssueExpirationAlerts = value; IssueExpirationAlertsSet = true; } }
  private DateTime? m_PasswordExpirationDate;
  /// <summary>Determines whether the PasswordExpirationDate property has been loaded into this DTO</summary>
  public bool PasswordExpirationDateSet;
  /// <summary>Gets or sets the PasswordExpirationDate property for this DTO</summary>
  public DateTime? PasswordExpirationDate { get { return m_PasswordExpirationDate; } set { m_PasswordExpirationDate = value; PasswordExpirationDateSet = true; } }
  private int m_PasswordExpirationDays = 0;
  /// <summary>Determines whether the PasswordExpirationDays property has been loaded into this DTO</summary>
  public bool PasswordExpirationDaysSet;
  /// <summary>Gets or sets the PasswordExpirationDays property for this DTO</summary>
  public int PasswordExpirationDays { get { return m_PasswordExpirationDays; } set { m_PasswordExpirationDays = value; PasswordExpirationDaysSet = true; } }
  private bool m_CanImpersonateSystem = false;
  /// <summary>Determines whether the CanImpersonateSystem property has been loaded into this DTO</summary>
  public bool CanImpersonateSystemSet;
  /// <summary>Gets or sets the CanImpersonateSystem property for this DTO</summary>
  public bool CanImpersonateSystem { get { return m_CanImpersonateSystem; } set { m_CanImpersonateSystem = value; CanImpersonateSystemSet = true; } }
  private DateTime? m_LastPasswordChange;
  /// <summary>Determines whether the LastPasswordChange property has been loaded into this DTO</summary>
  public bool LastPasswordChangeSet;
  /// <summary>Gets or sets the LastPasswordChange property for this DTO</summary>
  public DateTime? LastPasswordChange { get { return m_LastPasswordChange; } set { m_LastPasswordChange = value; LastPasswordChangeSet = true; } }

  /// <summary>Default constructor that initializes this DTO with default values</summary>
  public CredentialProfileDTO() {}
  /// <summary>Gets the key name of this DTO as it is identified during serialization</summary>
  public override string ClassKeyName { 
    // This key names the class in serialized data; it must match what readers expect.
    get { return "CredentialProfile"; } 
  }
  /// <summary>Gets the ClassID for this DTO</summary>
  [IgnoreDataMember]
  [XmlIgnore]
  public override ClassID CID { 
    get {
      return ClassID.CredentialProfile; 
    } 
  }
  private DTOCollection<RemoteAgentCredentialProfileDTO> m_AgentProfiles;
  /// <summary>Determines whether the AgentProfiles property has been loaded into this DTO</summary>
  public bool AgentProfilesSet;
  /// <summary>Gets or sets the AgentProfiles property for this DTO</summary>
  public DTOCollection<RemoteAgentCredentialProfileDTO> AgentProfiles { 
    // The first read of AgentProfiles creates an empty collection and marks it loaded, so merely
    // reading the property causes an empty AgentProfiles element to be written later.
    get {
      if (m_AgentProfiles == null) { 
        m_AgentProfiles = new DTOCollection<RemoteAgentCredentialProfileDTO>();
        AgentProfilesSet = true; 
      }
      return m_AgentProfiles; 
    } 
    set { m_AgentProfiles = value; AgentProfilesSet = true; }
  }

  /// <summary>
  /// Reads the xml data for this object from the given XmlReader
  /// </summary>
  /// <param name="context">The current serialization context</param>
  /// <param name="reader">XmlReader that is currently open and contains unread xml data for this object</param>
  protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader) {
    if (base.TryReadXml(context, reader)) return true;

    switch(reader.LocalName) {
      case "UserID":
        m_UserID = XmlUtil.ReadValue(reader, UserID); UserIDSet = true;
      return true;
      case "EncryptedPassword":
        // The backing field is assigned here, not the property, so EncryptedPasswordHasValue is
        // not recomputed from the text read and keeps whatever value was read from its own
        // element.
        m_EncryptedPassword = XmlUtil.ReadValue(reader, EncryptedPassword); EncryptedPasswordSet = true;
      return true;
      case "EncryptedPasswordHasValue": 
        // Reading this element sets the flag straight from the XML without touching
        // EncryptedPassword, so the flag can be true while the password field stays null; if the
        // element is missing or empty, false is passed as the fallback.
        EncryptedPasswordHasValue = XmlUtil.ReadValue(reader, false);
      return true;
      case "CredentialType":
        m_CredentialType = XmlUtil.ReadValue(reader, CredentialType); CredentialTypeSet = true;
      return true;
      case "CredentialSelector":
        m_CredentialSelector = XmlUtil.ReadValue(reader, CredentialSelector); CredentialSelectorSet = true;
      return true;
      case "CredentialTypeDisplay":
        m_CredentialTypeDisplay = XmlUtil.ReadValue(reader, CredentialTypeDisplay); CredentialTypeDisplaySet = true;
      return true;
      case "IsLocalSystem":
        m_IsLocalSystem = XmlUtil.ReadValue(reader, IsLocalSystem); IsLocalSystemSet = true;
      return true;
      case "IssueExpirationAlerts":
        m_IssueExpirationAlerts = XmlUtil.ReadValue(reader, IssueExpirationAlerts); IssueExpirationAlertsSet = true;
      return true;
      case "PasswordExpirationDate":
        m_PasswordExpirationDate = XmlUtil.ReadValue(reader, PasswordExpirationDate); PasswordExpirationDateSet = true;
      return true;
      case "PasswordExpirationDays":
        m_PasswordExpirationDays = XmlUtil.ReadValue(reader, PasswordExpirationDays); PasswordExpirationDaysSet = true;
      return true;
      case "CanImpersonateSystem":
        m_CanImpersonateSystem = XmlUtil.ReadValue(reader, CanImpersonateSystem); CanImpersonateSystemSet = true;
      return true;
      case "LastPasswordChange":
        m_LastPasswordChange = XmlUtil.ReadValue(reader, LastPasswordChange); LastPasswordChangeSet = true;
      return true;
      case "AgentProfiles":
        // The collection and its Set flag are assigned together through out parameters by
        // ReadRelatedCollection.
        ReadRelatedCollection<RemoteAgentCredentialProfileDTO>(context, reader, "AgentProfiles", out m_AgentProfiles, out AgentProfilesSet);
      return true;
      default:
        return CustomReadXml(context, reader);
    }
  }


	/// <summary>
  /// Writes the xml representation of this object to the given XmlWriter
  /// </summary>
  /// <param name="context">The current serialization context</param>
  /// <param name="writer">XmlWriter that is currently open and can be written to</param>

  public override void WriteXml(DTOSerializationContext context, XmlWriter writer) {
    // Same reference rule as the other DTOs: the second and later visits in one pass write only
    // the "ref" attribute.
    if (context.WrittenObjects.Contains(this)) {
        writer.WriteAttributeString("ref", UniqueID.ToString());
        return;
    }

    base.WriteXml(context, writer);
    if (IsReference) return;

    if (UserIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "UserID", UserID);
    if (EncryptedPasswordSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "EncryptedPassword", EncryptedPassword);
    // EncryptedPasswordHasValue is written on every full write, even when EncryptedPassword was
    // not loaded, so a receiver can tell whether a password exists without the password text
    // itself being sent.
    XmlUtil.WriteValue(writer, TargetDTOVersion, "EncryptedPasswordHasValue", EncryptedPasswordHasValue);
    if (CredentialTypeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CredentialType", CredentialType);
    if (CredentialSelectorSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CredentialSelector", CredentialSelector);
    if (CredentialTypeDisplaySet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CredentialTypeDisplay", CredentialTypeDisplay);
    if (IsLocalSystemSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "IsLocalSystem", IsLocalSystem);
    if (IssueExpirationAlertsSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "IssueExpirationAlerts", IssueExpirationAlerts);
    if (PasswordExpirationDateSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "PasswordExpirationDate", PasswordExpirationDate);
    if (PasswordExpirationDaysSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "PasswordExpirationDays", PasswordExpirationDays);
    if (CanImpersonateSystemSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CanImpersonateSystem", CanImpersonateSystem);
    if (LastPasswordChangeSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "LastPasswordChange", LastPasswordChange);
    // AgentProfiles is checked through its Set flag first, so the lazy getter does not run and a
    // collection that was never touched is not written.
    if (AgentProfilesSet) WriteRelatedCollection<RemoteAgentCredentialProfileDTO>(context, writer, "AgentProfiles", AgentProfiles);


    CustomWriteXml(context, writer);
  } // WriteXml


} // class CredentialProfileDTO
} // namespace RenroTia.adTempus.EntityCore
namespace RenroTia.adTempus.EntityCore {
/// <summary>DTO for CustomAction</summary>
public class CustomActionDTO:ResponseActionDTO, IXmlSerializable {
  private string m_CustomObjectTypeID;
  /// <summary>Determines whether the CustomObjectTypeID property has been loaded into this DTO</summary>
  public bool CustomObjectTypeIDSet;
  /// <summary>Gets or sets the CustomObjectTypeID property for this DTO</summary>
  public string CustomObjectTypeID { get { return m_CustomObjectTypeID; } set { m_CustomObjectTypeID = value; CustomObjectTypeIDSet = true; } }
  private string m_CustomObjectDescription;
  /// <summary>Determines whether the CustomObjectDescription property has been loaded into this DTO</summary>
  public bool CustomObjectDescriptionSet;
  /// <summary>Gets or sets the CustomObjectDescription property for this DTO</summary>
  public string CustomObjectDescription { get { return m_CustomObjectDescription; } set { m_CustomObjectDescription = value; CustomObjectDescriptionSet = true; } }
  private string m_SerializedCustomObjectDefinition;
  /// <summary>Determines whether the SerializedCustomObjectDefinition property has been loaded into this DTO</summary>
  public bool SerializedCustomObjectDefinitionSet;
  /// <summary>Gets or sets the SerializedCustomObjectDefinition property for this DTO</summary>
  public string SerializedCustomObjectDefinition { get { return m_SerializedCustomObjectDefinition; } set { m_SerializedCustomObjectDefinition = value; SerializedCustomObjectDefinitionSet = true; } }
  private int m_CustomObjectVersion;
  /// <summary>Determines whether the CustomObjectVersion property has been loaded into this DTO</summary>
  public bool CustomObjectVersionSet;
  /// <summary>Gets or sets the CustomObjectVersion property for this DTO</summary>
  public int CustomObjectVersion { get { return m_CustomObjectVersion; } set { m_CustomObjectVersion = value; CustomObjectVersionSet = true; } }

  /// <summary>Default constructor that initializes this DTO with default values</summary>
  public CustomActionDTO() {}
  /// <summary>Gets the key name of this DTO as it is identified during serialization</summary>
  public override string ClassKeyName { 
    // This key names the class in serialized data; it must match what readers expect.
    get { return "CustomAction"; } 
  }
  /// <summary>Gets the ClassID for this DTO</summary>
  [IgnoreDataMember]
  [XmlIgnore]
  public override ClassID CID { 
    get {
      return ClassID.CustomAction; 
    } 
  }
  /// <summary>
  /// Reads the xml data for this object from the given XmlReader
  /// </summary>
  /// <param name="context">The current serialization context</param>
  /// <param name="reader">XmlReader that is currently open and contains unread xml data for this object</param>
  protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader) {
    if (base.TryReadXml(context, reader)) return true;

    switch(reader.LocalName) {
      case "CustomObjectTypeID":
        m_CustomObjectTypeID = XmlUtil.ReadValue(reader, CustomObjectTypeID); CustomObjectTypeIDSet = true;
      return true;
      case "CustomObjectDescription":
        m_CustomObjectDescription = XmlUtil.ReadValue(reader, CustomObjectDescription); CustomObjectDescriptionSet = true;
      return true;
      case "SerializedCustomObjectDefinition":
        m_SerializedCustomObjectDefinition = XmlUtil.ReadValue(reader, SerializedCustomObjectDefinition); SerializedCustomObjectDefinitionSet = true;
      return true;
      case "CustomObjectVersion":
        m_CustomObjectVersion = XmlUtil.ReadValue(reader, CustomObjectVersion); CustomObjectVersionSet = true;
      return true;
      default:
        return CustomReadXml(context, reader);
    }
  }


  /// <summary>
  /// Writes the xml representation of this object to the given XmlWriter
  /// </summary>
  /// <param name="context">The current serialization context</param>
  /// <param name="writer">XmlWriter that is currently open and can be written to</param>
  public override void WriteXml(DTOSerializationContext context, XmlWriter writer) {
    // Objects already written in this pass are emitted as a "ref" attribute only.
    if (context.WrittenObjects.Contains(this)) {
        writer.WriteAttributeString("ref", UniqueID.ToString());
        return;
    }

    base.WriteXml(context, writer);
    if (IsReference) return;

    if (CustomObjectTypeIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomObjectTypeID", CustomObjectTypeID);
    if (CustomObjectDescriptionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomObjectDescription", CustomObjectDescription);
    if (SerializedCustomObjectDefinitionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SerializedCustomObjectDefinition", SerializedCustomObjectDefinition);
    if (CustomObjectVersionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomObjectVersion", CustomObjectVersion);


    CustomWriteXml(context, writer);
  } // WriteXml

  /// <summary>
  /// ReferencedObjects is outside the Set-flag scheme: null means the element is left out on write,
  /// and a non-null list, even an empty one, is written.
  /// </summary>
  public List<OID> ReferencedObjects;

  /// <summary>
  /// Reads custom xml data (when custom data exists in the xml file) for this object from the given 
  /// XmlReader
  /// </summary>
  /// <param name="context">The current serialization context</param>
  /// <param name="reader">XmlReader that is currently open and contains unread xml data for this object</param>
  protected override bool CustomReadXml(DTOSerializationContext context, XmlReader reader) {
    // This element is only reached after base.TryReadXml and the generated switch have both passed
    // on it.
    if (reader.LocalName == "ReferencedObjects") {
      ReferencedObjects = XmlUtil.ReadList<OID>(reader); 
      return true;
    }
    return base.CustomReadXml(context, reader);
  }
  /// <summary>
  /// Writes the xml representation of this object to the given XmlWriter
  /// </summary>
  /// <param name="context">The current serialization context</param>
  /// <param name="writer">XmlWriter that is currently open and can be written to</param>
  protected override void CustomWriteXml(DTOSerializationContext context, XmlWriter writer) {
    // Base custom data is written before ReferencedObjects, so the element order is base extras
    // first, then this list.
    base.CustomWriteXml(context, writer);
    if (ReferencedObjects != null) {
      XmlUtil.WriteList<OID>(writer,"ReferencedObjects",ReferencedObjects);
    }
  }
} // class CustomActionDTO
} // namespace RenroTia.adTempus.EntityCore
namespace RenroTia.adTempus.EntityCore {
/// <summary>DTO for CustomCondition</summary>
public class CustomConditionDTO:ConditionDTO, IXmlSerializable {
  private string m_CustomObjectTypeID;
  /// <summary>Determines whether the CustomObjectTypeID property has been loaded into this DTO</summary>
  public bool CustomObjectTypeIDSet;
  /// <summary>Gets or sets the CustomObjectTypeID property for this DTO</summary>
  public string CustomObjectTypeID { get { return m_CustomObjectTypeID; } set { m_CustomObjectTypeID = value; CustomObjectTypeIDSet = true; } }
  private string m_CustomObjectDescription;
  /// <summary>Determines whether the CustomObjectDescription property has been loaded into this DTO</summary>
  public bool CustomObjectDescriptionSet;
  /// <summary>Gets or sets the CustomObjectDescription property for this DTO</summary>
  public string CustomObjectDescription { get { return m_CustomObjectDescription; } set { m_CustomObjectDescription = value; CustomObjectDescriptionSet = true; } }
  private string m_SerializedCustomObjectDefinition;
  /// <summary>Determines whether the SerializedCustomObjectDefinition property has been loaded into this DTO</summary>
  public bool SerializedCustomObjectDefinitionSet;
  /// <summary>Gets or sets the SerializedCustomObjectDefinition property for this DTO</summary>
  public string SerializedCustomObjectDefinition { get { return m_SerializedCustomObjectDefinition; } set { m_SerializedCustomObjectDefinition = value; SerializedCustomObjectDefinitionSet = true; } }
  private int m_CustomObjectVersion;
  /// <summary>Determines whether the CustomObjectVersion property has been loaded into this DTO</summary>
  public bool CustomObjectVersionSet;
  /// <summary>Gets or sets the CustomObjectVersion property for this DTO</summary>
  public int CustomObjectVersion { get { return m_CustomObjectVersion; } set { m_CustomObjectVersion = value; CustomObjectVersionSet = true; } }

  /// <summary>Default constructor that initializes this DTO with default values</summary>
  public CustomConditionDTO() {}
  /// <summary>Gets the key name of this DTO as it is identified during serialization</summary>
  public override string ClassKeyName { 
    // This key names the class in serialized data; it must match what readers expect.
    get { return "CustomCondition"; } 
  }
  /// <summary>Gets the ClassID for this DTO</summary>
  [IgnoreDataMember]
  [XmlIgnore]
  public override ClassID CID { 
    get {
      return ClassID.CustomCondition; 
    } 
  }
  /// <summary>
  /// Reads the xml data for this object from the given XmlReader
  /// </summary>
  /// <param name="context">The current serialization context</param>
  /// <param name="reader">XmlReader that is currently open and contains unread xml data for this object</param>
  protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader) {
    if (base.TryReadXml(context, reader)) return true;

    switch(reader.LocalName) {
      case "CustomObjectTypeID":
        m_CustomObjectTypeID = XmlUtil.ReadValue(reader, CustomObjectTypeID); CustomObjectTypeIDSet = true;
      return true;
      case "CustomObjectDescription":
        m_CustomObjectDescription = XmlUtil.ReadValue(reader, CustomObjectDescription); CustomObjectDescriptionSet = true;
      return true;
      case "SerializedCustomObjectDefinition":
        m_SerializedCustomObjectDefinition = XmlUtil.ReadValue(reader, SerializedCustomObjectDefinition); SerializedCustomObjectDefinitionSet = true;
      return true;
      case "CustomObjectVersion":
        m_CustomObjectVersion = XmlUtil.ReadValue(reader, CustomObjectVersion); CustomObjectVersionSet = true;
      return true;
      default:
        return CustomReadXml(context, reader);
    }
  }


  /// <summary>
  /// Writes the xml representation of this object to the given XmlWriter
  /// </summary>
  /// <param name="context">The current serialization context</param>
  /// <param name="writer">XmlWriter that is currently open and can be written to</param>
  public override void WriteXml(DTOSerializationContext context, XmlWriter writer) {
    // Objects already written in this pass are emitted as a "ref" attribute only.
    if (context.WrittenObjects.Contains(this)) {
        writer.WriteAttributeString("ref", UniqueID.ToString());
        return;
    }

    base.WriteXml(context, writer);
    if (IsReference) return;

    if (CustomObjectTypeIDSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomObjectTypeID", CustomObjectTypeID);
    if (CustomObjectDescriptionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomObjectDescription", CustomObjectDescription);
    if (SerializedCustomObjectDefinitionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "SerializedCustomObjectDefinition", SerializedCustomObjectDefinition);
    if (CustomObjectVersionSet) XmlUtil.WriteValue(writer, TargetDTOVersion, "CustomObjectVersion", CustomObjectVersion);


    CustomWriteXml(context, writer);
  } // WriteXml

  /// <summary>
  /// Same rule as CustomActionDTO: null leaves the element out, and any non-null list is written.
  /// </summary>
  public List<OID> ReferencedObjects;

  /// <summary>
  /// Reads custom xml data (when custom data exists in the xml file) for this object from the given 
  /// XmlReader
  /// </summary>
  /// <param name="context">The current serialization context</param>
  /// <param name="reader">XmlReader that is currently open and contains unread xml data for this object</param>
  protected override bool CustomReadXml(DTOSerializationContext context, XmlReader reader) {
    // Handled here before the base class is asked, so a base handler for the same element name
    // would never run for this class.
    if (reader.LocalName == "ReferencedObjects") {
      ReferencedObjects = XmlUtil.ReadList<OID>(reader); 
      return true;
    }
    return base.CustomReadXml(context, reader);
  }
  /// <summary>
  /// Writes the xml representation of this object to the given XmlWriter
  /// </summary>
  /// <param name="context">The current serialization context</param>
  /// <param name="writer">XmlWriter that is currently open and can be written to</param>
  protected override void CustomWriteXml(DTOSerializationContext context, XmlWriter writer) {
    // The base class writes its custom data first, and ReferencedObjects follows it.
    base.CustomWriteXml(context, writer);
    if (ReferencedObjects != null) {
      XmlUtil.WriteList<OID>(writer,"ReferencedObjects",ReferencedObjects);
    }
  }
} // class CustomConditionDTO
} // namespace RenroTia.adTempus.EntityCore
