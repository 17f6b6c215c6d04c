/*
 * Holds one execution record of a job instance and converts it to and from XML. Each stored member
 * is paired with a public Set flag. A property setter, or TryReadXml reading an element, raises
 * that flag, and WriteXml writes only flagged members, so a partial record goes out with just the
 * values that were assigned or received. Each timestamp is kept as two raw members: a DateTime,
 * and an offset in minutes held in the matching TZ member. A DateTimeOffset property reads and
 * writes both halves together. Related objects and collections follow the scalars in the output. A
 * set of public fields without flags is always read and written through CustomReadXml and
 * CustomWriteXml.
 */
using RenroTia.adTempus.Shared;
using System;
using System.Runtime.Serialization;
using System.Xml;

namespace RenroTia.adTempus.EntityCore
{
	/// <summary>
	/// XML conversion runs through the overrides of the base class hooks: TryReadXml for each
	/// element read, WriteXml for output, and CustomReadXml and CustomWriteXml for the flagless
	/// extra fields. Reading does not depend on element order, because each element is matched by
	/// name. Writing uses a fixed order: scalars, then single related objects, then collections,
	/// then the custom fields.
	/// </summary>
	public class ExecutionHistoryItemDTO : ADTObjectDTO, System.Xml.Serialization.IXmlSerializable, IJobInstance
	{
		/// <summary>
		/// Every private backing field below has a public bool with the same name plus Set.
		/// WriteXml tests the flag, not the value, so a member that was never assigned is left out
		/// of the output instead of being sent with its default.
		/// </summary>
		private Guid m_JobOID;
		/// <summary>
		/// The flags are public fields, so a caller can clear one to drop a member from output, or
		/// raise one to send the current default. Assigning null through a setter still raises the
		/// flag, so a null element is written; that is different from never assigning the member.
		/// </summary>
		public bool JobOIDSet;
		/// <summary>
		/// Timestamps are split across a DateTime member and a matching int? TZ member that holds
		/// the offset in minutes. A DateTime carries no offset of its own, so the TZ member is what
		/// keeps the original offset through storage and XML.
		/// </summary>
		private DateTime? m_ExecutionStartDT;
		public bool ExecutionStartDTSet;
		private DateTime? m_ExecutionFinishDT;
		public bool ExecutionFinishDTSet;
		private JobState m_Status;
		public bool StatusSet;
		/// <summary>
		/// InstanceID, RecordID and the restart counters are non-nullable ints, so they read as 0
		/// until assigned. WriteXml only sends them once they are flagged.
		/// </summary>
		private int m_InstanceID;
		public bool InstanceIDSet;
		private int? m_MemoryUsage;
		public bool MemoryUsageSet;
		private int? m_KernelModeTime;
		public bool KernelModeTimeSet;
		private int? m_UserModeTime;
		public bool UserModeTimeSet;
		private int? m_LastStepNumber;
		public bool LastStepNumberSet;
		private Guid? m_AgentOID;
		public bool AgentOIDSet;
		private string m_Comments;
		public bool CommentsSet;
		private bool m_StatusAcknowledged;
		public bool StatusAcknowledgedSet;
		private Guid? m_ExecutionRequestID;
		public bool ExecutionRequestIDSet;
		private int m_RecordID;
		public bool RecordIDSet;
		private string m_ComputerName;
		public bool ComputerNameSet;
		private bool? m_LocalInstance;
		public bool LocalInstanceSet;
		private int? m_ExecutionStartTZ;
		public bool ExecutionStartTZSet;
		private int? m_ExecutionFinishTZ;
		public bool ExecutionFinishTZSet;
		private int m_RestartCount;
		public bool RestartCountSet;
		private int m_RestartLimit;
		public bool RestartLimitSet;
		private int m_CurrentStepRestartCount;
		public bool CurrentStepRestartCountSet;
		private int m_CurrentStepRestartLimit;
		public bool CurrentStepRestartLimitSet;
		private int? m_NumberOfSteps;
		public bool NumberOfStepsSet;
		private Guid? m_LastStepInstanceOID;
		public bool LastStepInstanceOIDSet;
		private Guid? m_ChainID;
		public bool ChainIDSet;
		private Guid? m_CallingInstanceOID;
		public bool CallingInstanceOIDSet;
		private string m_ExecutionReason;
		public bool ExecutionReasonSet;
		private string m_LastCheckpoint;
		public bool LastCheckpointSet;
		private ExecutionType m_ExecutionType;
		public bool ExecutionTypeSet;
		private ClassID m_TriggerClass;
		public bool TriggerClassSet;
		private string m_CycleID;
		public bool CycleIDSet;
		private DateTime? m_ScheduledStartDT;
		public bool ScheduledStartDTSet;
		private string m_StatusMessage;
		public bool StatusMessageSet;
		private int? m_ScheduledStartTZ;
		public bool ScheduledStartTZSet;
		private string m_AcknowledgedByUserName;
		public bool AcknowledgedByUserNameSet;
		private DateTime? m_AcknowledgedTimestamp;
		public bool AcknowledgedTimestampSet;
		private DateTime? m_JobSubmittedDT;
		public bool JobSubmittedDTSet;
		private int? m_JobSubmittedTZ;
		public bool JobSubmittedTZSet;
		private DateTime? m_QueueEnterDT;
		public bool QueueEnterDTSet;
		private int? m_QueueEnterTZ;
		public bool QueueEnterTZSet;
		private DateTime? m_QueueLeaveDT;
		public bool QueueLeaveDTSet;
		private int? m_QueueLeaveTZ;
		public bool QueueLeaveTZSet;
		private DateTime? m_ConditionWaitStartDT;
		public bool ConditionWaitStartDTSet;
		private int? m_ConditionWaitStartTZ;
		public bool ConditionWaitStartTZSet;
		private DateTime? m_ConditionWaitEndDT;
		public bool ConditionWaitEndDTSet;
		private int? m_ConditionWaitEndTZ;
		public bool ConditionWaitEndTZSet;
		private DateTime? m_AgentWaitStartDT;
		public bool AgentWaitStartDTSet;
		private int? m_AgentWaitStartTZ;
		public bool AgentWaitStartTZSet;
		private DateTime? m_AgentWaitEndDT;
		public bool AgentWaitEndDTSet;
		private int? m_AgentWaitEndTZ;
		public bool AgentWaitEndTZSet;
		/// <summary>
		/// The collections start null and are created by their property getters on first read.
		/// TryReadXml can also fill them directly through ReadRelatedCollection.
		/// </summary>
		private DTOCollection<CapturedFileDTO> m_CapturedFiles;
		public bool CapturedFilesSet;
		private DTOCollection<ConditionStatusDTO> m_ConditionStatuses;
		public bool ConditionStatusesSet;
		private DTOCollection<ExecutionHistoryStepDTO> m_Steps;
		public bool StepsSet;
		private DTOCollection<LogMessageDTO> m_LogMessages;
		public bool LogMessagesSet;
		/// <summary>
		/// The single related objects are not created lazily. They stay null until assigned or read
		/// from XML.
		/// </summary>
		private ExclusionPeriodDTO m_ExclusionPeriod;
		public bool ExclusionPeriodSet;
		private JobDTO m_Job;
		public bool JobSet;
		private RemoteAgentDTO m_RemoteAgent;
		public bool RemoteAgentSet;

