/*
 * Holds one execution-history step's data as a transfer object that reads and writes itself as
 * XML, and tracks which values were ever assigned. Every stored value is paired with a public bool
 * flag that its setter turns on. WriteXml emits only flagged values, and TryReadXml turns the flag
 * on for each element it consumes, so an assigned null differs from a value never touched. Each
 * timestamp is kept as a DateTime from DateTimeHandling.ToUTCDateTime plus an offset in minutes,
 * and unserialized DateTimeOffset properties convert between that pair and one value. Related
 * objects go through base-class helpers, and a step already written in the current context is
 * emitted as a ref attribute only.
 */
using System;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	public partial class ExecutionHistoryStepDTO : ADTObjectDTO, IXmlSerializable
	{
		/// <summary>
		/// The flag next to each field records whether a value was ever assigned, by a setter or by
		/// XML reading. It is a public field, so callers may also clear it to keep a value out of
		/// WriteXml.
		/// </summary>
		private Guid m_StepOID;
		public bool StepOIDSet;

		private int? m_StepNumber;
		public bool StepNumberSet;

		private DateTime? m_ExecutionStartDT;
		public bool ExecutionStartDTSet;

		private DateTime? m_ExecutionFinishDT;
		public bool ExecutionFinishDTSet;

		/// <summary>
		/// Status, RestartCount and PendingSend, like StepOID, are not nullable, so when unset they
		/// read as their type's default. The flag, not the value, decides whether they are written.
		/// </summary>
		private JobState m_Status;
		public bool StatusSet;

		private string m_ExitCode;
		public bool ExitCodeSet;

		private int? m_ProcessID;
		public bool ProcessIDSet;

		private string m_StepDescription;
		public bool StepDescriptionSet;

		private string m_Checkpoint;
		public bool CheckpointSet;

		private int? m_MemoryUsage;
		public bool MemoryUsageSet;

		private int? m_KernelModeTime;
		public bool KernelModeTimeSet;

		private int? m_UserModeTime;
		public bool UserModeTimeSet;

		/// <summary>
		/// ExecutionStartTZ and ExecutionFinishTZ pair with ExecutionStartDT and ExecutionFinishDT.
		/// The same DT/TZ pairing holds for the submitted, condition-wait and queue timestamps
		/// below.
		/// </summary>
		private int? m_ExecutionStartTZ;
		public bool ExecutionStartTZSet;

		private int? m_ExecutionFinishTZ;
		public bool ExecutionFinishTZSet;

		private int m_RestartCount;
		public bool RestartCountSet;

		private bool m_PendingSend;
		public bool PendingSendSet;

		private DateTime? m_StepSubmittedDT;
		public bool StepSubmittedDTSet;

		private int? m_StepSubmittedTZ;
		public bool StepSubmittedTZSet;

		private DateTime? m_ConditionWaitStartDT;
		public bool ConditionWaitStartDTSet;

		private int? m_ConditionWaitStartTZ;
		public bool ConditionWaitStartTZSet;

		private DateTime? m_ConditionWaitEndDT;
		public bool ConditionWaitEndDTSet;

		private int? m_ConditionWaitEndTZ;
		public bool ConditionWaitEndTZSet;

		private DateTime? m_QueueEnterDT;
		public bool QueueEnterDTSet;

		private int? m_QueueEnterTZ;
		public bool QueueEnterTZSet;

		private DateTime? m_QueueLeaveDT;
		public bool QueueLeaveDTSet;

		private int? m_QueueLeaveTZ;
		public bool QueueLeaveTZSet;

		public Guid StepOID
		{
			get { return m_StepOID; }
			// Every plain setter has this shape: store the value, then mark the flag. This happens
			// even when the value is null or equals the current one, so assigning null still
			// causes an element to be written.
			set
			{
				m_StepOID = value;
				StepOIDSet = true;
			}
		}

		public int? StepNumber
		{
			get { return m_StepNumber; }
			set
			{
				m_StepNumber = value;
				StepNumberSet = true;
			}
		}

		public DateTime? ExecutionStartDT
		{
			get { return m_ExecutionStartDT; }
			set
			{
				m_ExecutionStartDT = value;
				ExecutionStartDTSet = true;
			}
		}

		/// <summary>
		/// This DateTimeOffset view is excluded from both data-contract and XML serialization, so
		/// only the underlying DT and TZ properties travel. It is virtual, so a derived class can
		/// change the conversion.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public virtual DateTimeOffset? ExecutionStart
		{
			get
			{
				// A null DT yields null even when the TZ value is set. Otherwise both go to
				// DateTimeHandling.ReadDateTimeOffset, which receives the TZ as a nullable value.
				if (!ExecutionStartDT.HasValue)
					return null;
				else
					return DateTimeHandling.ReadDateTimeOffset(ExecutionStartDT, ExecutionStartTZ);
			}
			set
			{
				// Clearing goes through the public properties, so both ExecutionStartDTSet and
				// ExecutionStartTZSet become true and WriteXml will emit both as null.
				if (!value.HasValue) {
					ExecutionStartDT = null;
					ExecutionStartTZ = null;
				} else {
					// The DT half comes from DateTimeHandling.ToUTCDateTime and the TZ half from
					// the offset. DateTimeOffset offsets are whole minutes, so the int cast below
					// loses nothing: +05:30 stores 330 and -08:00 stores -480.
					ExecutionStartDT = DateTimeHandling.ToUTCDateTime(value.Value);
					// Store timezone offset from UTC in minutes
					ExecutionStartTZ = (int)value.Value.Offset.TotalMinutes;
				}
			}
		}

		public DateTime? ExecutionFinishDT
		{
			get { return m_ExecutionFinishDT; }
			set
			{
				m_ExecutionFinishDT = value;
				ExecutionFinishDTSet = true;
			}
		}

		/// <summary>
		/// Same conversion and null handling as ExecutionStart, over the
		/// ExecutionFinishDT/ExecutionFinishTZ pair; setting it marks both of their flags.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public virtual DateTimeOffset? ExecutionFinish
		{
			get
			{
				if (!ExecutionFinishDT.HasValue)
					return null;
				else
					return DateTimeHandling.ReadDateTimeOffset(ExecutionFinishDT, ExecutionFinishTZ);
			}
			set
			{
				if (!value.HasValue) {
					ExecutionFinishDT = null;
					ExecutionFinishTZ = null;
				} else {
					ExecutionFinishDT = DateTimeHandling.ToUTCDateTime(value.Value);
					// Store timezone offset from UTC in minutes
					ExecutionFinishTZ = (int)value.Value.Offset.TotalMinutes;
				}
			}
		}

		public JobState Status
		{
			get { return m_Status; }
			set
			{
				m_Status = value;
				StatusSet = true;
			}
		}

		public string ExitCode
		{
			get { return m_ExitCode; }
			set
			{
				m_ExitCode = value;
				ExitCodeSet = true;
			}
		}

		public int? ProcessID
		{
			get { return m_ProcessID; }
			set
			{
				m_ProcessID = value;
				ProcessIDSet = true;
			}
		}

		public string StepDescription
		{
			get { return m_StepDescription; }
			set
			{
				m_StepDescription = value;
				StepDescriptionSet = true;
			}
		}

		public string Checkpoint
		{
			get { return m_Checkpoint; }
			set
			{
				m_Checkpoint = value;
				CheckpointSet = true;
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

		public bool PendingSend
		{
			get { return m_PendingSend; }
			set
			{
				m_PendingSend = value;
				PendingSendSet = true;
			}
		}

		public DateTime? StepSubmittedDT
		{
			get { return m_StepSubmittedDT; }
			set
			{
				m_StepSubmittedDT = value;
				StepSubmittedDTSet = true;
			}
		}

		/// <summary>
		/// Same conversion as ExecutionStart, over the StepSubmittedDT/StepSubmittedTZ pair; a null
		/// value clears and flags both.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public virtual DateTimeOffset? StepSubmitted
		{
			get
			{
				if (!StepSubmittedDT.HasValue)
					return null;
				else
					return DateTimeHandling.ReadDateTimeOffset(StepSubmittedDT, StepSubmittedTZ);
			}
			set
			{
				if (!value.HasValue) {
					StepSubmittedDT = null;
					StepSubmittedTZ = null;
				} else {
					StepSubmittedDT = DateTimeHandling.ToUTCDateTime(value.Value);
					// Store timezone offset from UTC in minutes
					StepSubmittedTZ = (int)value.Value.Offset.TotalMinutes;
				}
			}
		}

		public int? StepSubmittedTZ
		{
			get { return m_StepSubmittedTZ; }
			set
			{
				m_StepSubmittedTZ = value;
				StepSubmittedTZSet = true;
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

		/// <summary>
		/// Same conversion as ExecutionStart, over the ConditionWaitStartDT/ConditionWaitStartTZ
		/// pair.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public virtual DateTimeOffset? ConditionWaitStart
		{
			get
			{
				if (!ConditionWaitStartDT.HasValue)
					return null;
				else
					return DateTimeHandling.ReadDateTimeOffset(ConditionWaitStartDT, ConditionWaitStartTZ);
			}
			set
			{
				if (!value.HasValue) {
					ConditionWaitStartDT = null;
					ConditionWaitStartTZ = null;
				} else {
					ConditionWaitStartDT = DateTimeHandling.ToUTCDateTime(value.Value);
					// Store timezone offset from UTC in minutes
					ConditionWaitStartTZ = (int)value.Value.Offset.TotalMinutes;
				}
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

		/// <summary>
		/// Same conversion as ExecutionStart, over the ConditionWaitEndDT/ConditionWaitEndTZ pair.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public virtual DateTimeOffset? ConditionWaitEnd
		{
			get
			{
				if (!ConditionWaitEndDT.HasValue)
					return null;
				else
					return DateTimeHandling.ReadDateTimeOffset(ConditionWaitEndDT, ConditionWaitEndTZ);
			}
			set
			{
				if (!value.HasValue) {
					ConditionWaitEndDT = null;
					ConditionWaitEndTZ = null;
				} else {
					ConditionWaitEndDT = DateTimeHandling.ToUTCDateTime(value.Value);
					// Store timezone offset from UTC in minutes
					ConditionWaitEndTZ = (int)value.Value.Offset.TotalMinutes;
				}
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

		public DateTime? QueueEnterDT
		{
			get { return m_QueueEnterDT; }
			set
			{
				m_QueueEnterDT = value;
				QueueEnterDTSet = true;
			}
		}

		/// <summary>
		/// Same conversion as ExecutionStart, over the QueueEnterDT/QueueEnterTZ pair.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public virtual DateTimeOffset? QueueEnter
		{
			get
			{
				if (!QueueEnterDT.HasValue)
					return null;
				else
					return DateTimeHandling.ReadDateTimeOffset(QueueEnterDT, QueueEnterTZ);
			}
			set
			{
				if (!value.HasValue) {
					QueueEnterDT = null;
					QueueEnterTZ = null;
				} else {
					QueueEnterDT = DateTimeHandling.ToUTCDateTime(value.Value);
					// Store timezone offset from UTC in minutes
					QueueEnterTZ = (int)value.Value.Offset.TotalMinutes;
				}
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

		/// <summary>
		/// Same conversion as ExecutionStart, over the QueueLeaveDT/QueueLeaveTZ pair.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public virtual DateTimeOffset? QueueLeave
		{
			get
			{
				if (!QueueLeaveDT.HasValue)
					return null;
				else
					return DateTimeHandling.ReadDateTimeOffset(QueueLeaveDT, QueueLeaveTZ);
			}
			set
			{
				if (!value.HasValue) {
					QueueLeaveDT = null;
					QueueLeaveTZ = null;
				} else {
					QueueLeaveDT = DateTimeHandling.ToUTCDateTime(value.Value);
					// Store timezone offset from UTC in minutes
					QueueLeaveTZ = (int)value.Value.Offset.TotalMinutes;
				}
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

		/// <summary>
		/// Returns a fixed key string for this class rather than one built from the type.
		/// </summary>
		public override string ClassKeyName
		{
			get { return "ExecutionHistoryStep"; }
		}

		/// <summary>
		/// The class identifier is kept out of serialization, like the DateTimeOffset views.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public override ClassID CID
		{
			get { return ClassID.ExecutionHistoryStep; }
		}

		/// <summary>
		/// Each of the three related-object collections keeps its own flag, just like the scalar
		/// fields.
		/// </summary>
		private DTOCollection<CapturedFileDTO> m_CapturedFiles;
		public bool CapturedFilesSet;
		private DTOCollection<ConditionStatusDTO> m_ConditionStatuses;
		public bool ConditionStatusesSet;
		private DTOCollection<LogMessageDTO> m_LogMessages;
		public bool LogMessagesSet;

		public DTOCollection<CapturedFileDTO> CapturedFiles
		{
			get
			{
				// Reading a still-null collection creates an empty one and marks it set. Merely
				// reading CapturedFiles therefore makes WriteXml pass an empty collection to
				// WriteRelatedCollection; test the flag instead of the property to avoid that.
				if (m_CapturedFiles == null) {
					m_CapturedFiles = new DTOCollection<CapturedFileDTO>();
					CapturedFilesSet = true;
				}

				return m_CapturedFiles;
			}
			// Null may be assigned here. The flag stays true, and the next read replaces the null
			// with a new empty collection.
			set
			{
				m_CapturedFiles = value;
				CapturedFilesSet = true;
			}
		}

		public DTOCollection<ConditionStatusDTO> ConditionStatuses
		{
			get
			{
				// Same lazy creation as CapturedFiles: reading marks ConditionStatusesSet even if
				// nothing is added.
				if (m_ConditionStatuses == null) {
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

		public DTOCollection<LogMessageDTO> LogMessages
		{
			get
			{
				// Same lazy creation as CapturedFiles: reading marks LogMessagesSet even if
				// nothing is added.
				if (m_LogMessages == null) {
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
		/// Unlike the collections, the parent item reference is never created on demand. It stays
		/// null until assigned or read from XML.
		/// </summary>
		private ExecutionHistoryItemDTO m_ExecutionHistoryItem;
		public bool ExecutionHistoryItemSet;

		public ExecutionHistoryItemDTO ExecutionHistoryItem
		{
			get { return m_ExecutionHistoryItem; }
			set
			{
				m_ExecutionHistoryItem = value;
				ExecutionHistoryItemSet = true;
			}
		}

		/// <summary>
		/// Handles the element at the reader's current position, and true means the element was
		/// consumed. The base class gets the first chance, then the local name selects one field.
		/// Names not listed here go to CustomReadXml, whose result is returned as is.
		/// </summary>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			if (base.TryReadXml(context, reader)) {
				return true;
			} else {
				switch (reader.LocalName) {
					case "StepOID":
						// Fields are assigned directly rather than through the properties, so each
						// case sets its flag by hand. The current value is passed to
						// XmlUtil.ReadValue as its second argument. A new field needs a case here
						// that does both.
						m_StepOID = XmlUtil.ReadValue(reader, this.StepOID);
						StepOIDSet = true;
						return true;
					case "StepNumber":
						m_StepNumber = XmlUtil.ReadValue(reader, this.StepNumber);
						StepNumberSet = true;
						return true;
					case "ExecutionStartDT":
						m_ExecutionStartDT = XmlUtil.ReadValue(reader, this.ExecutionStartDT);
						ExecutionStartDTSet = true;
						return true;
					case "ExecutionFinishDT":
						m_ExecutionFinishDT = XmlUtil.ReadValue(reader, this.ExecutionFinishDT);
						ExecutionFinishDTSet = true;
						return true;
					case "Status":
						// Only this case names its type argument, JobState, explicitly; the others
						// let it be inferred from the current value.
						m_Status = XmlUtil.ReadValue<JobState>(reader, this.Status);
						StatusSet = true;
						return true;
					case "ExitCode":
						m_ExitCode = XmlUtil.ReadValue(reader, this.ExitCode);
						ExitCodeSet = true;
						return true;
					case "ProcessID":
						m_ProcessID = XmlUtil.ReadValue(reader, this.ProcessID);
						ProcessIDSet = true;
						return true;
					case "StepDescription":
						m_StepDescription = XmlUtil.ReadValue(reader, this.StepDescription);
						StepDescriptionSet = true;
						return true;
					case "Checkpoint":
						m_Checkpoint = XmlUtil.ReadValue(reader, this.Checkpoint);
						CheckpointSet = true;
						return true;
					case "MemoryUsage":
						m_MemoryUsage = XmlUtil.ReadValue(reader, this.MemoryUsage);
						MemoryUsageSet = true;
						return true;
					case "KernelModeTime":
						m_KernelModeTime = XmlUtil.ReadValue(reader, this.KernelModeTime);
						KernelModeTimeSet = true;
						return true;
					case "UserModeTime":
						m_UserModeTime = XmlUtil.ReadValue(reader, this.UserModeTime);
						UserModeTimeSet = true;
						return true;
					case "ExecutionStartTZ":
						m_ExecutionStartTZ = XmlUtil.ReadValue(reader, this.ExecutionStartTZ);
						ExecutionStartTZSet = true;
						return true;
					case "ExecutionFinishTZ":
						m_ExecutionFinishTZ = XmlUtil.ReadValue(reader, this.ExecutionFinishTZ);
						ExecutionFinishTZSet = true;
						return true;
					case "RestartCount":
						m_RestartCount = XmlUtil.ReadValue(reader, this.RestartCount);
						RestartCountSet = true;
						return true;
					case "PendingSend":
						m_PendingSend = XmlUtil.ReadValue(reader, this.PendingSend);
						PendingSendSet = true;
						return true;
					case "StepSubmittedDT":
						m_StepSubmittedDT = XmlUtil.ReadValue(reader, this.StepSubmittedDT);
						StepSubmittedDTSet = true;
						return true;
					case "StepSubmittedTZ":
						m_StepSubmittedTZ = XmlUtil.ReadValue(reader, this.StepSubmittedTZ);
						StepSubmittedTZSet = true;
						return true;
					case "ConditionWaitStartDT":
						m_ConditionWaitStartDT = XmlUtil.ReadValue(reader, this.ConditionWaitStartDT);
						ConditionWaitStartDTSet = true;
						return true;
					case "ConditionWaitStartTZ":
						m_ConditionWaitStartTZ = XmlUtil.ReadValue(reader, this.ConditionWaitStartTZ);
						ConditionWaitStartTZSet = true;
						return true;
					case "ConditionWaitEndDT":
						m_ConditionWaitEndDT = XmlUtil.ReadValue(reader, this.ConditionWaitEndDT);
						ConditionWaitEndDTSet = true;
						return true;
					case "ConditionWaitEndTZ":
						m_ConditionWaitEndTZ = XmlUtil.ReadValue(reader, this.ConditionWaitEndTZ);
						ConditionWaitEndTZSet = true;
						return true;
					case "QueueEnterDT":
						m_QueueEnterDT = XmlUtil.ReadValue(reader, this.QueueEnterDT);
						QueueEnterDTSet = true;
						return true;
					case "QueueEnterTZ":
						m_QueueEnterTZ = XmlUtil.ReadValue(reader, this.QueueEnterTZ);
						QueueEnterTZSet = true;
						return true;
					case "QueueLeaveDT":
						m_QueueLeaveDT = XmlUtil.ReadValue(reader, this.QueueLeaveDT);
						QueueLeaveDTSet = true;
						return true;
					case "QueueLeaveTZ":
						m_QueueLeaveTZ = XmlUtil.ReadValue(reader, this.QueueLeaveTZ);
						QueueLeaveTZSet = true;
						return true;
					case "ExecutionHistoryItem":
						// Related objects are read by base helpers that fill both the field and
						// its flag through out parameters, so no separate flag assignment follows.
						ReadRelatedDTO(context, reader, "ExecutionHistoryItem", out m_ExecutionHistoryItem, out ExecutionHistoryItemSet);
						return true;
					case "CapturedFiles":
						// Because the field is an out argument, ReadRelatedCollection must assign
						// it, so any collection the field held before is replaced rather than
						// added to.
						ReadRelatedCollection(context, reader, "CapturedFiles", out m_CapturedFiles, out CapturedFilesSet);
						return true;
					case "ConditionStatuses":
						ReadRelatedCollection(context, reader, "ConditionStatuses", out m_ConditionStatuses, out ConditionStatusesSet);
						return true;
					case "LogMessages":
						ReadRelatedCollection(context, reader, "LogMessages", out m_LogMessages, out LogMessagesSet);
						return true;
					default:
						// Unknown element names fall through here, so an element this switch does
						// not match is left to the custom hook to claim or reject.
						return CustomReadXml(context, reader);
				}
			}
		}

		/// <summary>
		/// Writes this step into the writer's current element. The context carries state across the
		/// whole object graph being written.
		/// </summary>
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// If this object is already in context.WrittenObjects, only a ref attribute holding
			// UniqueID is written and no child elements follow. An object reached twice in one
			// graph is therefore not written in full again.
			if (context.WrittenObjects.Contains(this)) {
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
			} else {
				// The base class writes its own content first. If IsReference is true afterwards,
				// the step's own fields are left out entirely.
				base.WriteXml(context, writer);
				if (IsReference)
					return;
				// Each value is written only when its flag is set, tagged with TargetDTOVersion,
				// and a flagged null is still passed to XmlUtil.WriteValue. These element names
				// must match the cases in TryReadXml when fields are added or renamed.
				if (StepOIDSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "StepOID", StepOID);
				}
				if (StepNumberSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "StepNumber", StepNumber);
				}
				if (ExecutionStartDTSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ExecutionStartDT", ExecutionStartDT);
				}
				if (ExecutionFinishDTSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ExecutionFinishDT", ExecutionFinishDT);
				}
				if (StatusSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Status", Status);
				}
				if (ExitCodeSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ExitCode", ExitCode);
				}
				if (ProcessIDSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ProcessID", ProcessID);
				}
				if (StepDescriptionSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "StepDescription", StepDescription);
				}
				if (CheckpointSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Checkpoint", Checkpoint);
				}
				if (MemoryUsageSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MemoryUsage", MemoryUsage);
				}
				if (KernelModeTimeSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "KernelModeTime", KernelModeTime);
				}
				if (UserModeTimeSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UserModeTime", UserModeTime);
				}
				// TZ values are written independently of their DT partners, so a flagged DT
				// without a flagged TZ goes out alone. TryReadXml matches by name, so its switch
				// does not rely on this order.
				if (ExecutionStartTZSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ExecutionStartTZ", ExecutionStartTZ);
				}
				if (ExecutionFinishTZSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ExecutionFinishTZ", ExecutionFinishTZ);
				}
				if (RestartCountSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RestartCount", RestartCount);
				}
				if (PendingSendSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "PendingSend", PendingSend);
				}
				if (StepSubmittedDTSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "StepSubmittedDT", StepSubmittedDT);
				}
				if (StepSubmittedTZSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "StepSubmittedTZ", StepSubmittedTZ);
				}
				if (ConditionWaitStartDTSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ConditionWaitStartDT", ConditionWaitStartDT);
				}
				if (ConditionWaitStartTZSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ConditionWaitStartTZ", ConditionWaitStartTZ);
				}
				if (ConditionWaitEndDTSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ConditionWaitEndDT", ConditionWaitEndDT);
				}
				if (ConditionWaitEndTZSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ConditionWaitEndTZ", ConditionWaitEndTZ);
				}
				if (QueueEnterDTSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "QueueEnterDT", QueueEnterDT);
				}
				if (QueueEnterTZSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "QueueEnterTZ", QueueEnterTZ);
				}
				if (QueueLeaveDTSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "QueueLeaveDT", QueueLeaveDT);
				}
				if (QueueLeaveTZSet) {
					XmlUtil.WriteValue(writer, this.TargetDTOVersion, "QueueLeaveTZ", QueueLeaveTZ);
				}
				// Scalar values come first, then the parent item, then the collections.
				if (ExecutionHistoryItemSet) {
					WriteRelatedDTO(context, writer, "ExecutionHistoryItem", ExecutionHistoryItem);
				}
				// The property getter is used here, but the flag is already true. The lazy getter
				// only creates an empty collection when null was assigned or read in.
				if (CapturedFilesSet) {
					WriteRelatedCollection<CapturedFileDTO>(context, writer, "CapturedFiles", CapturedFiles);
				}
				if (ConditionStatusesSet) {
					WriteRelatedCollection<ConditionStatusDTO>(context, writer, "ConditionStatuses", ConditionStatuses);
				}
				if (LogMessagesSet) {
					WriteRelatedCollection<LogMessageDTO>(context, writer, "LogMessages", LogMessages);
				}
				// The custom hook runs last, after all generated elements, and it runs even when
				// every flag is clear.
				CustomWriteXml(context, writer);
			}
		}
	}
}
