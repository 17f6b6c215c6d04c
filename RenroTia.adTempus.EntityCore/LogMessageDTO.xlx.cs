/*
 * Carries one log message record as a transfer object and converts it to and from XML, with scalar
 * fields, four related objects and a few display-only values. Each field pairs a private backing
 * value with a public Set flag that its setter raises, and WriteXml writes only fields whose flag
 * is up, so an unassigned field is left out rather than written with its default. TryReadXml
 * matches each incoming element by local name, stores the value and raises the same flag, so a
 * read-then-write round trip writes only the elements that were read. The base class gets the
 * first chance on both paths. Elements this class does not claim fall through to CustomReadXml,
 * which handles the display values that CustomWriteXml always writes.
 */
using System;
using System.Xml.Serialization;
using System.Xml;
using System.Data.SqlClient;
using System.Runtime.Serialization;
using System.Diagnostics.CodeAnalysis;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
  /// <summary>
  /// Every property below follows one pattern: the setter stores the value and raises the matching
  /// public Set flag, and that flag, not the value, decides whether WriteXml emits the element.
  /// </summary>
  public class LogMessageDTO : ADTObjectDTO, IXmlSerializable
  {
    // Attributes
    private System.Nullable<System.Guid> m_JobOID;
    /// <summary>
    /// Public field, so callers can lower it directly to keep JobOID out of the next WriteXml
    /// without touching the stored value.
    /// </summary>
    public bool JobOIDSet;
    /// <summary>
    /// Assigning null still raises JobOIDSet, so a null JobOID is still passed to
    /// XmlUtil.WriteValue instead of being skipped.
    /// </summary>
    public System.Nullable<System.Guid> JobOID
    {
      set
      {
        this.m_JobOID = value;
        this.JobOIDSet = true;
      }
      get
      {
        return this.m_JobOID;
      }
    }

    private System.Nullable<System.Guid> m_ExecutionHistoryOID;
    public bool ExecutionHistoryOIDSet;
    public System.Nullable<System.Guid> ExecutionHistoryOID
    {
      set
      {
        this.m_ExecutionHistoryOID = value;
        this.ExecutionHistoryOIDSet = true;
      }
      get
      {
        return this.m_ExecutionHistoryOID;
      }
    }

    private System.Nullable<int> m_InstanceID;
    public bool InstanceIDSet;
    /// <summary>
    /// Nullable, unlike MessageClass or MessageID, so "no instance" can be kept apart from zero.
    /// </summary>
    public System.Nullable<int> InstanceID
    {
      set
      {
        this.m_InstanceID = value;
        this.InstanceIDSet = true;
      }
      get
      {
        return this.m_InstanceID;
      }
    }

    private System.Nullable<System.Guid> m_StepOID;
    public bool StepOIDSet;
    public System.Nullable<System.Guid> StepOID
    {
      set
      {
        this.m_StepOID = value;
        this.StepOIDSet = true;
      }
      get
      {
        return this.m_StepOID;
      }
    }

    private System.Nullable<System.Guid> m_ExecutionHistoryStepOID;
    public bool ExecutionHistoryStepOIDSet;
    public System.Nullable<System.Guid> ExecutionHistoryStepOID
    {
      set
      {
        this.m_ExecutionHistoryStepOID = value;
        this.ExecutionHistoryStepOIDSet = true;
      }
      get
      {
        return this.m_ExecutionHistoryStepOID;
      }
    }

    private System.Nullable<int> m_StepNumber;
    public bool StepNumberSet;
    public System.Nullable<int> StepNumber
    {
      set
      {
        this.m_StepNumber = value;
        this.StepNumberSet = true;
      }
      get
      {
        return this.m_StepNumber;
      }
    }

    private string m_UserID;
    public bool UserIDSet;
    public string UserID
    {
      set
      {
        this.m_UserID = value;
        this.UserIDSet = true;
      }
      get
      {
        return this.m_UserID;
      }
    }

    /// <summary>
    /// Non-nullable int, so its unset default of 0 is only kept out of the XML by MessageClassSet
    /// staying false.
    /// </summary>
    private int m_MessageClass;
    public bool MessageClassSet;
    public int MessageClass
    {
      set
      {
        this.m_MessageClass = value;
        this.MessageClassSet = true;
      }
      get
      {
        return this.m_MessageClass;
      }
    }

    private int m_MessageID;
    public bool MessageIDSet;
    public int MessageID
    {
      set
      {
        this.m_MessageID = value;
        this.MessageIDSet = true;
      }
      get
      {
        return this.m_MessageID;
      }
    }

    private int m_RawMessageType;
    public bool RawMessageTypeSet;
    public int RawMessageType
    {
      set
      {
        this.m_RawMessageType = value;
        this.RawMessageTypeSet = true;
      }
      get
      {
        return this.m_RawMessageType;
      }
    }

    private string m_Message;
    public bool MessageSet;
    public string Message
    {
      set
      {
        this.m_Message = value;
        this.MessageSet = true;
      }
      get
      {
        return this.m_Message;
      }
    }

    /// <summary>
    /// Holds the UTC DateTime half of MessageTimestamp; the offset lives separately in
    /// MessageTimestampTZ, and the two must be set together to rebuild the original time.
    /// </summary>
    private DateTime m_MessageTimestampDT;
    public bool MessageTimestampDTSet;
    public DateTime MessageTimestampDT
    {
      set
      {
        this.m_MessageTimestampDT = value;
        this.MessageTimestampDTSet = true;
      }
      get
      {
        return this.m_MessageTimestampDT;
      }
    }

    [IgnoreDataMember()]
    [XmlIgnore()]
    public virtual System.DateTimeOffset MessageTimestamp
    {
      get
      {
        // Rebuilds the offset-aware value from the stored UTC time and the minute offset and
        // returns the Value of the result.
        return DateTimeHandling.ReadDateTimeOffset(this.MessageTimestampDT, this.MessageTimestampTZ).Value;
      }
      set
      {
        // Going through the two property setters raises both MessageTimestampDTSet and
        // MessageTimestampTZSet, so WriteXml emits both parts; setting MessageTimestamp is the
        // usual way to keep them in step.
        this.MessageTimestampDT = RenroTia.adTempus.Shared.DateTimeHandling.ToUTCDateTime(value);
        // A DateTimeOffset offset is always a whole number of minutes, so the cast loses nothing:
        // an offset of +02:00 stores 120 and one of -05:30 stores -330.
        this.MessageTimestampTZ = (int)value.Offset.TotalMinutes;
      }
    }

    private System.Nullable<System.Guid> m_AgentOID;
    public bool AgentOIDSet;
    public System.Nullable<System.Guid> AgentOID
    {
      set
      {
        this.m_AgentOID = value;
        this.AgentOIDSet = true;
      }
      get
      {
        return this.m_AgentOID;
      }
    }

    private int m_RecordID;
    public bool RecordIDSet;
    public int RecordID
    {
      set
      {
        this.m_RecordID = value;
        this.RecordIDSet = true;
      }
      get
      {
        return this.m_RecordID;
      }
    }

    /// <summary>
    /// Offset in minutes from UTC for MessageTimestampDT; nullable, so a record can carry a
    /// timestamp without a known offset.
    /// </summary>
    private System.Nullable<int> m_MessageTimestampTZ;
    public bool MessageTimestampTZSet;
    public System.Nullable<int> MessageTimestampTZ
    {
      set
      {
        this.m_MessageTimestampTZ = value;
        this.MessageTimestampTZSet = true;
      }
      get
      {
        return this.m_MessageTimestampTZ;
      }
    }

    private bool m_Acknowledged;
    public bool AcknowledgedSet;
    public bool Acknowledged
    {
      set
      {
        this.m_Acknowledged = value;
        this.AcknowledgedSet = true;
      }
      get
      {
        return this.m_Acknowledged;
      }
    }

    private bool m_IsAlert;
    public bool IsAlertSet;
    public bool IsAlert
    {
      set
      {
        this.m_IsAlert = value;
        this.IsAlertSet = true;
      }
      get
      {
        return this.m_IsAlert;
      }
    }

    private string m_UpdateMessageID;
    public bool UpdateMessageIDSet;
    public string UpdateMessageID
    {
      set
      {
        this.m_UpdateMessageID = value;
        this.UpdateMessageIDSet = true;
      }
      get
      {
        return this.m_UpdateMessageID;
      }
    }

    private string m_Source;
    public bool SourceSet;
    public string Source
    {
      set
      {
        this.m_Source = value;
        this.SourceSet = true;
      }
      get
      {
        return this.m_Source;
      }
    }

    private string m_AdditionalData;
    public bool AdditionalDataSet;
    public string AdditionalData
    {
      set
      {
        this.m_AdditionalData = value;
        this.AdditionalDataSet = true;
      }
      get
      {
        return this.m_AdditionalData;
      }
    }

    private string m_ComputerName;
    public bool ComputerNameSet;
    public string ComputerName
    {
      set
      {
        this.m_ComputerName = value;
        this.ComputerNameSet = true;
      }
      get
      {
        return this.m_ComputerName;
      }
    }

    private string m_MessageCode;
    public bool MessageCodeSet;
    public string MessageCode
    {
      set
      {
        this.m_MessageCode = value;
        this.MessageCodeSet = true;
      }
      get
      {
        return this.m_MessageCode;
      }
    }

    private string m_AcknowledgedByUserName;
    public bool AcknowledgedByUserNameSet;
    public string AcknowledgedByUserName
    {
      set
      {
        this.m_AcknowledgedByUserName = value;
        this.AcknowledgedByUserNameSet = true;
      }
      get
      {
        return this.m_AcknowledgedByUserName;
      }
    }

    /// <summary>
    /// Plain nullable DateTime with no separate offset field, unlike MessageTimestamp.
    /// </summary>
    private System.Nullable<DateTime> m_AcknowledgedTimestamp;
    public bool AcknowledgedTimestampSet;
    public System.Nullable<DateTime> AcknowledgedTimestamp
    {
      set
      {
        this.m_AcknowledgedTimestamp = value;
        this.AcknowledgedTimestampSet = true;
      }
      get
      {
        return this.m_AcknowledgedTimestamp;
      }
    }

    public LogMessageDTO() {
    }

    /// <summary>
    /// Fixed key for this class, returned whatever the field values are.
    /// </summary>
    public override string ClassKeyName
    {
      get
      {
        return "LogMessage";
      }
    }

    /// <summary>
    /// Ignored by both serializers, like MessageTimestamp, because it is fixed per class and needs
    /// no storage.
    /// </summary>
    [IgnoreDataMember()]
    [XmlIgnore()]
    public override RenroTia.adTempus.Shared.ClassID CID
    {
      get
      {
        return RenroTia.adTempus.Shared.ClassID.LogMessage;
      }
    }

    // Relationships
    private ExecutionHistoryItemDTO m_ExecutionHistoryItem;
    /// <summary>
    /// Relationship flags work like the scalar ones: WriteXml writes the related object only when
    /// its flag is up, even if the object is null.
    /// </summary>
    public bool ExecutionHistoryItemSet;
    public ExecutionHistoryItemDTO ExecutionHistoryItem
    {
      get
      {
        return this.m_ExecutionHistoryItem;
      }
      set
      {
        this.m_ExecutionHistoryItem = value;
        this.ExecutionHistoryItemSet = true;
      }
    }

    private ExecutionHistoryStepDTO m_ExecutionHistoryStep;
    public bool ExecutionHistoryStepSet;
    public ExecutionHistoryStepDTO ExecutionHistoryStep
    {
      get
      {
        return this.m_ExecutionHistoryStep;
      }
      set
      {
        this.m_ExecutionHistoryStep = value;
        this.ExecutionHistoryStepSet = true;
      }
    }

    private JobDTO m_Job;
    public bool JobSet;
    public JobDTO Job
    {
      get
      {
        return this.m_Job;
      }
      set
      {
        this.m_Job = value;
        this.JobSet = true;
      }
    }

    private RemoteAgentDTO m_RemoteAgent;
    public bool RemoteAgentSet;
    public RemoteAgentDTO RemoteAgent
    {
      get
      {
        return this.m_RemoteAgent;
      }
      set
      {
        this.m_RemoteAgent = value;
        this.RemoteAgentSet = true;
      }
    }

    // Additional display values
    public string JobName;
    /// <summary>
    /// The display values are plain public fields with no Set flags; nothing here records whether
    /// they were assigned, and CustomWriteXml writes all six each time.
    /// </summary>
    public System.Nullable<System.Guid> GroupOID;
    public string GroupName;
    public System.Nullable<System.Guid> QueueOID;
    public string QueueName;
    public string AgentName;

    /// <summary>
    /// Returns true when the current element was consumed by this class or a base class, and false
    /// when nobody recognized it.
    /// </summary>
    protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
    {
      // The base class is asked first, so an element name it claims is never handled by the switch
      // below.
      if (base.TryReadXml(context, reader))
      {
        return true;
      }

      switch (reader.LocalName)
      {
        case "JobOID":
          // Writes the backing field and the flag directly, with the same effect as the property
          // setter; the current value passed in gives ReadValue the target type.
          this.m_JobOID = XmlUtil.ReadValue(reader, this.JobOID);
          this.JobOIDSet = true;
          return true;
        case "ExecutionHistoryOID":
          this.m_ExecutionHistoryOID = XmlUtil.ReadValue(reader, this.ExecutionHistoryOID);
          this.ExecutionHistoryOIDSet = true;
          return true;
        case "InstanceID":
          this.m_InstanceID = XmlUtil.ReadValue(reader, this.InstanceID);
          this.InstanceIDSet = true;
          return true;
        case "StepOID":
          this.m_StepOID = XmlUtil.ReadValue(reader, this.StepOID);
          this.StepOIDSet = true;
          return true;
        case "ExecutionHistoryStepOID":
          this.m_ExecutionHistoryStepOID = XmlUtil.ReadValue(reader, this.ExecutionHistoryStepOID);
          this.ExecutionHistoryStepOIDSet = true;
          return true;
        case "StepNumber":
          this.m_StepNumber = XmlUtil.ReadValue(reader, this.StepNumber);
          this.StepNumberSet = true;
          return true;
        case "UserID":
          this.m_UserID = XmlUtil.ReadValue(reader, this.UserID);
          this.UserIDSet = true;
          return true;
        case "MessageClass":
          this.m_MessageClass = XmlUtil.ReadValue(reader, this.MessageClass);
          this.MessageClassSet = true;
          return true;
        case "MessageID":
          this.m_MessageID = XmlUtil.ReadValue(reader, this.MessageID);
          this.MessageIDSet = true;
          return true;
        case "RawMessageType":
          this.m_RawMessageType = XmlUtil.ReadValue(reader, this.RawMessageType);
          this.RawMessageTypeSet = true;
          return true;
        case "Message":
          this.m_Message = XmlUtil.ReadValue(reader, this.Message);
          this.MessageSet = true;
          return true;
        case "MessageTimestampDT":
          // Reads only the UTC half of the timestamp; MessageTimestamp is correct only once
          // MessageTimestampTZ has been read as well.
          this.m_MessageTimestampDT = XmlUtil.ReadValue(reader, this.MessageTimestampDT);
          this.MessageTimestampDTSet = true;
          return true;
        case "AgentOID":
          this.m_AgentOID = XmlUtil.ReadValue(reader, this.AgentOID);
          this.AgentOIDSet = true;
          return true;
        case "RecordID":
          this.m_RecordID = XmlUtil.ReadValue(reader, this.RecordID);
          this.RecordIDSet = true;
          return true;
        case "MessageTimestampTZ":
          this.m_MessageTimestampTZ = XmlUtil.ReadValue(reader, this.MessageTimestampTZ);
          this.MessageTimestampTZSet = true;
          return true;
        case "Acknowledged":
          this.m_Acknowledged = XmlUtil.ReadValue(reader, this.Acknowledged);
          this.AcknowledgedSet = true;
          return true;
        case "IsAlert":
          this.m_IsAlert = XmlUtil.ReadValue(reader, this.IsAlert);
          this.IsAlertSet = true;
          return true;
        case "UpdateMessageID":
          this.m_UpdateMessageID = XmlUtil.ReadValue(reader, this.UpdateMessageID);
          this.UpdateMessageIDSet = true;
          return true;
        case "Source":
          this.m_Source = XmlUtil.ReadValue(reader, this.Source);
          this.SourceSet = true;
          return true;
        case "AdditionalData":
          this.m_AdditionalData = XmlUtil.ReadValue(reader, this.AdditionalData);
          this.AdditionalDataSet = true;
          return true;
        case "ComputerName":
          this.m_ComputerName = XmlUtil.ReadValue(reader, this.ComputerName);
          this.ComputerNameSet = true;
          return true;
        case "MessageCode":
          this.m_MessageCode = XmlUtil.ReadValue(reader, this.MessageCode);
          this.MessageCodeSet = true;
          return true;
        case "AcknowledgedByUserName":
          this.m_AcknowledgedByUserName = XmlUtil.ReadValue(reader, this.AcknowledgedByUserName);
          this.AcknowledgedByUserNameSet = true;
          return true;
        case "AcknowledgedTimestamp":
          this.m_AcknowledgedTimestamp = XmlUtil.ReadValue(reader, this.AcknowledgedTimestamp);
          this.AcknowledgedTimestampSet = true;
          return true;
        case "ExecutionHistoryItem":
          // The out arguments fill the backing field and the Set flag together, so a related
          // object read here is written again by WriteXml.
          this.ReadRelatedDTO<ExecutionHistoryItemDTO>(context, reader, "ExecutionHistoryItem", out this.m_ExecutionHistoryItem, out this.ExecutionHistoryItemSet);
          return true;
        case "ExecutionHistoryStep":
          this.ReadRelatedDTO<ExecutionHistoryStepDTO>(context, reader, "ExecutionHistoryStep", out this.m_ExecutionHistoryStep, out this.ExecutionHistoryStepSet);
          return true;
        case "Job":
          this.ReadRelatedDTO<JobDTO>(context, reader, "Job", out this.m_Job, out this.JobSet);
          return true;
        case "RemoteAgent":
          this.ReadRelatedDTO<RemoteAgentDTO>(context, reader, "RemoteAgent", out this.m_RemoteAgent, out this.RemoteAgentSet);
          return true;
        default:
          // Names not matched above, including the display values, go to CustomReadXml, and its
          // result becomes this method's result.
          return this.CustomReadXml(context, reader);
      }
    }

    /// <summary>
    /// Writes in a fixed order: back-reference check, base output, flagged scalar fields, flagged
    /// relationships, then the custom display values.
    /// </summary>
    public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
    {
      // If the context already holds this object in WrittenObjects, only a ref attribute carrying
      // its UniqueID is written, so a shared or repeated object in the graph is not written out
      // again.
      if (context.WrittenObjects.Contains(this))
      {
        // Written as an attribute of the element already open in the writer, which is why this
        // check comes before anything else is written.
        writer.WriteAttributeString("ref", this.UniqueID.ToString());
        return;
      }

      // The base output goes before this class's elements; a reader going through TryReadXml
      // offers each element to the base first in the same way.
      base.WriteXml(context, writer);
      // When IsReference is true, only what the base wrote is kept, and none of this class's
      // fields, relationships or display values are written.
      if (this.IsReference)
      {
        return;
      }

      // Each scalar is written only when its Set flag is up. For example, an object whose Message
      // and MessageClass alone were assigned writes just those two elements here.
      if (this.JobOIDSet)
      {
        // TargetDTOVersion is passed along with every value, so each element is written for the
        // DTO version chosen for this object.
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "JobOID", this.JobOID);
      }

      if (this.ExecutionHistoryOIDSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ExecutionHistoryOID", this.ExecutionHistoryOID);
      }

      if (this.InstanceIDSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "InstanceID", this.InstanceID);
      }

      if (this.StepOIDSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "StepOID", this.StepOID);
      }

      if (this.ExecutionHistoryStepOIDSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ExecutionHistoryStepOID", this.ExecutionHistoryStepOID);
      }

      if (this.StepNumberSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "StepNumber", this.StepNumber);
      }

      if (this.UserIDSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UserID", this.UserID);
      }

      if (this.MessageClassSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MessageClass", this.MessageClass);
      }

      if (this.MessageIDSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MessageID", this.MessageID);
      }

      if (this.RawMessageTypeSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RawMessageType", this.RawMessageType);
      }

      if (this.MessageSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Message", this.Message);
      }

      if (this.MessageTimestampDTSet)
      {
        // MessageTimestampDT and MessageTimestampTZ are guarded by separate flags; assigning only
        // MessageTimestampDT writes the UTC time without its offset.
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MessageTimestampDT", this.MessageTimestampDT);
      }

      if (this.AgentOIDSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AgentOID", this.AgentOID);
      }

      if (this.RecordIDSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RecordID", this.RecordID);
      }

      if (this.MessageTimestampTZSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MessageTimestampTZ", this.MessageTimestampTZ);
      }

      if (this.AcknowledgedSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Acknowledged", this.Acknowledged);
      }

      if (this.IsAlertSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "IsAlert", this.IsAlert);
      }

      if (this.UpdateMessageIDSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UpdateMessageID", this.UpdateMessageID);
      }

      if (this.SourceSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Source", this.Source);
      }

      if (this.AdditionalDataSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AdditionalData", this.AdditionalData);
      }

      if (this.ComputerNameSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ComputerName", this.ComputerName);
      }

      if (this.MessageCodeSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MessageCode", this.MessageCode);
      }

      if (this.AcknowledgedByUserNameSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AcknowledgedByUserName", this.AcknowledgedByUserName);
      }

      if (this.AcknowledgedTimestampSet)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AcknowledgedTimestamp", this.AcknowledgedTimestamp);
      }

      // Read/written relationships
      if (this.ExecutionHistoryItemSet)
      {
        // Called when the flag is up even if ExecutionHistoryItem is null, so an explicitly
        // cleared link is still handed to WriteRelatedDTO.
        this.WriteRelatedDTO(context, writer, "ExecutionHistoryItem", this.ExecutionHistoryItem);
      }
      if (this.ExecutionHistoryStepSet)
      {
        this.WriteRelatedDTO(context, writer, "ExecutionHistoryStep", this.ExecutionHistoryStep);
      }
      if (this.JobSet)
      {
        this.WriteRelatedDTO(context, writer, "Job", this.Job);
      }
      if (this.RemoteAgentSet)
      {
        this.WriteRelatedDTO(context, writer, "RemoteAgent", this.RemoteAgent);
      }

      // Custom XML read/write
      this.CustomWriteXml(context, writer);
    }

    /// <summary>
    /// Handles the display-value elements after the base class's custom handling has had the first
    /// chance; returning false means the element belongs to no handler in this chain.
    /// </summary>
    protected override bool CustomReadXml(DTOSerializationContext context, XmlReader reader)
    {
      if (base.CustomReadXml(context, reader))
      {
        return true;
      }

      switch (reader.LocalName)
      {
        case "JobName":
          // Display values are assigned straight to their fields with an explicit type argument
          // and raise no flag, since none exists for them.
          this.JobName = XmlUtil.ReadValue<string>(reader, this.JobName);
          return true;
        case "GroupOID":
          this.GroupOID = XmlUtil.ReadValue<System.Nullable<System.Guid>>(reader, this.GroupOID);
          return true;
        case "GroupName":
          this.GroupName = XmlUtil.ReadValue<string>(reader, this.GroupName);
          return true;
        case "QueueOID":
          this.QueueOID = XmlUtil.ReadValue<System.Nullable<System.Guid>>(reader, this.QueueOID);
          return true;
        case "QueueName":
          this.QueueName = XmlUtil.ReadValue<string>(reader, this.QueueName);
          return true;
        case "AgentName":
          this.AgentName = XmlUtil.ReadValue<string>(reader, this.AgentName);
          return true;
      }
      // Reached only for names neither the base nor this switch knows, which makes TryReadXml
      // return false as well.
      return false;
    }

    /// <summary>
    /// Calls the base first, then writes all six display values each time, including null ones,
    /// because they carry no Set flags to test.
    /// </summary>
    protected override void CustomWriteXml(DTOSerializationContext context, XmlWriter writer)
    {
      base.CustomWriteXml(context, writer);
      // JobName, GroupName, QueueName and AgentName repeat names from related objects; they are
      // filled in for display and are not read back into Job or RemoteAgent.
      XmlUtil.WriteValue(writer, this.TargetDTOVersion, "JobName", this.JobName);
      XmlUtil.WriteValue(writer, this.TargetDTOVersion, "GroupOID", this.GroupOID);
      XmlUtil.WriteValue(writer, this.TargetDTOVersion, "GroupName", this.GroupName);
      XmlUtil.WriteValue(writer, this.TargetDTOVersion, "QueueOID", this.QueueOID);
      XmlUtil.WriteValue(writer, this.TargetDTOVersion, "QueueName", this.QueueName);
      XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AgentName", this.AgentName);
    }
  }
}