		/// <summary>
		/// The setter raises the flag even when the new value equals the current one, so assigning
		/// any value marks the member for output.
		/// </summary>
		public Guid JobOID
		{
			get { return m_JobOID; }
			set
			{
				m_JobOID = value;
				JobOIDSet = true;
			}
		}

		/// <summary>
		/// This is the raw half of ExecutionStart. Assigning it directly leaves ExecutionStartTZ
		/// untouched, so the record keeps whatever offset it had before.
		/// </summary>
		public DateTime? ExecutionStartDT
		{
			get { return m_ExecutionStartDT; }
			set
			{
				m_ExecutionStartDT = value;
				ExecutionStartDTSet = true;
			}
		}

		/// <summary>Format: A valid System.DateTimeOffset</summary>
		[IgnoreDataMember, System.Xml.Serialization.XmlIgnore]
		public virtual DateTimeOffset? ExecutionStart
		{
			// A null DateTime yields null whatever the offset member holds. Otherwise both halves
			// go to DateTimeHandling.ReadDateTimeOffset. The TZ half may still be null when only
			// the DateTime was assigned or received.
			get
			{
				if (ExecutionStartDT == null)
				{
					return null;
				}
				return DateTimeHandling.ReadDateTimeOffset(ExecutionStartDT, ExecutionStartTZ);
			}
			set
			{
				// Clearing goes through the two public properties, so both Set flags are raised.
				// WriteXml then emits two null elements instead of omitting them.
				if (value == null)
				{
					ExecutionStartDT = null;
					ExecutionStartTZ = null;
					return;
				}
				// The DateTime comes from DateTimeHandling.ToUTCDateTime, and the offset is stored
				// on the next line. For example, a value at -05:30 stores -330 in
				// ExecutionStartTZ.
				ExecutionStartDT = DateTimeHandling.ToUTCDateTime(value.Value);
				// DateTimeOffset offsets are whole minutes, so the int cast loses nothing. For
				// example, +01:00 gives 60.
				ExecutionStartTZ = (int) value.Value.Offset.TotalMinutes;
			}
		}

		/// <summary>
		/// This is the raw half of ExecutionFinish, with the same pairing as ExecutionStartDT. It
		/// can be assigned on its own without touching ExecutionFinishTZ.
		/// </summary>
		public DateTime? ExecutionFinishDT
		{
			get { return m_ExecutionFinishDT; }
			set
			{
				m_ExecutionFinishDT = value;
				ExecutionFinishDTSet = true;
			}
		}

		/// <summary>Format: A valid System.DateTimeOffset</summary>
		[IgnoreDataMember, System.Xml.Serialization.XmlIgnore]
		public virtual DateTimeOffset? ExecutionFinish
		{
			// ExecutionFinish follows the same rule as ExecutionStart: it is null when the
			// DateTime half is null, and otherwise built from both halves.
			get
			{
				if (ExecutionFinishDT == null)
				{
					return null;
				}
				return DateTimeHandling.ReadDateTimeOffset(ExecutionFinishDT, ExecutionFinishTZ);
			}
			// The start and finish keep separate offsets. For example, a start at +01:00 and a
			// finish at +02:00 store 60 and 120, and each getter rebuilds its own offset.
			set
			{
				if (value == null)
				{
					ExecutionFinishDT = null;
					ExecutionFinishTZ = null;
					return;
				}
				ExecutionFinishDT = DateTimeHandling.ToUTCDateTime(value.Value);
				ExecutionFinishTZ = (int) value.Value.Offset.TotalMinutes;
			}
		}

		/// <summary>
		/// JobState is an enum. TryReadXml and WriteXml pass it as an explicit type argument to
		/// XmlUtil.
		/// </summary>
		public JobState Status
		{
			get { return m_Status; }
			set
			{
				m_Status = value;
				StatusSet = true;
			}
		}

		public int InstanceID
		{
			get { return m_InstanceID; }
			set
			{
				m_InstanceID = value;
				InstanceIDSet = true;
			}
		}

		public int? MemoryUsage
		{
			get { return m_MemoryUsage; }
			set
			{
				m_MemoryUsage = value;
				MemoryUsageSet = true;
			}
		}

		public int? KernelModeTime
		{
			get { return m_KernelModeTime; }
			set
			{
				m_KernelModeTime = value;
				KernelModeTimeSet = true;
			}
		}

		public int? UserModeTime
		{
			get { return m_UserModeTime; }
			set
			{
				m_UserModeTime = value;
				UserModeTimeSet = true;
			}
		}

		public int? LastStepNumber
		{
			get { return m_LastStepNumber; }
			set
			{
				m_LastStepNumber = value;
				LastStepNumberSet = true;
			}
		}

		public Guid? AgentOID
		{
			get { return m_AgentOID; }
			set
			{
				m_AgentOID = value;
				AgentOIDSet = true;
			}
		}

		public string Comments
		{
			get { return m_Comments; }
			set
			{
				m_Comments = value;
				CommentsSet = true;
			}
		}

		/// <summary>
		/// StatusAcknowledged is a plain bool, so it reads as false until assigned, and it is
		/// written only once flagged.
		/// </summary>
		public bool StatusAcknowledged
		{
			get { return m_StatusAcknowledged; }
			set
			{
				m_StatusAcknowledged = value;
				StatusAcknowledgedSet = true;
			}
		}

		public Guid? ExecutionRequestID
		{
			get { return m_ExecutionRequestID; }
			set
			{
				m_ExecutionRequestID = value;
				ExecutionRequestIDSet = true;
			}
		}

		public int RecordID
		{
			get { return m_RecordID; }
			set
			{
				m_RecordID = value;
				RecordIDSet = true;
			}
		}

		public string ComputerName
		{
			get { return m_ComputerName; }
			set
			{
				m_ComputerName = value;
				ComputerNameSet = true;
			}
		}

		/// <summary>
		/// LocalInstance is a nullable bool, so three states can be written: true, false and null.
		/// </summary>
		public bool? LocalInstance
		{
			get { return m_LocalInstance; }
			set
			{
				m_LocalInstance = value;
				LocalInstanceSet = true;
			}
		}

		/// <summary>
		/// The TZ half is its own element in the XML. A reader may receive it without
		/// ExecutionStartDT, or the other way round.
		/// </summary>
		public int? ExecutionStartTZ
		{
			get { return m_ExecutionStartTZ; }
			set
			{
				m_ExecutionStartTZ = value;
				ExecutionStartTZSet = true;
			}
		}

		public int? ExecutionFinishTZ
		{
			get { return m_ExecutionFinishTZ; }
			set
			{
				m_ExecutionFinishTZ = value;
				ExecutionFinishTZSet = true;
			}
		}

		public int RestartCount
		{
			get { return m_RestartCount; }
			set
			{
				m_RestartCount = value;
				RestartCountSet = true;
			}
		}

