/*
 * Carries the state of one job and remote agent pairing as a data transfer object and moves it to
 * and from XML. That state covers the enabled flag, execution type, status, current step, timing,
 * counters and resource figures. Every stored property has a Set flag, raised by its setter and by
 * TryReadXml, and WriteXml writes only flagged properties, so an unassigned value never reaches
 * the output. Three DateTimeOffset wrappers, NextStart, ExecutionStart and ExecutionFinish, are
 * not serialized themselves. On set they split a value into a DT field and a TZ minute offset, and
 * on get they rebuild it from that pair.
 */
using System;
using System.Xml;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using System.Linq;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	/// <summary>
	/// Data transfer class for class JobAgentJoin.
	/// </summary>
	public class JobAgentJoinDTO : ADTObjectDTO, IXmlSerializable
	{
	  /****************** Class Constructor **********************/

	  public JobAgentJoinDTO()
	    : base()
	  {
	  }

		/****************** Property-level Fields *******************/


		private bool m_Enabled;
		/// <summary>
		/// DTO version of table property "Enabled".
		/// </summary>
    public bool EnabledSet;
    /// <summary>
    /// Enabled, ExecutionType, Status and ActiveInstances are non-nullable, so before assignment
    /// they hold their type's default value. Because their Set flags are still false, WriteXml
    /// leaves them out instead of writing that default.
    /// </summary>
    public bool Enabled {
			get {	return m_Enabled;	}
			set { m_Enabled = value;	EnabledSet = true; }
		}
				

		private RemoteAgentOptions m_ExecutionType;
		/// <summary>
		/// DTO version of table property "ExecutionType".
		/// </summary>
    public bool ExecutionTypeSet;
    public RemoteAgentOptions ExecutionType {
			get {	return m_ExecutionType;	}
			set { m_ExecutionType = value;	ExecutionTypeSet = true; }
		}
				

		/// <summary>
		/// A nullable field such as CurrentStep can be set to null on purpose: the setter still
		/// raises the Set flag, so WriteXml passes the null on to XmlUtil.WriteValue.
		/// </summary>
		private int? m_CurrentStep;
		/// <summary>
		/// DTO version of table property "CurrentStep".
		/// </summary>
    public bool CurrentStepSet;
    public int? CurrentStep {
			get {	return m_CurrentStep;	}
			set { m_CurrentStep = value;	CurrentStepSet = true; }
		}
				

		private Guid? m_CurrentStepOID;
		/// <summary>
		/// DTO version of table property "CurrentStepOID".
		/// </summary>
    public bool CurrentStepOIDSet;
    public Guid? CurrentStepOID {
			get {	return m_CurrentStepOID;	}
			set { m_CurrentStepOID = value;	CurrentStepOIDSet = true; }
		}
				

		private DateTime? m_NextStartDT;
		/// <summary>
		/// DTO version of table property "NextStartDT".
		/// </summary>
    public bool NextStartDTSet;
    public DateTime? NextStartDT {
			get {	return m_NextStartDT;	}
			set { m_NextStartDT = value;	NextStartDTSet = true; }
		}
				
    /// <summary>
    /// These attributes keep this computed view out of DataContract and XmlSerializer output; only
    /// NextStartDT and NextStartTZ carry its data.
    /// </summary>
    [IgnoreDataMember]
    [XmlIgnore]
    public virtual DateTimeOffset? NextStart {
      get {
        // Only NextStartDT decides whether a value exists; NextStartTZ is passed on as it is, even
        // when null, to DateTimeHandling.ReadDateTimeOffset.
        if (!NextStartDT.HasValue) { return null; }
        return DateTimeHandling.ReadDateTimeOffset(NextStartDT, NextStartTZ);
      }
      set {
        // Null clears both halves through their public setters, so NextStartDTSet and
        // NextStartTZSet are both raised and the nulls are written out.
        if (value == null) {
          NextStartDT = null;
          NextStartTZ = null;
        }
        else {
          // The stored date is whatever DateTimeHandling.ToUTCDateTime returns, while the offset
          // is kept separately on the next line, so the getter has both halves to work from.
          NextStartDT = DateTimeHandling.ToUTCDateTime(value.Value);
				  // The offset is stored in minutes: +05:30 gives 330 and -08:00 gives -480.
				  NextStartTZ = (int)value.Value.Offset.TotalMinutes;
				}
			}
		}


		private DateTime? m_ExecutionStartDT;
		/// <summary>
		/// DTO version of table property "ExecutionStartDT".
		/// </summary>
    public bool ExecutionStartDTSet;
    public DateTime? ExecutionStartDT {
			get {	return m_ExecutionStartDT;	}
			set { m_ExecutionStartDT = value;	ExecutionStartDTSet = true; }
		}
				
    /// <summary>
    /// This is the same split as NextStart, using ExecutionStartDT with ExecutionStartTZ.
    /// </summary>
    [IgnoreDataMember]
    [XmlIgnore]
    public virtual DateTimeOffset? ExecutionStart {
      get {
        if (!ExecutionStartDT.HasValue) { return null; }
        return DateTimeHandling.ReadDateTimeOffset(ExecutionStartDT, ExecutionStartTZ);
      }
      set {
        if (value == null) {
          ExecutionStartDT = null;
          ExecutionStartTZ = null;
        }
        else {
          ExecutionStartDT = DateTimeHandling.ToUTCDateTime(value.Value);
				  ExecutionStartTZ = (int)value.Value.Offset.TotalMinutes;
				}
			}
		}


		private DateTime? m_ExecutionFinishDT;
		/// <summary>
		/// DTO version of table property "ExecutionFinishDT".
		/// </summary>
    public bool ExecutionFinishDTSet;
    public DateTime? ExecutionFinishDT {
			get {	return m_ExecutionFinishDT;	}
			set { m_ExecutionFinishDT = value;	ExecutionFinishDTSet = true; }
		}
				
    /// <summary>
    /// This is the same split as NextStart, using ExecutionFinishDT with ExecutionFinishTZ;
    /// assigning it raises both of their Set flags.
    /// </summary>
    [IgnoreDataMember]
    [XmlIgnore]
    public virtual DateTimeOffset? ExecutionFinish {
      get {
        if (!ExecutionFinishDT.HasValue) { return null; }
        return DateTimeHandling.ReadDateTimeOffset(ExecutionFinishDT, ExecutionFinishTZ);
      }
      set {
        if (value == null) {
          ExecutionFinishDT = null;
          ExecutionFinishTZ = null;
        }
        else {
          ExecutionFinishDT = DateTimeHandling.ToUTCDateTime(value.Value);
				  ExecutionFinishTZ = (int)value.Value.Offset.TotalMinutes;
				}
			}
		}


		private JobState m_Status;
		/// <summary>
		/// DTO version of table property "Status".
		/// </summary>
    public bool StatusSet;
    public JobState Status {
			get {	return m_Status;	}
			set { m_Status = value;	StatusSet = true; }
		}
				

		private int? m_TotalExecutions;
		/// <summary>
		/// DTO version of table property "TotalExecutions".
		/// </summary>
    public bool TotalExecutionsSet;
    public int? TotalExecutions {
			get {	return m_TotalExecutions;	}
			set { m_TotalExecutions = value;	TotalExecutionsSet = true; }
		}
				

		private int? m_LastInstanceID;
		/// <summary>
		/// DTO version of table property "LastInstanceID".
		/// </summary>
    public bool LastInstanceIDSet;
    public int? LastInstanceID {
			get {	return m_LastInstanceID;	}
			set { m_LastInstanceID = value;	LastInstanceIDSet = true; }
		}
				

		private string m_LastCheckpoint;
		/// <summary>
		/// DTO version of table property "LastCheckpoint".
		/// </summary>
    public bool LastCheckpointSet;
    public string LastCheckpoint {
			get {	return m_LastCheckpoint;	}
			set { m_LastCheckpoint = value;	LastCheckpointSet = true; }
		}
				

		private int? m_MemoryUsage;
		/// <summary>
		/// DTO version of table property "MemoryUsage".
		/// </summary>
    public bool MemoryUsageSet;
    public int? MemoryUsage {
			get {	return m_MemoryUsage;	}
			set { m_MemoryUsage = value;	MemoryUsageSet = true; }
		}
				

		private int? m_KernelModeTime;
		/// <summary>
		/// DTO version of table property "KernelModeTime".
		/// </summary>
    public bool KernelModeTimeSet;
    public int? KernelModeTime {
			get {	return m_KernelModeTime;	}
			set { m_KernelModeTime = value;	KernelModeTimeSet = true; }
		}
				

		private int? m_UserModeTime;
		/// <summary>
		/// DTO version of table property "UserModeTime".
		/// </summary>
    public bool UserModeTimeSet;
    public int? UserModeTime {
			get {	return m_UserModeTime;	}
			set { m_UserModeTime = value;	UserModeTimeSet = true; }
		}
				

		private int? m_TotalTime;
		/// <summary>
		/// DTO version of table property "TotalTime".
		/// </summary>
    public bool TotalTimeSet;
    public int? TotalTime {
			get {	return m_TotalTime;	}
			set { m_TotalTime = value;	TotalTimeSet = true; }
		}
				

		/// <summary>
		/// This field and the other TZ fields hold the minute offsets written by the wrappers
		/// above, but they are also public and serialized on their own. A direct assignment changes
		/// the value the matching wrapper's getter passes on, without touching its DT field.
		/// </summary>
		private int? m_ExecutionStartTZ;
		/// <summary>
		/// DTO version of table property "ExecutionStartTZ".
		/// </summary>
    public bool ExecutionStartTZSet;
    public int? ExecutionStartTZ {
			get {	return m_ExecutionStartTZ;	}
			set { m_ExecutionStartTZ = value;	ExecutionStartTZSet = true; }
		}
				

		private int? m_ExecutionFinishTZ;
		/// <summary>
		/// DTO version of table property "ExecutionFinishTZ".
		/// </summary>
    public bool ExecutionFinishTZSet;
    public int? ExecutionFinishTZ {
			get {	return m_ExecutionFinishTZ;	}
			set { m_ExecutionFinishTZ = value;	ExecutionFinishTZSet = true; }
		}
				

		private int? m_NextStartTZ;
		/// <summary>
		/// DTO version of table property "NextStartTZ".
		/// </summary>
    public bool NextStartTZSet;
    public int? NextStartTZ {
			get {	return m_NextStartTZ;	}
			set { m_NextStartTZ = value;	NextStartTZSet = true; }
		}
				

		private int m_ActiveInstances;
		/// <summary>
		/// DTO version of table property "ActiveInstances".
		/// </summary>
    public bool ActiveInstancesSet;
    public int ActiveInstances {
			get {	return m_ActiveInstances;	}
			set { m_ActiveInstances = value;	ActiveInstancesSet = true; }
		}
				

		/****************** Class Key Fields *******************/


		#region ClassKey overrides
		
		/// <summary>
		/// This class is uniquely identified by class "JobAgentJoin".
		/// </summary>
		public override string ClassKeyName
		{
		  get { return "JobAgentJoin"; }
		}
		
		/// <summary>
		/// These attributes keep CID out of DataContract and XmlSerializer output, so this override
		/// supplies it for every instance.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public override ClassID CID 
		{ 
			get { return Shared.ClassID.JobAgentJoin; }
		}
		#endregion

		/****************** Relationship Fields *******************/

		private JobDTO m_Job;
		/// <summary>
		/// DTO version of property "Job" related to class "Job" via foreign key "Job".
		/// </summary>
		public bool JobSet;
		/// <summary>
		/// Job and Agent hold related DTOs rather than identifiers, and their setters raise the Set
		/// flag for null as well.
		/// </summary>
		public JobDTO Job 
		{
		  get { return m_Job; }
		  set { m_Job = value;  JobSet = true; }
		}


		private RemoteAgentDTO m_Agent;
		/// <summary>
		/// DTO version of property "Agent" related to class "Agent" via foreign key "Agent".
		/// </summary>
		public bool AgentSet;
		public RemoteAgentDTO Agent 
		{
		  get { return m_Agent; }
		  set { m_Agent = value;  AgentSet = true; }
		}


		/// <summary>
		/// Attempts to read the element and set the appropriate property value.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
		  // Elements the base class recognizes are consumed there, and the call ends with true
		  // before this class's names are checked.
		  if (base.TryReadXml(context, reader)) { return true;}

			switch (reader.LocalName) {

				case "Enabled" :
					// Each case assigns the backing field directly, so the setter does not run and
					// the Set flag is raised explicitly right after.
					m_Enabled = XmlUtil.ReadValue(reader, m_Enabled);
					EnabledSet = true;
					break;

				case "ExecutionType" :
					m_ExecutionType = XmlUtil.ReadValue<RemoteAgentOptions>(reader, m_ExecutionType);
					ExecutionTypeSet = true;
					break;

				case "CurrentStep" :
					m_CurrentStep = XmlUtil.ReadValue(reader, m_CurrentStep);
					CurrentStepSet = true;
					break;

				case "CurrentStepOID" :
					m_CurrentStepOID = XmlUtil.ReadValue(reader, m_CurrentStepOID);
					CurrentStepOIDSet = true;
					break;

				// Only the stored DT and TZ fields are read; the three wrappers have no elements
				// of their own and are recomputed from these on each get.
				case "NextStartDT" :
					m_NextStartDT = XmlUtil.ReadValue(reader, m_NextStartDT);
					NextStartDTSet = true;
					break;

				case "ExecutionStartDT" :
					m_ExecutionStartDT = XmlUtil.ReadValue(reader, m_ExecutionStartDT);
					ExecutionStartDTSet = true;
					break;

				case "ExecutionFinishDT" :
					m_ExecutionFinishDT = XmlUtil.ReadValue(reader, m_ExecutionFinishDT);
					ExecutionFinishDTSet = true;
					break;

				case "Status" :
					m_Status = XmlUtil.ReadValue<JobState>(reader, m_Status);
					StatusSet = true;
					break;

				case "TotalExecutions" :
					m_TotalExecutions = XmlUtil.ReadValue(reader, m_TotalExecutions);
					TotalExecutionsSet = true;
					break;

				case "LastInstanceID" :
					m_LastInstanceID = XmlUtil.ReadValue(reader, m_LastInstanceID);
					LastInstanceIDSet = true;
					break;

				case "LastCheckpoint" :
					m_LastCheckpoint = XmlUtil.ReadValue(reader, m_LastCheckpoint);
					LastCheckpointSet = true;
					break;

				case "MemoryUsage" :
					m_MemoryUsage = XmlUtil.ReadValue(reader, m_MemoryUsage);
					MemoryUsageSet = true;
					break;

				case "KernelModeTime" :
					m_KernelModeTime = XmlUtil.ReadValue(reader, m_KernelModeTime);
					KernelModeTimeSet = true;
					break;

				case "UserModeTime" :
					m_UserModeTime = XmlUtil.ReadValue(reader, m_UserModeTime);
					UserModeTimeSet = true;
					break;

				case "TotalTime" :
					m_TotalTime = XmlUtil.ReadValue(reader, m_TotalTime);
					TotalTimeSet = true;
					break;

				case "ExecutionStartTZ" :
					m_ExecutionStartTZ = XmlUtil.ReadValue(reader, m_ExecutionStartTZ);
					ExecutionStartTZSet = true;
					break;

				case "ExecutionFinishTZ" :
					m_ExecutionFinishTZ = XmlUtil.ReadValue(reader, m_ExecutionFinishTZ);
					ExecutionFinishTZSet = true;
					break;

				case "NextStartTZ" :
					m_NextStartTZ = XmlUtil.ReadValue(reader, m_NextStartTZ);
					NextStartTZSet = true;
					break;

				case "ActiveInstances" :
					m_ActiveInstances = XmlUtil.ReadValue(reader, m_ActiveInstances);
					ActiveInstancesSet = true;
					break;


				case "Job" :
					// ReadRelatedDTO receives m_Job and JobSet as out parameters, so it assigns
					// both itself.
					ReadRelatedDTO<JobDTO>(context, reader, "Job", out m_Job, out JobSet);
					break;

				case "Agent" :
					ReadRelatedDTO<RemoteAgentDTO>(context, reader, "Agent", out m_Agent, out AgentSet);
					break;

		    // Unmatched names go to CustomReadXml, whose result is returned unchanged, so that
		    // hook alone decides whether an unknown element counts as read.
		    default:
		      return CustomReadXml(context, reader);
			}
			return true;
		}

    /// <summary>
    /// Writes all the DTO's XML content to the specified writer.
    /// </summary>
    public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
    {
      // A DTO already in context.WrittenObjects is written only as a ref attribute carrying its
      // UniqueID, and the method stops there.
      if (context.WrittenObjects.Contains(this))
      {
        writer.WriteAttributeString("ref", UniqueID.ToString());
        return;
      }

      base.WriteXml(context, writer);
      
      // For a reference object only the base content is written, and none of the properties below
      // appear.
      if (this.IsReference) { return; }


			// Properties are emitted in declaration order, each only when its Set flag is raised,
			// so a value never assigned produces no element.
			if (EnabledSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", Enabled);}

			if (ExecutionTypeSet) { XmlUtil.WriteValue<RemoteAgentOptions>(writer, TargetDTOVersion, "ExecutionType", ExecutionType);}

			if (CurrentStepSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "CurrentStep", CurrentStep);}

			if (CurrentStepOIDSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "CurrentStepOID", CurrentStepOID);}

			// The date halves are written as stored, and their TZ offsets follow later, after
			// TotalTime, in declaration order.
			if (NextStartDTSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "NextStartDT", NextStartDT);}

			if (ExecutionStartDTSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionStartDT", ExecutionStartDT);}

			if (ExecutionFinishDTSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionFinishDT", ExecutionFinishDT);}

			if (StatusSet) { XmlUtil.WriteValue<JobState>(writer, TargetDTOVersion, "Status", Status);}

			if (TotalExecutionsSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "TotalExecutions", TotalExecutions);}

			if (LastInstanceIDSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "LastInstanceID", LastInstanceID);}

			if (LastCheckpointSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "LastCheckpoint", LastCheckpoint);}

			if (MemoryUsageSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "MemoryUsage", MemoryUsage);}

			if (KernelModeTimeSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "KernelModeTime", KernelModeTime);}

			if (UserModeTimeSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "UserModeTime", UserModeTime);}

			if (TotalTimeSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "TotalTime", TotalTime);}

			if (ExecutionStartTZSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionStartTZ", ExecutionStartTZ);}

			if (ExecutionFinishTZSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionFinishTZ", ExecutionFinishTZ);}

			if (NextStartTZSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "NextStartTZ", NextStartTZ);}

			if (ActiveInstancesSet) { XmlUtil.WriteValue(writer, TargetDTOVersion, "ActiveInstances", ActiveInstances);}


			// Relationships come after every simple value and are handed to WriteRelatedDTO only
			// when their Set flag is raised.
			if (JobSet) { WriteRelatedDTO(context, writer, "Job", Job); }

			if (AgentSet) { WriteRelatedDTO(context, writer, "Agent", Agent); }
			// CustomWriteXml runs last, after both relationships, so its output follows all
			// generated content.
			CustomWriteXml(context, writer);
    }
	}
}