		public int RestartLimit
		{
			get { return m_RestartLimit; }
			set
			{
				m_RestartLimit = value;
				RestartLimitSet = true;
			}
		}

		public int CurrentStepRestartCount
		{
			get { return m_CurrentStepRestartCount; }
			set
			{
				m_CurrentStepRestartCount = value;
				CurrentStepRestartCountSet = true;
			}
		}

		public int CurrentStepRestartLimit
		{
			get { return m_CurrentStepRestartLimit; }
			set
			{
				m_CurrentStepRestartLimit = value;
				CurrentStepRestartLimitSet = true;
			}
		}

		public int? NumberOfSteps
		{
			get { return m_NumberOfSteps; }
			set
			{
				m_NumberOfSteps = value;
				NumberOfStepsSet = true;
			}
		}

		public Guid? LastStepInstanceOID
		{
			get { return m_LastStepInstanceOID; }
			set
			{
				m_LastStepInstanceOID = value;
				LastStepInstanceOIDSet = true;
			}
		}

		public Guid? ChainID
		{
			get { return m_ChainID; }
			set
			{
				m_ChainID = value;
				ChainIDSet = true;
			}
		}

		public Guid? CallingInstanceOID
		{
			get { return m_CallingInstanceOID; }
			set
			{
				m_CallingInstanceOID = value;
				CallingInstanceOIDSet = true;
			}
		}

		public string ExecutionReason
		{
			get { return m_ExecutionReason; }
			set
			{
				m_ExecutionReason = value;
				ExecutionReasonSet = true;
			}
		}

		public string LastCheckpoint
		{
			get { return m_LastCheckpoint; }
			set
			{
				m_LastCheckpoint = value;
				LastCheckpointSet = true;
			}
		}

		/// <summary>
		/// ExecutionType names both the property and its enum type. In the explicit
		/// ReadValue&lt;ExecutionType&gt; and WriteValue&lt;ExecutionType&gt; calls, the name
		/// resolves to the type.
		/// </summary>
		public ExecutionType ExecutionType
		{
			get { return m_ExecutionType; }
			set
			{
				m_ExecutionType = value;
				ExecutionTypeSet = true;
			}
		}

		/// <summary>
		/// TriggerClass reuses the ClassID enum that CID returns for this class.
		/// </summary>
		public ClassID TriggerClass
		{
			get { return m_TriggerClass; }
			set
			{
				m_TriggerClass = value;
				TriggerClassSet = true;
			}
		}

		public string CycleID
		{
			get { return m_CycleID; }
			set
			{
				m_CycleID = value;
				CycleIDSet = true;
			}
		}

		/// <summary>
		/// This is the raw half of ScheduledStart, paired with ScheduledStartTZ further down.
		/// </summary>
		public DateTime? ScheduledStartDT
		{
			get { return m_ScheduledStartDT; }
			set
			{
				m_ScheduledStartDT = value;
				ScheduledStartDTSet = true;
			}
		}

		/// <summary>Format: A valid System.DateTimeOffset</summary>
		[IgnoreDataMember, System.Xml.Serialization.XmlIgnore]
		public virtual DateTimeOffset? ScheduledStart
		{
			// The getter returns null for a missing DateTime. Otherwise
			// DateTimeHandling.ReadDateTimeOffset combines it with ScheduledStartTZ.
			get
			{
				if (ScheduledStartDT == null)
				{
					return null;
				}
				return DateTimeHandling.ReadDateTimeOffset(ScheduledStartDT, ScheduledStartTZ);
			}
			set
			{
				// Assigning null clears both halves and flags both for output.
				if (value == null)
				{
					ScheduledStartDT = null;
					ScheduledStartTZ = null;
					return;
				}
				// For example, a scheduled value at +09:00 stores 540 in ScheduledStartTZ on the
				// next line, and the DateTime comes from DateTimeHandling.ToUTCDateTime.
				ScheduledStartDT = DateTimeHandling.ToUTCDateTime(value.Value);
				ScheduledStartTZ = (int) value.Value.Offset.TotalMinutes;
			}
		}

		public string StatusMessage
		{
			get { return m_StatusMessage; }
			set
			{
				m_StatusMessage = value;
				StatusMessageSet = true;
			}
		}

		public int? ScheduledStartTZ
		{
			get { return m_ScheduledStartTZ; }
			set
			{
				m_ScheduledStartTZ = value;
				ScheduledStartTZSet = true;
			}
		}

		public string AcknowledgedByUserName
		{
			get { return m_AcknowledgedByUserName; }
			set
			{
				m_AcknowledgedByUserName = value;
				AcknowledgedByUserNameSet = true;
			}
		}

		/// <summary>
		/// AcknowledgedTimestamp is a lone DateTime with no TZ partner and no DateTimeOffset
		/// wrapper, so no offset is stored for it.
		/// </summary>
		public DateTime? AcknowledgedTimestamp
		{
			get { return m_AcknowledgedTimestamp; }
			set
			{
				m_AcknowledgedTimestamp = value;
				AcknowledgedTimestampSet = true;
			}
		}

		public DateTime? JobSubmittedDT
		{
			get { return m_JobSubmittedDT; }
			set
			{
				m_JobSubmittedDT = value;
				JobSubmittedDTSet = true;
			}
		}

		/// <summary>Format: A valid System.DateTimeOffset</summary>
		[IgnoreDataMember, System.Xml.Serialization.XmlIgnore]
		public virtual DateTimeOffset? JobSubmitted
		{
			// JobSubmitted rebuilds its value from JobSubmittedDT and JobSubmittedTZ in the same
			// way as the other timestamp wrappers.
			get
			{
				if (JobSubmittedDT == null)
				{
					return null;
				}
				return DateTimeHandling.ReadDateTimeOffset(JobSubmittedDT, JobSubmittedTZ);
			}
			set
			{
				if (value == null)
				{
					JobSubmittedDT = null;
					JobSubmittedTZ = null;
					return;
				}
				// For example, a submission at -08:00 stores -480 in JobSubmittedTZ.
				JobSubmittedDT = DateTimeHandling.ToUTCDateTime(value.Value);
				JobSubmittedTZ = (int) value.Value.Offset.TotalMinutes;
			}
		}

		public int? JobSubmittedTZ
		{
			get { return m_JobSubmittedTZ; }
			set
			{
				m_JobSubmittedTZ = value;
				JobSubmittedTZSet = true;
			}
		}

		public DateTime? QueueEnterDT
		{
			get { return m_QueueEnterDT; }
			set
			{
				m_QueueEnterDT = value;
				QueueEnterDTSet = true;
			}
		}

		/// <summary>Format: A valid System.DateTimeOffset</summary>
		[IgnoreDataMember, System.Xml.Serialization.XmlIgnore]
		public virtual DateTimeOffset? QueueEnter
		{
			// QueueEnter returns null until QueueEnterDT has a value.
			get
			{
				if (QueueEnterDT == null)
				{
					return null;
				}
				return DateTimeHandling.ReadDateTimeOffset(QueueEnterDT, QueueEnterTZ);
			}
			set
			{
				if (value == null)
				{
					QueueEnterDT = null;
					QueueEnterTZ = null;
					return;
				}
				// QueueEnter is split as usual. For example, +05:30 gives 330 in QueueEnterTZ.
				QueueEnterDT = DateTimeHandling.ToUTCDateTime(value.Value);
				QueueEnterTZ = (int) value.Value.Offset.TotalMinutes;
			}
		}

		public int? QueueEnterTZ
		{
			get { return m_QueueEnterTZ; }
			set
			{
				m_QueueEnterTZ = value;
				QueueEnterTZSet = true;
			}
		}

		public DateTime? QueueLeaveDT
		{
			get { return m_QueueLeaveDT; }
			set
			{
				m_QueueLeaveDT = value;
				QueueLeaveDTSet = true;
			}
		}

		/// <summary>Format: A valid System.DateTimeOffset</summary>
		[IgnoreDataMember, System.Xml.Serialization.XmlIgnore]
		public virtual DateTimeOffset? QueueLeave
		{
			// QueueLeave pairs QueueLeaveDT with QueueLeaveTZ.
			get
			{
				if (QueueLeaveDT == null)
				{
					return null;
				}
				return DateTimeHandling.ReadDateTimeOffset(QueueLeaveDT, QueueLeaveTZ);
			}
			set
			{
				if (value == null)
				{
					QueueLeaveDT = null;
					QueueLeaveTZ = null;
					return;
				}
				// The QueueLeave pair is independent of the QueueEnter pair, and each keeps its
				// own offset.
				QueueLeaveDT = DateTimeHandling.ToUTCDateTime(value.Value);
				QueueLeaveTZ = (int) value.Value.Offset.TotalMinutes;
			}
		}

		public int? QueueLeaveTZ
		{
			get { return m_QueueLeaveTZ; }
			set
			{
				m_QueueLeaveTZ = value;
				QueueLeaveTZSet = true;
			}
		}

		public DateTime? ConditionWaitStartDT
		{
			get { return m_ConditionWaitStartDT; }
			set
			{
				m_ConditionWaitStartDT = value;
				ConditionWaitStartDTSet = true;
			}
		}

		/// <summary>Format: A valid System.DateTimeOffset</summary>
		[IgnoreDataMember, System.Xml.Serialization.XmlIgnore]
		public virtual DateTimeOffset? ConditionWaitStart
		{
			// ConditionWaitStart rebuilds its value from ConditionWaitStartDT and
			// ConditionWaitStartTZ.
			get
			{
				if (ConditionWaitStartDT == null)
				{
					return null;
				}
				return DateTimeHandling.ReadDateTimeOffset(ConditionWaitStartDT, ConditionWaitStartTZ);
			}
			set
			{
				if (value == null)
				{
					ConditionWaitStartDT = null;
					ConditionWaitStartTZ = null;
					return;
				}
				// For example, an offset of zero stores 0 in ConditionWaitStartTZ, which is a
				// value and not null, so the TZ member is still written.
				ConditionWaitStartDT = DateTimeHandling.ToUTCDateTime(value.Value);
				ConditionWaitStartTZ = (int) value.Value.Offset.TotalMinutes;
			}
		}

		public int? ConditionWaitStartTZ
		{
			get { return m_ConditionWaitStartTZ; }
			set
			{
				m_ConditionWaitStartTZ = value;
				ConditionWaitStartTZSet = true;
			}
		}

		public DateTime? ConditionWaitEndDT
		{
			get { return m_ConditionWaitEndDT; }
			set
			{
				m_ConditionWaitEndDT = value;
				ConditionWaitEndDTSet = true;
			}
		}

		/// <summary>Format: A valid System.DateTimeOffset</summary>
		[IgnoreDataMember, System.Xml.Serialization.XmlIgnore]
		public virtual DateTimeOffset? ConditionWaitEnd
		{
			// ConditionWaitEnd pairs ConditionWaitEndDT with ConditionWaitEndTZ.
			get
			{
				if (ConditionWaitEndDT == null)
				{
					return null;
				}
				return DateTimeHandling.ReadDateTimeOffset(ConditionWaitEndDT, ConditionWaitEndTZ);
			}
			set
			{
				if (value == null)
				{
					// Clearing the wait end flags both halves for output as nulls.
					ConditionWaitEndDT = null;
					ConditionWaitEndTZ = null;
					return;
				}
				ConditionWaitEndDT = DateTimeHandling.ToUTCDateTime(value.Value);
				ConditionWaitEndTZ = (int) value.Value.Offset.TotalMinutes;
			}
		}

		public int? ConditionWaitEndTZ
		{
			get { return m_ConditionWaitEndTZ; }
			set
			{
				m_ConditionWaitEndTZ = value;
				ConditionWaitEndTZSet = true;
			}
		}

		public DateTime? AgentWaitStartDT
		{
			get { return m_AgentWaitStartDT; }
			set
			{
				m_AgentWaitStartDT = value;
				AgentWaitStartDTSet = true;
			}
		}

		/// <summary>Format: A valid System.DateTimeOffset</summary>
		[IgnoreDataMember, System.Xml.Serialization.XmlIgnore]
		public virtual DateTimeOffset? AgentWaitStart
		{
			// AgentWaitStart pairs AgentWaitStartDT with AgentWaitStartTZ.
			get
			{
				if (AgentWaitStartDT == null)
				{
					return null;
				}
				return DateTimeHandling.ReadDateTimeOffset(AgentWaitStartDT, AgentWaitStartTZ);
			}
			set
			{
				if (value == null)
				{
					AgentWaitStartDT = null;
					AgentWaitStartTZ = null;
					return;
				}
				// For example, +03:00 gives 180 in AgentWaitStartTZ.
				AgentWaitStartDT = DateTimeHandling.ToUTCDateTime(value.Value);
				AgentWaitStartTZ = (int) value.Value.Offset.TotalMinutes;
			}
		}

		public int? AgentWaitStartTZ
		{
			get { return m_AgentWaitStartTZ; }
			set
			{
				m_AgentWaitStartTZ = value;
				AgentWaitStartTZSet = true;
			}
		}

		public DateTime? AgentWaitEndDT
		{
			get { return m_AgentWaitEndDT; }
			set
			{
				m_AgentWaitEndDT = value;
				AgentWaitEndDTSet = true;
			}
		}

		/// <summary>Format: A valid System.DateTimeOffset</summary>
		[IgnoreDataMember, System.Xml.Serialization.XmlIgnore]
		public virtual DateTimeOffset? AgentWaitEnd
		{
			// AgentWaitEnd pairs AgentWaitEndDT with AgentWaitEndTZ.
			get
			{
				if (AgentWaitEndDT == null)
				{
					return null;
				}
				return DateTimeHandling.ReadDateTimeOffset(AgentWaitEndDT, AgentWaitEndTZ);
			}
			set
			{
				if (value == null)
				{
					AgentWaitEndDT = null;
					AgentWaitEndTZ = null;
					return;
				}
				// Each of the two wait-end pairs is written as two separate elements by WriteXml.
				AgentWaitEndDT = DateTimeHandling.ToUTCDateTime(value.Value);
				AgentWaitEndTZ = (int) value.Value.Offset.TotalMinutes;
			}
		}

		public int? AgentWaitEndTZ
		{
			get { return m_AgentWaitEndTZ; }
			set
			{
				m_AgentWaitEndTZ = value;
				AgentWaitEndTZSet = true;
			}
		}

		/// <summary>Initializes a new instance of this class.</summary>
		public ExecutionHistoryItemDTO()
		{
		}

		/// <summary>Name of the class of this object</summary>
		public override string ClassKeyName
		{
			// This returns fixed text that matches the ClassID member used by CID.
			get { return "ExecutionHistoryItem"; }
		}

		/// <summary>The unique identifier for this type of DTO</summary>
		[IgnoreDataMember, System.Xml.Serialization.XmlIgnore]
		public override ClassID CID
		{
			// CID is excluded from data contract and XmlSerializer output, and the getter always
			// returns the same member.
			get { return ClassID.ExecutionHistoryItem; }
		}

		/// <summary>Collection of captured files, one element for each file</summary>
		public DTOCollection<CapturedFileDTO> CapturedFiles
		{
			// The getter creates the collection and raises the flag on first read. Even a read
			// that only checks the count marks CapturedFiles for output, so WriteXml then writes
			// it, empty if nothing was added.
			get
			{
				if (m_CapturedFiles == null)
				{
					m_CapturedFiles = new DTOCollection<CapturedFileDTO>();
					CapturedFilesSet = true;
				}
				return m_CapturedFiles;
			}
			// A null can be assigned here; that raises the flag, and the next get replaces the
			// null with an empty collection. WriteXml reads the collection through this getter, so
			// a null-assigned collection goes out empty.
			set
			{
				m_CapturedFiles = value;
				CapturedFilesSet = true;
			}
		}

		/// <summary>Collection of condition statuses, one element for each condition</summary>
		public DTOCollection<ConditionStatusDTO> ConditionStatuses
		{
			// ConditionStatuses uses the same lazy creation as CapturedFiles, and reading it also
			// raises ConditionStatusesSet.
			get
			{
				if (m_ConditionStatuses == null)
				{
					m_ConditionStatuses = new DTOCollection<ConditionStatusDTO>();
					ConditionStatusesSet = true;
				}
				return m_ConditionStatuses;
			}
			set
			{
				m_ConditionStatuses = value;
				ConditionStatusesSet = true;
			}
		}

		/// <summary>Collection of steps, one element for each step</summary>
		public DTOCollection<ExecutionHistoryStepDTO> Steps
		{
			// Steps is created on first read. Once it has been read or assigned, it is written.
			get
			{
				if (m_Steps == null)
				{
					m_Steps = new DTOCollection<ExecutionHistoryStepDTO>();
					StepsSet = true;
				}
				return m_Steps;
			}
			set
			{
				m_Steps = value;
				StepsSet = true;
			}
		}

		/// <summary>Collection of log messages, one element for each message</summary>
		public DTOCollection<LogMessageDTO> LogMessages
		{
			// LogMessages is created on first read. The getter raises LogMessagesSet when it
			// builds the empty collection.
			get
			{
				if (m_LogMessages == null)
				{
					m_LogMessages = new DTOCollection<LogMessageDTO>();
					LogMessagesSet = true;
				}
				return m_LogMessages;
			}
			set
			{
				m_LogMessages = value;
				LogMessagesSet = true;
			}
		}

		/// <summary>
		/// ExclusionPeriod has no lazy creation. A null assigned here is flagged and passed to
		/// WriteRelatedDTO as null.
		/// </summary>
		public ExclusionPeriodDTO ExclusionPeriod
		{
			get { return m_ExclusionPeriod; }
			set
			{
				m_ExclusionPeriod = value;
				ExclusionPeriodSet = true;
			}
		}

		public JobDTO Job
		{
			get { return m_Job; }
			set
			{
				m_Job = value;
				JobSet = true;
			}
		}

		public RemoteAgentDTO RemoteAgent
		{
			get { return m_RemoteAgent; }
			set
			{
				m_RemoteAgent = value;
				RemoteAgentSet = true;
			}
		}

		/// <summary>
		/// The method returns true when the element at the reader was consumed by the base class,
		/// by this switch, or by CustomReadXml. It returns false only when CustomReadXml also
		/// rejects the name.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			// The base class gets the first chance, so a base element whose local name matches a
			// case below never reaches this switch.
			if (base.TryReadXml(context, reader)) return true;
			// Matching uses LocalName only, so element prefixes and namespaces play no part in
			// choosing a member.
			switch (reader.LocalName)
			{
				case "JobOID":
					// The current property value is passed as the second argument to
					// XmlUtil.ReadValue, and its type selects the overload. The backing field is
					// written directly and the flag raised by hand, which has the same effect as
					// the setter. Reading an element and then writing this object therefore sends
					// that element back.
					m_JobOID = XmlUtil.ReadValue(reader, JobOID);
					JobOIDSet = true;
					return true;
				case "ExecutionStartDT":
					m_ExecutionStartDT = XmlUtil.ReadValue(reader, ExecutionStartDT);
					ExecutionStartDTSet = true;
					return true;
				case "ExecutionFinishDT":
					m_ExecutionFinishDT = XmlUtil.ReadValue(reader, ExecutionFinishDT);
					ExecutionFinishDTSet = true;
					return true;
				case "Status":
					// Enum members name their type explicitly. Here it is JobState, and the same
					// holds for ExecutionType and TriggerClass.
					m_Status = XmlUtil.ReadValue<JobState>(reader, Status);
					StatusSet = true;
					return true;
				case "InstanceID":
					m_InstanceID = XmlUtil.ReadValue(reader, InstanceID);
					InstanceIDSet = true;
					return true;
				case "MemoryUsage":
					m_MemoryUsage = XmlUtil.ReadValue(reader, MemoryUsage);
					MemoryUsageSet = true;
					return true;
				case "KernelModeTime":
					m_KernelModeTime = XmlUtil.ReadValue(reader, KernelModeTime);
					KernelModeTimeSet = true;
					return true;
				case "UserModeTime":
					m_UserModeTime = XmlUtil.ReadValue(reader, UserModeTime);
					UserModeTimeSet = true;
					return true;
				case "LastStepNumber":
					m_LastStepNumber = XmlUtil.ReadValue(reader, LastStepNumber);
					LastStepNumberSet = true;
					return true;
				case "AgentOID":
					m_AgentOID = XmlUtil.ReadValue(reader, AgentOID);
					AgentOIDSet = true;
					return true;
				case "Comments":
					m_Comments = XmlUtil.ReadValue(reader, Comments);
					CommentsSet = true;
					return true;
				case "StatusAcknowledged":
					m_StatusAcknowledged = XmlUtil.ReadValue(reader, StatusAcknowledged);
					StatusAcknowledgedSet = true;
					return true;
				case "ExecutionRequestID":
					m_ExecutionRequestID = XmlUtil.ReadValue(reader, ExecutionRequestID);
					ExecutionRequestIDSet = true;
					return true;
				case "RecordID":
					m_RecordID = XmlUtil.ReadValue(reader, RecordID);
					RecordIDSet = true;
					return true;
				case "ComputerName":
					m_ComputerName = XmlUtil.ReadValue(reader, ComputerName);
					ComputerNameSet = true;
					return true;
				case "LocalInstance":
					m_LocalInstance = XmlUtil.ReadValue(reader, LocalInstance);
					LocalInstanceSet = true;
					return true;
				case "ExecutionStartTZ":
					m_ExecutionStartTZ = XmlUtil.ReadValue(reader, ExecutionStartTZ);
					ExecutionStartTZSet = true;
					return true;
				case "ExecutionFinishTZ":
					m_ExecutionFinishTZ = XmlUtil.ReadValue(reader, ExecutionFinishTZ);
					ExecutionFinishTZSet = true;
					return true;
				case "RestartCount":
					m_RestartCount = XmlUtil.ReadValue(reader, RestartCount);
					RestartCountSet = true;
					return true;
				case "RestartLimit":
					m_RestartLimit = XmlUtil.ReadValue(reader, RestartLimit);
					RestartLimitSet = true;
					return true;
				case "CurrentStepRestartCount":
					m_CurrentStepRestartCount = XmlUtil.ReadValue(reader, CurrentStepRestartCount);
					CurrentStepRestartCountSet = true;
					return true;
				case "CurrentStepRestartLimit":
					m_CurrentStepRestartLimit = XmlUtil.ReadValue(reader, CurrentStepRestartLimit);
					CurrentStepRestartLimitSet = true;
					return true;
				case "NumberOfSteps":
					m_NumberOfSteps = XmlUtil.ReadValue(reader, NumberOfSteps);
					NumberOfStepsSet = true;
					return true;
				case "LastStepInstanceOID":
					m_LastStepInstanceOID = XmlUtil.ReadValue(reader, LastStepInstanceOID);
					LastStepInstanceOIDSet = true;
					return true;
				case "ChainID":
					m_ChainID = XmlUtil.ReadValue(reader, ChainID);
					ChainIDSet = true;
					return true;
				case "CallingInstanceOID":
					m_CallingInstanceOID = XmlUtil.ReadValue(reader, CallingInstanceOID);
					CallingInstanceOIDSet = true;
					return true;
				case "ExecutionReason":
					m_ExecutionReason = XmlUtil.ReadValue(reader, ExecutionReason);
					ExecutionReasonSet = true;
					return true;
				case "LastCheckpoint":
					m_LastCheckpoint = XmlUtil.ReadValue(reader, LastCheckpoint);
					LastCheckpointSet = true;
					return true;
				case "ExecutionType":
					m_ExecutionType = XmlUtil.ReadValue<ExecutionType>(reader, ExecutionType);
					ExecutionTypeSet = true;
					return true;
				case "TriggerClass":
					m_TriggerClass = XmlUtil.ReadValue<ClassID>(reader, TriggerClass);
					TriggerClassSet = true;
					return true;
				case "CycleID":
					m_CycleID = XmlUtil.ReadValue(reader, CycleID);
					CycleIDSet = true;
					return true;
				case "ScheduledStartDT":
					m_ScheduledStartDT = XmlUtil.ReadValue(reader, ScheduledStartDT);
					ScheduledStartDTSet = true;
					return true;
				case "StatusMessage":
					m_StatusMessage = XmlUtil.ReadValue(reader, StatusMessage);
					StatusMessageSet = true;
					return true;
				case "ScheduledStartTZ":
					m_ScheduledStartTZ = XmlUtil.ReadValue(reader, ScheduledStartTZ);
					ScheduledStartTZSet = true;
					return true;
				case "AcknowledgedByUserName":
					m_AcknowledgedByUserName = XmlUtil.ReadValue(reader, AcknowledgedByUserName);
					AcknowledgedByUserNameSet = true;
					return true;
				case "AcknowledgedTimestamp":
					m_AcknowledgedTimestamp = XmlUtil.ReadValue(reader, AcknowledgedTimestamp);
					AcknowledgedTimestampSet = true;
					return true;
				case "JobSubmittedDT":
					m_JobSubmittedDT = XmlUtil.ReadValue(reader, JobSubmittedDT);
					JobSubmittedDTSet = true;
					return true;
				case "JobSubmittedTZ":
					m_JobSubmittedTZ = XmlUtil.ReadValue(reader, JobSubmittedTZ);
					JobSubmittedTZSet = true;
					return true;
				case "QueueEnterDT":
					m_QueueEnterDT = XmlUtil.ReadValue(reader, QueueEnterDT);
					QueueEnterDTSet = true;
					return true;
				case "QueueEnterTZ":
					m_QueueEnterTZ = XmlUtil.ReadValue(reader, QueueEnterTZ);
					QueueEnterTZSet = true;
					return true;
				case "QueueLeaveDT":
					m_QueueLeaveDT = XmlUtil.ReadValue(reader, QueueLeaveDT);
					QueueLeaveDTSet = true;
					return true;
				case "QueueLeaveTZ":
					m_QueueLeaveTZ = XmlUtil.ReadValue(reader, QueueLeaveTZ);
					QueueLeaveTZSet = true;
					return true;
				case "ConditionWaitStartDT":
					m_ConditionWaitStartDT = XmlUtil.ReadValue(reader, ConditionWaitStartDT);
					ConditionWaitStartDTSet = true;
					return true;
				case "ConditionWaitStartTZ":
					m_ConditionWaitStartTZ = XmlUtil.ReadValue(reader, ConditionWaitStartTZ);
					ConditionWaitStartTZSet = true;
					return true;
				case "ConditionWaitEndDT":
					m_ConditionWaitEndDT = XmlUtil.ReadValue(reader, ConditionWaitEndDT);
					ConditionWaitEndDTSet = true;
					return true;
				case "ConditionWaitEndTZ":
					m_ConditionWaitEndTZ = XmlUtil.ReadValue(reader, ConditionWaitEndTZ);
					ConditionWaitEndTZSet = true;
					return true;
				case "AgentWaitStartDT":
					m_AgentWaitStartDT = XmlUtil.ReadValue(reader, AgentWaitStartDT);
					AgentWaitStartDTSet = true;
					return true;
				case "AgentWaitStartTZ":
					m_AgentWaitStartTZ = XmlUtil.ReadValue(reader, AgentWaitStartTZ);
					AgentWaitStartTZSet = true;
					return true;
				case "AgentWaitEndDT":
					m_AgentWaitEndDT = XmlUtil.ReadValue(reader, AgentWaitEndDT);
					AgentWaitEndDTSet = true;
					return true;
				case "AgentWaitEndTZ":
					m_AgentWaitEndTZ = XmlUtil.ReadValue(reader, AgentWaitEndTZ);
					AgentWaitEndTZSet = true;
					return true;
				case "ExclusionPeriod":
					// ReadRelatedDTO fills both the backing field and its Set flag through out
					// parameters, so this case does not raise the flag itself.
					this.ReadRelatedDTO<ExclusionPeriodDTO>(context, reader, "ExclusionPeriod", out m_ExclusionPeriod, out ExclusionPeriodSet);
					return true;
				case "Job":
					this.ReadRelatedDTO<JobDTO>(context, reader, "Job", out m_Job, out JobSet);
					return true;
				case "RemoteAgent":
					this.ReadRelatedDTO<RemoteAgentDTO>(context, reader, "RemoteAgent", out m_RemoteAgent, out RemoteAgentSet);
					return true;
				case "CapturedFiles":
					// Collections are read into the backing fields through out parameters, so the
					// lazy getters are bypassed while reading.
					this.ReadRelatedCollection(context, reader, "CapturedFiles", out m_CapturedFiles, out CapturedFilesSet);
					return true;
				case "ConditionStatuses":
					this.ReadRelatedCollection(context, reader, "ConditionStatuses", out m_ConditionStatuses, out ConditionStatusesSet);
					return true;
				case "Steps":
					this.ReadRelatedCollection(context, reader, "Steps", out m_Steps, out StepsSet);
					return true;
				case "LogMessages":
					this.ReadRelatedCollection(context, reader, "LogMessages", out m_LogMessages, out LogMessagesSet);
					return true;
				default:
					// An unmatched name falls through to CustomReadXml, and its result becomes
					// this method's result.
					return CustomReadXml(context, reader);
			}
		}

		/// <summary>
		/// The method first writes a reference for an object already in context.WrittenObjects.
		/// Otherwise it calls the base class, stops there if IsReference is set, and then writes
		/// flagged scalars, related objects, collections and finally the custom fields.
		/// </summary>
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// The "ref" attribute carries only UniqueID, so an object reached twice in one graph
			// is written in full once. This check must come before any child element is written,
			// because XmlWriter accepts attributes only before element content.
			if (context.WrittenObjects.Contains(this))
			{
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}
			// When IsReference is true, only the base class output is written. No member below,
			// and no custom field, is emitted.
			base.WriteXml(context, writer);
			if (IsReference) return;
			// Each scalar is written only if its flag is raised. The element names here match the
			// case labels in TryReadXml, so output read back restores the same members and flags.
			if (JobOIDSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "JobOID", JobOID);
			}
			if (ExecutionStartDTSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionStartDT", ExecutionStartDT);
			}
			if (ExecutionFinishDTSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionFinishDT", ExecutionFinishDT);
			}
			if (StatusSet)
			{
				XmlUtil.WriteValue<JobState>(writer, TargetDTOVersion, "Status", Status);
			}
			if (InstanceIDSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "InstanceID", InstanceID);
			}
			if (MemoryUsageSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "MemoryUsage", MemoryUsage);
			}
			if (KernelModeTimeSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "KernelModeTime", KernelModeTime);
			}
			if (UserModeTimeSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "UserModeTime", UserModeTime);
			}
			if (LastStepNumberSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "LastStepNumber", LastStepNumber);
			}
			if (AgentOIDSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "AgentOID", AgentOID);
			}
			if (CommentsSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "Comments", Comments);
			}
			if (StatusAcknowledgedSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "StatusAcknowledged", StatusAcknowledged);
			}
			if (ExecutionRequestIDSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionRequestID", ExecutionRequestID);
			}
			if (RecordIDSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "RecordID", RecordID);
			}
			if (ComputerNameSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ComputerName", ComputerName);
			}
			if (LocalInstanceSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "LocalInstance", LocalInstance);
			}
			if (ExecutionStartTZSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionStartTZ", ExecutionStartTZ);
			}
			if (ExecutionFinishTZSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionFinishTZ", ExecutionFinishTZ);
			}
			if (RestartCountSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "RestartCount", RestartCount);
			}
			if (RestartLimitSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "RestartLimit", RestartLimit);
			}
			if (CurrentStepRestartCountSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "CurrentStepRestartCount", CurrentStepRestartCount);
			}
			if (CurrentStepRestartLimitSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "CurrentStepRestartLimit", CurrentStepRestartLimit);
			}
			if (NumberOfStepsSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "NumberOfSteps", NumberOfSteps);
			}
			if (LastStepInstanceOIDSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "LastStepInstanceOID", LastStepInstanceOID);
			}
			if (ChainIDSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ChainID", ChainID);
			}
			if (CallingInstanceOIDSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "CallingInstanceOID", CallingInstanceOID);
			}
			if (ExecutionReasonSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionReason", ExecutionReason);
			}
			if (LastCheckpointSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "LastCheckpoint", LastCheckpoint);
			}
			if (ExecutionTypeSet)
			{
				XmlUtil.WriteValue<ExecutionType>(writer, TargetDTOVersion, "ExecutionType", ExecutionType);
			}
			if (TriggerClassSet)
			{
				XmlUtil.WriteValue<ClassID>(writer, TargetDTOVersion, "TriggerClass", TriggerClass);
			}
			if (CycleIDSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "CycleID", CycleID);
			}
			if (ScheduledStartDTSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ScheduledStartDT", ScheduledStartDT);
			}
			if (StatusMessageSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "StatusMessage", StatusMessage);
			}
			if (ScheduledStartTZSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ScheduledStartTZ", ScheduledStartTZ);
			}
			if (AcknowledgedByUserNameSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "AcknowledgedByUserName", AcknowledgedByUserName);
			}
			if (AcknowledgedTimestampSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "AcknowledgedTimestamp", AcknowledgedTimestamp);
			}
			if (JobSubmittedDTSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "JobSubmittedDT", JobSubmittedDT);
			}
			if (JobSubmittedTZSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "JobSubmittedTZ", JobSubmittedTZ);
			}
			if (QueueEnterDTSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "QueueEnterDT", QueueEnterDT);
			}
			if (QueueEnterTZSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "QueueEnterTZ", QueueEnterTZ);
			}
			if (QueueLeaveDTSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "QueueLeaveDT", QueueLeaveDT);
			}
			if (QueueLeaveTZSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "QueueLeaveTZ", QueueLeaveTZ);
			}
			if (ConditionWaitStartDTSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ConditionWaitStartDT", ConditionWaitStartDT);
			}
			if (ConditionWaitStartTZSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ConditionWaitStartTZ", ConditionWaitStartTZ);
			}
			if (ConditionWaitEndDTSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ConditionWaitEndDT", ConditionWaitEndDT);
			}
			if (ConditionWaitEndTZSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ConditionWaitEndTZ", ConditionWaitEndTZ);
			}
			if (AgentWaitStartDTSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "AgentWaitStartDT", AgentWaitStartDT);
			}
			if (AgentWaitStartTZSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "AgentWaitStartTZ", AgentWaitStartTZ);
			}
			if (AgentWaitEndDTSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "AgentWaitEndDT", AgentWaitEndDT);
			}
			if (AgentWaitEndTZSet)
			{
				XmlUtil.WriteValue(writer, TargetDTOVersion, "AgentWaitEndTZ", AgentWaitEndTZ);
			}

			// Single related objects follow every scalar. WriteRelatedDTO receives the object even
			// when it is null, as long as its flag is raised.
			if (ExclusionPeriodSet)
			{
				WriteRelatedDTO(context, writer, "ExclusionPeriod", ExclusionPeriod);
			}
			if (JobSet)
			{
				WriteRelatedDTO(context, writer, "Job", Job);
			}
			if (RemoteAgentSet)
			{
				WriteRelatedDTO(context, writer, "RemoteAgent", RemoteAgent);
			}
			// Collections are read through their getters here. A flag raised by assigning null
			// therefore produces an empty collection element, not a null one.
			if (CapturedFilesSet)
			{
				this.WriteRelatedCollection<CapturedFileDTO>(context, writer, "CapturedFiles", CapturedFiles);
			}
			if (ConditionStatusesSet)
			{
				this.WriteRelatedCollection<ConditionStatusDTO>(context, writer, "ConditionStatuses", ConditionStatuses);
			}
			if (StepsSet)
			{
				this.WriteRelatedCollection<ExecutionHistoryStepDTO>(context, writer, "Steps", Steps);
			}
			if (LogMessagesSet)
			{
				this.WriteRelatedCollection<LogMessageDTO>(context, writer, "LogMessages", LogMessages);
			}
			// Custom fields are written last and only on the full path, because the reference path
			// returned earlier.
			CustomWriteXml(context, writer);
		}

		/// <summary>
		/// The explicit IJobInstance.OID implementation returns the OID inherited from the base
		/// class.
		/// </summary>
		Guid IJobInstance.OID
		{
			get { return OID; }
		}

		/// <summary>
		/// This handles the flagless public fields. The base class gets the first chance, each
		/// field is assigned directly, and any other name returns false.
		/// </summary>
		protected override bool CustomReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.CustomReadXml(context, reader))
			{
				return true;
			}
			switch (reader.LocalName)
			{
				case "LastStepDescription":
					LastStepDescription = XmlUtil.ReadValue(reader, LastStepDescription);
					return true;
				case "LastStepName":
					LastStepName = XmlUtil.ReadValue(reader, LastStepName);
					return true;
				case "JobName":
					JobName = XmlUtil.ReadValue(reader, JobName);
					return true;
				case "GroupOID":
					GroupOID = XmlUtil.ReadValue(reader, GroupOID);
					return true;
				case "GroupName":
					GroupName = XmlUtil.ReadValue(reader, GroupName);
					return true;
				case "QueueOID":
					QueueOID = XmlUtil.ReadValue(reader, QueueOID);
					return true;
				case "QueueName":
					QueueName = XmlUtil.ReadValue(reader, QueueName);
					return true;
				case "TagList":
					TagList = XmlUtil.ReadValue(reader, TagList);
					return true;
				case "AgentName":
					AgentName = XmlUtil.ReadValue(reader, AgentName);
					return true;
				case "Priority":
					Priority = XmlUtil.ReadValue(reader, Priority);
					return true;
				case "PriorityOverride":
					PriorityOverride = XmlUtil.ReadValue(reader, PriorityOverride);
					return true;
				case "OriginalQueueOrder":
					OriginalQueueOrder = XmlUtil.ReadValue(reader, OriginalQueueOrder);
					return true;
				case "QueueOrderOverride":
					QueueOrderOverride = XmlUtil.ReadValue(reader, QueueOrderOverride);
					return true;
				case "QueueState":
					// QueueState is both a field and its enum type. In ReadValue<QueueState> the
					// type argument resolves to the enum, while the second argument is the field.
					QueueState = XmlUtil.ReadValue<QueueState>(reader, QueueState);
					return true;
				case "QueueAddTimeDT":
					QueueAddTimeDT = XmlUtil.ReadValue(reader, QueueAddTimeDT);
					return true;
				case "QueueAddTimeTZ":
					QueueAddTimeTZ = XmlUtil.ReadValue(reader, QueueAddTimeTZ);
					return true;
			}
			// False reports that no handler in this class recognised the element.
			return false;
		}

		/// <summary>
		/// All sixteen custom fields are written every time this runs, nulls included, because they
		/// have no Set flags. The order here is fixed, after whatever the base class writes.
		/// </summary>
		protected override void CustomWriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// The base class custom output comes first, so its elements precede these in the XML.
			base.CustomWriteXml(context, writer);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "LastStepDescription", LastStepDescription);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "LastStepName", LastStepName);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "JobName", JobName);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "GroupOID", GroupOID);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "GroupName", GroupName);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "QueueOID", QueueOID);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "QueueName", QueueName);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "TagList", TagList);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "AgentName", AgentName);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "Priority", Priority);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "PriorityOverride", PriorityOverride);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "OriginalQueueOrder", OriginalQueueOrder);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "QueueOrderOverride", QueueOrderOverride);
			XmlUtil.WriteValue<QueueState>(writer, TargetDTOVersion, "QueueState", QueueState);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "QueueAddTimeDT", QueueAddTimeDT);
			XmlUtil.WriteValue(writer, TargetDTOVersion, "QueueAddTimeTZ", QueueAddTimeTZ);
		}


		/// <summary>
		/// QueueAddTime wraps the public fields QueueAddTimeDT and QueueAddTimeTZ. Since no Set
		/// flags are involved, assigning it only changes the two field values.
		/// </summary>
		public virtual DateTimeOffset? QueueAddTime
		{
			get
			{
				if (QueueAddTimeDT == null)
				{
					return null;
				}
				// If QueueAddTimeDT has a value but QueueAddTimeTZ is null, both are still passed
				// to DateTimeHandling.ReadDateTimeOffset.
				return DateTimeHandling.ReadDateTimeOffset(QueueAddTimeDT, QueueAddTimeTZ);
			}
			set
			{
				if (value == null)
				{
					QueueAddTimeDT = null;
					QueueAddTimeTZ = null;
					return;
				}
				QueueAddTimeDT = DateTimeHandling.ToUTCDateTime(value.Value);
				// For example, an offset of -03:00 stores -180 in QueueAddTimeTZ.
				QueueAddTimeTZ = (int)value.Value.Offset.TotalMinutes;
			}
		}

		/// <summary>
		/// These public fields have no Set flags. They are filled by CustomReadXml and always
		/// written by CustomWriteXml, whether or not anything assigned them.
		/// </summary>
		public string JobName;

		public Guid? GroupOID;

		public string GroupName;

		public Guid? QueueOID;

		public string QueueName;

		public string TagList;

		public string AgentName;

		public string LastStepDescription;

		public string LastStepName;

		/// <summary>
		/// Priority and PriorityOverride are nullable, so a missing value is written as null rather
		/// than omitted.
		/// </summary>
		public int? Priority;

		public int? PriorityOverride;

		public int? OriginalQueueOrder;

		public int? QueueOrderOverride;

		/// <summary>
		/// The field is a nullable QueueState, so an unset queue state is written as null.
		/// </summary>
		public QueueState? QueueState;

		/// <summary>
		/// QueueAddTimeDT and QueueAddTimeTZ are the raw halves behind QueueAddTime and are written
		/// as two separate elements.
		/// </summary>
		public DateTime? QueueAddTimeDT;

		public int? QueueAddTimeTZ;
	}
}
