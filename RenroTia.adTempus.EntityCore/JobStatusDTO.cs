using System;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
	/// <summary>Holds information about the job runtime status.</summary>
	public class JobStatusDTO : ADTObjectDTO, System.Xml.Serialization.IXmlSerializable
	{
		/// <summary>Number of the current step being executed.  Null if the job is not running.</summary>
		Nullable<int> m_CurrentStepNumber;
		/// <summary>Gets a value indicating whether CurrentStepNumber is set.</summary>
		public bool CurrentStepNumberSet;
		/// <summary>OID of the current step being executed.  Null if the job is not running.</summary>
		Nullable<Guid> m_CurrentStepOID;
		/// <summary>Gets a value indicating whether CurrentStepOID is set.</summary>
		public bool CurrentStepOIDSet;
		/// <summary>Next starting day and time for the job, in UTC.</summary>
		Nullable<System.DateTime> m_NextStartDT;
		/// <summary>Gets a value indicating whether NextStartDT is set.</summary>
		public bool NextStartDTSet;
		/// <summary>Start date and time of the latest job execution, in UTC.</summary>
		Nullable<System.DateTime> m_ExecutionStartDT;
		/// <summary>Gets a value indicating whether ExecutionStartDT is set.</summary>
		public bool ExecutionStartDTSet;
		/// <summary>Finish date and time of the latest job execution, in UTC.</summary>
		Nullable<System.DateTime> m_ExecutionFinishDT;
		/// <summary>Gets a value indicating whether ExecutionFinishDT is set.</summary>
		public bool ExecutionFinishDTSet;
		/// <summary>Status of the job.</summary>
		JobState m_Status;
		/// <summary>Gets a value indicating whether Status is set.</summary>
		public bool StatusSet;
		/// <summary>Total number of executions for this job.</summary>
		Nullable<int> m_TotalExecutions;
		/// <summary>Gets a value indicating whether TotalExecutions is set.</summary>
		public bool TotalExecutionsSet;
		/// <summary>Last instance id that was executed by the job.</summary>
		Nullable<int> m_LastInstanceID;
		/// <summary>Gets a value indicating whether LastInstanceID is set.</summary>
		public bool LastInstanceIDSet;
		/// <summary>Last checkpoint reached by the job.</summary>
		string m_LastCheckpoint;
		/// <summary>Gets a value indicating whether LastCheckpoint is set.</summary>
		public bool LastCheckpointSet;
		/// <summary>Memory usage for this job.</summary>
		Nullable<int> m_MemoryUsage;
		/// <summary>Gets a value indicating whether MemoryUsage is set.</summary>
		public bool MemoryUsageSet;
		/// <summary>Kernel mode time used by this job.</summary>
		Nullable<int> m_KernelModeTime;
		/// <summary>Gets a value indicating whether KernelModeTime is set.</summary>
		public bool KernelModeTimeSet;
		/// <summary>User mode time used by this job.</summary>
		Nullable<int> m_UserModeTime;
		/// <summary>Gets a value indicating whether UserModeTime is set.</summary>
		public bool UserModeTimeSet;
		/// <summary>Total time used by this job.</summary>
		Nullable<int> m_TotalTime;
		/// <summary>Gets a value indicating whether TotalTime is set.</summary>
		public bool TotalTimeSet;
		/// <summary>Indicates whether this job is mirrored.</summary>
		Nullable<bool> m_IsMirrored;
		/// <summary>Gets a value indicating whether IsMirrored is set.</summary>
		public bool IsMirroredSet;
		/// <summary>Instance ID prefix for this job.</summary>
		Nullable<int> m_InstanceIDPrefix;
		/// <summary>Gets a value indicating whether InstanceIDPrefix is set.</summary>
		public bool InstanceIDPrefixSet;
		/// <summary>Time zone information for ExecutionStartDT, in minutes.</summary>
		Nullable<int> m_ExecutionStartTZ;
		/// <summary>Gets a value indicating whether ExecutionStartTZ is set.</summary>
		public bool ExecutionStartTZSet;
		/// <summary>Time zone information for ExecutionFinishDT, in minutes.</summary>
		Nullable<int> m_ExecutionFinishTZ;
		/// <summary>Gets a value indicating whether ExecutionFinishTZ is set.</summary>
		public bool ExecutionFinishTZSet;
		/// <summary>Time zone information for NextStartDT, in minutes.</summary>
		Nullable<int> m_NextStartTZ;
		/// <summary>Gets a value indicating whether NextStartTZ is set.</summary>
		public bool NextStartTZSet;
		/// <summary>Contains the current error count for this job.</summary>
		int m_ErrorCount;
		/// <summary>Gets a value indicating whether ErrorCount is set.</summary>
		public bool ErrorCountSet;
		/// <summary>Contains the current warning count for this job.</summary>
		int m_WarningCount;
		/// <summary>Gets a value indicating whether WarningCount is set.</summary>
		public bool WarningCountSet;
		/// <summary>Number of active instances of this job.</summary>
		int m_ActiveInstances;
		/// <summary>Gets a value indicating whether ActiveInstances is set.</summary>
		public bool ActiveInstancesSet;
		/// <summary>Next starting day and time for the job mirror, in UTC.</summary>
		Nullable<System.DateTime> m_NextMirrorStartDT;
		/// <summary>Gets a value indicating whether NextMirrorStartDT is set.</summary>
		public bool NextMirrorStartDTSet;
		/// <summary>Time zone information for Next mirror starting day and time.</summary>
		Nullable<int> m_NextMirrorStartTZ;
		/// <summary>Gets a value indicating whether NextMirrorStartTZ is set.</summary>
		public bool NextMirrorStartTZSet;
		/// <summary>Contains the reference to the underlying Job entity.</summary>
		Guid m_JobOID;
		/// <summary>Gets a value indicating whether JobOID is set.</summary>
		public bool JobOIDSet;

		/// <summary>Number of the current step being executed.  Null if the job is not running.</summary>
		public Nullable<int> CurrentStepNumber
		{
			get { return m_CurrentStepNumber; }
			set
			{
				// The setter raises CurrentStepNumberSet even for null or an unchanged value. An
				// assignment always causes the element to be written.
				m_CurrentStepNumber = value;
				// The Set flag is never cleared in the code shown. Once raised, it stays true for
				// the life of the instance.
				CurrentStepNumberSet = true;
			}
		}

		/// <summary>OID of the current step being executed.  Null if the job is not running.</summary>
		public Nullable<Guid> CurrentStepOID
		{
			get { return m_CurrentStepOID; }
			set
			{
				m_CurrentStepOID = value;
				CurrentStepOIDSet = true;
			}
		}

		/// <summary>Next starting day and time for the job, in UTC.</summary>
		public Nullable<System.DateTime> NextStartDT
		{
			get { return m_NextStartDT; }
			set
			{
				m_NextStartDT = value;
				NextStartDTSet = true;
			}
		}

		/// <summary>Start date and time of the latest job execution, in UTC.</summary>
		public Nullable<System.DateTime> ExecutionStartDT
		{
			get { return m_ExecutionStartDT; }
			set
			{
				m_ExecutionStartDT = value;
				ExecutionStartDTSet = true;
			}
		}

		/// <summary>Finish date and time of the latest job execution, in UTC.</summary>
		public Nullable<System.DateTime> ExecutionFinishDT
		{
			get { return m_ExecutionFinishDT; }
			set
			{
				m_ExecutionFinishDT = value;
				ExecutionFinishDTSet = true;
			}
		}

		/// <summary>Status of the job.</summary>
		public JobState Status
		{
			get { return m_Status; }
			set
			{
				m_Status = value;
				StatusSet = true;
			}
		}

		/// <summary>Total number of executions for this job.</summary>
		public Nullable<int> TotalExecutions
		{
			get { return m_TotalExecutions; }
			set
			{
				m_TotalExecutions = value;
				TotalExecutionsSet = true;
			}
		}

		/// <summary>Last instance id that was executed by the job.</summary>
		public Nullable<int> LastInstanceID
		{
			get { return m_LastInstanceID; }
			set
			{
				m_LastInstanceID = value;
				LastInstanceIDSet = true;
			}
		}

		/// <summary>Last checkpoint reached by the job.</summary>
		public string LastCheckpoint
		{
			get { return m_LastCheckpoint; }
			set
			{
				m_LastCheckpoint = value;
				LastCheckpointSet = true;
			}
		}

		/// <summary>Memory usage for this job.</summary>
		public Nullable<int> MemoryUsage
		{
			get { return m_MemoryUsage; }
			set
			{
				m_MemoryUsage = value;
				MemoryUsageSet = true;
			}
		}

		/// <summary>Kernel mode time used by this job.</summary>
		public Nullable<int> KernelModeTime
		{
			get { return m_KernelModeTime; }
			set
			{
				m_KernelModeTime = value;
				KernelModeTimeSet = true;
			}
		}

		/// <summary>User mode time used by this job.</summary>
		public Nullable<int> UserModeTime
		{
			get { return m_UserModeTime; }
			set
			{
				m_UserModeTime = value;
				UserModeTimeSet = true;
			}
		}

		/// <summary>Total time used by this job.</summary>
		public Nullable<int> TotalTime
		{
			get { return m_TotalTime; }
			set
			{
				m_TotalTime = value;
				TotalTimeSet = true;
			}
		}

		/// <summary>Indicates whether this job is mirrored.</summary>
		public Nullable<bool> IsMirrored
		{
			get { return m_IsMirrored; }
			set
			{
				m_IsMirrored = value;
				IsMirroredSet = true;
			}
		}

		/// <summary>Instance ID prefix for this job.</summary>
		public Nullable<int> InstanceIDPrefix
		{
			get { return m_InstanceIDPrefix; }
			set
			{
				m_InstanceIDPrefix = value;
				InstanceIDPrefixSet = true;
			}
		}

		/// <summary>Time zone information for ExecutionStartDT, in minutes.</summary>
		public Nullable<int> ExecutionStartTZ
		{
			get { return m_ExecutionStartTZ; }
			set
			{
				m_ExecutionStartTZ = value;
				ExecutionStartTZSet = true;
			}
		}

		/// <summary>Time zone information for ExecutionFinishDT, in minutes.</summary>
		public Nullable<int> ExecutionFinishTZ
		{
			get { return m_ExecutionFinishTZ; }
			set
			{
				m_ExecutionFinishTZ = value;
				ExecutionFinishTZSet = true;
			}
		}

		/// <summary>Time zone information for NextStartDT, in minutes.</summary>
		public Nullable<int> NextStartTZ
		{
			get { return m_NextStartTZ; }
			set
			{
				m_NextStartTZ = value;
				NextStartTZSet = true;
			}
		}

		/// <summary>Contains the current error count for this job.</summary>
		public int ErrorCount
		{
			get { return m_ErrorCount; }
			set
			{
				m_ErrorCount = value;
				// A plain int cannot hold null, so assigning 0 is the only way to send a zero
				// count.
				ErrorCountSet = true;
			}
		}

		/// <summary>Contains the current warning count for this job.</summary>
		public int WarningCount
		{
			get { return m_WarningCount; }
			set
			{
				m_WarningCount = value;
				WarningCountSet = true;
			}
		}

		/// <summary>Number of active instances of this job.</summary>
		public int ActiveInstances
		{
			get { return m_ActiveInstances; }
			set
			{
				m_ActiveInstances = value;
				ActiveInstancesSet = true;
			}
		}

		/// <summary>Next starting day and time for the job mirror, in UTC.</summary>
		public Nullable<System.DateTime> NextMirrorStartDT
		{
			get { return m_NextMirrorStartDT; }
			set
			{
				m_NextMirrorStartDT = value;
				NextMirrorStartDTSet = true;
			}
		}

		/// <summary>Time zone information for Next mirror starting day and time.</summary>
		public Nullable<int> NextMirrorStartTZ
		{
			get { return m_NextMirrorStartTZ; }
			set
			{
				m_NextMirrorStartTZ = value;
				NextMirrorStartTZSet = true;
			}
		}

		/// <summary>Contains the reference to the underlying Job entity.</summary>
		public Guid JobOID
		{
			get { return m_JobOID; }
			set
			{
				m_JobOID = value;
				// Assigning Guid.Empty still marks JobOID as set, and the empty Guid is then
				// written.
				JobOIDSet = true;
			}
		}

//empty constructor
		/// <summary>Constructs a new DTO instance.</summary>
		public JobStatusDTO():base()
		{
		}

		/// <summary>Gets the key name for this DTO class.</summary>
		public override string ClassKeyName
		{
			// This key names the class in XML, so readers that look up "JobStatus" depend on it
			// staying unchanged.
			get { return "JobStatus";}
		}

		/// <summary>Optional CID of the object, when ClassKey is not specified in the xml.</summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public override ClassID CID
		{
			// CID is excluded from both data-contract and XML serialization. It is used only when
			// the XML carries no class key.
			get{ return ClassID.JobStatus;}
		}

		/// <summary>Populates a property or a tag based on a xml node.</summary>
		/// <param name="reader">Reader from which we will extract the values.</param>
		protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
		{
			// The base class gets the first chance at each element. A name it consumes is never
			// matched here, so a field name shared with the base would not reach this switch.
			if(base.TryReadXml(context, reader))
				return true;

			switch(reader.LocalName)
			{
				// Each case assigns the backing field and then raises the Set flag by hand, which
				// mirrors the public setter. A field read from XML is therefore written back out
				// on the next WriteXml.
				case "CurrentStepNumber":
					m_CurrentStepNumber = XmlUtil.ReadValue(reader, CurrentStepNumber);
					CurrentStepNumberSet = true;
					return true;
				case "CurrentStepOID":
					m_CurrentStepOID = XmlUtil.ReadValue(reader, CurrentStepOID);
					CurrentStepOIDSet = true;
					return true;
				case "NextStartDT":
					m_NextStartDT = XmlUtil.ReadValue(reader, NextStartDT);
					NextStartDTSet = true;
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
					// Status uses the explicit JobState type argument, matching the WriteValue
					// call that writes it.
					m_Status = XmlUtil.ReadValue<JobState>(reader, Status);
					StatusSet = true;
					return true;
				case "TotalExecutions":
					m_TotalExecutions = XmlUtil.ReadValue(reader, TotalExecutions);
					TotalExecutionsSet = true;
					return true;
				case "LastInstanceID":
					m_LastInstanceID = XmlUtil.ReadValue(reader, LastInstanceID);
					LastInstanceIDSet = true;
					return true;
				case "LastCheckpoint":
					m_LastCheckpoint = XmlUtil.ReadValue(reader, LastCheckpoint);
					LastCheckpointSet = true;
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
				case "TotalTime":
					m_TotalTime = XmlUtil.ReadValue(reader, TotalTime);
					TotalTimeSet = true;
					return true;
				case "IsMirrored":
					m_IsMirrored = XmlUtil.ReadValue(reader, IsMirrored);
					IsMirroredSet = true;
					return true;
				case "InstanceIDPrefix":
					m_InstanceIDPrefix = XmlUtil.ReadValue(reader, InstanceIDPrefix);
					InstanceIDPrefixSet = true;
					return true;
				case "ExecutionStartTZ":
					m_ExecutionStartTZ = XmlUtil.ReadValue(reader, ExecutionStartTZ);
					ExecutionStartTZSet = true;
					return true;
				case "ExecutionFinishTZ":
					m_ExecutionFinishTZ = XmlUtil.ReadValue(reader, ExecutionFinishTZ);
					ExecutionFinishTZSet = true;
					return true;
				case "NextStartTZ":
					m_NextStartTZ = XmlUtil.ReadValue(reader, NextStartTZ);
					NextStartTZSet = true;
					return true;
				case "ErrorCount":
					// ErrorCount, WarningCount and ActiveInstances are plain ints, so an unset
					// value reads as 0. Only the Set flag tells an unset count from a real 0.
					m_ErrorCount = XmlUtil.ReadValue(reader, ErrorCount);
					ErrorCountSet = true;
					return true;
				case "WarningCount":
					m_WarningCount = XmlUtil.ReadValue(reader, WarningCount);
					WarningCountSet = true;
					return true;
				case "ActiveInstances":
					m_ActiveInstances = XmlUtil.ReadValue(reader, ActiveInstances);
					ActiveInstancesSet = true;
					return true;
				case "NextMirrorStartDT":
					m_NextMirrorStartDT = XmlUtil.ReadValue(reader, NextMirrorStartDT);
					NextMirrorStartDTSet = true;
					return true;
				case "NextMirrorStartTZ":
					m_NextMirrorStartTZ = XmlUtil.ReadValue(reader, NextMirrorStartTZ);
					NextMirrorStartTZSet = true;
					return true;
				case "JobOID":
					// JobOID is a plain Guid, so an unset value is Guid.Empty. JobOIDSet is the
					// only marker that it was supplied.
					m_JobOID = XmlUtil.ReadValue(reader, JobOID);
					JobOIDSet = true;
					return true;
				// Element names not matched here, or by the base class, go to CustomReadXml, which
				// decides the return value.
				default:
					return CustomReadXml(context, reader);
			}				
		}

		/// <summary>Populates a node a xml tag based on a value of a given property.</summary>
		/// <param name="writer">Writer into which we add data.</param>
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
		{
			// An object already present in WrittenObjects is emitted only as a "ref" attribute
			// carrying its UniqueID, so each instance's content appears once per serialization
			// context. This check must come before base.WriteXml, or the content would be written
			// again.
			if(context.WrittenObjects.Contains(this))
			{
				//cannot embed, it was written before.  Just say "reference" id
				writer.WriteAttributeString("ref", this.UniqueID.ToString());
				return;
			}

			// The base class writes its own content first. Whether only a reference is wanted is
			// read afterwards from IsReference, so any fields below are skipped in that case.
			base.WriteXml(context, writer);

			// if we're just sending a reference, don't write anything else
			if(this.IsReference)
				return;

			// Every field is written only when its Set flag is true. A property assigned null
			// still has its flag set, so an explicit null is written, while a property never
			// assigned is omitted.
			if(CurrentStepNumberSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "CurrentStepNumber", CurrentStepNumber);

			if(CurrentStepOIDSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "CurrentStepOID", CurrentStepOID);

			if(NextStartDTSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "NextStartDT", NextStartDT);

			if(ExecutionStartDTSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionStartDT", ExecutionStartDT);

			if(ExecutionFinishDTSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionFinishDT", ExecutionFinishDT);

			if(StatusSet)
				XmlUtil.WriteValue<JobState>(writer, TargetDTOVersion, "Status", Status);

			if(TotalExecutionsSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "TotalExecutions", TotalExecutions);

			if(LastInstanceIDSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "LastInstanceID", LastInstanceID);

			if(LastCheckpointSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "LastCheckpoint", LastCheckpoint);

			if(MemoryUsageSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "MemoryUsage", MemoryUsage);

			if(KernelModeTimeSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "KernelModeTime", KernelModeTime);

			if(UserModeTimeSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "UserModeTime", UserModeTime);

			if(TotalTimeSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "TotalTime", TotalTime);

			if(IsMirroredSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "IsMirrored", IsMirrored);

			if(InstanceIDPrefixSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "InstanceIDPrefix", InstanceIDPrefix);

			if(ExecutionStartTZSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionStartTZ", ExecutionStartTZ);

			if(ExecutionFinishTZSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ExecutionFinishTZ", ExecutionFinishTZ);

			if(NextStartTZSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "NextStartTZ", NextStartTZ);

			if(ErrorCountSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ErrorCount", ErrorCount);

			if(WarningCountSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "WarningCount", WarningCount);

			if(ActiveInstancesSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "ActiveInstances", ActiveInstances);

			if(NextMirrorStartDTSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "NextMirrorStartDT", NextMirrorStartDT);

			if(NextMirrorStartTZSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "NextMirrorStartTZ", NextMirrorStartTZ);

			if(JobOIDSet)
				XmlUtil.WriteValue(writer, TargetDTOVersion, "JobOID", JobOID);

			// Fields from CustomWriteXml come after all generated fields, which keeps the
			// generated element order fixed.
			CustomWriteXml(context, writer);
		}

		/// <summary>Computed.</summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public virtual Nullable<DateTimeOffset> NextStart
		{
			get
			{
				// The getter returns null whenever NextStartDT is null, even if NextStartTZ holds
				// a value.
				if(!this.NextStartDT.HasValue)
					return null;
				// NextStartDT holds UTC and NextStartTZ holds the offset in minutes. The two are
				// combined back into a local DateTimeOffset.
				return DateTimeHandling.ReadDateTimeOffset(this.NextStartDT, this.NextStartTZ);
			}
			set
			{
				// A null value clears both the time and its offset. Both Set flags are raised, so
				// both are written as null.
				if(!value.HasValue)
				{
					this.NextStartDT = null;
					this.NextStartTZ = null;
					return;
				}
				// The UTC instant and the offset are stored separately. For example, an offset of
				// -05:00 stores NextStartTZ = -300 beside the UTC time.
				this.NextStartDT = DateTimeHandling.ToUTCDateTime(value.Value);
				// DateTimeOffset offsets are whole minutes, so the cast to int loses nothing. An
				// offset of +05:30 gives 330.
				this.NextStartTZ = (int)value.Value.Offset.TotalMinutes;
			}
		}

		/// <summary>Computed.</summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public virtual Nullable<DateTimeOffset> ExecutionStart
		{
			get
			{
				// The getter returns null whenever ExecutionStartDT is null, regardless of
				// ExecutionStartTZ.
				if(!this.ExecutionStartDT.HasValue)
					return null;
				return DateTimeHandling.ReadDateTimeOffset(this.ExecutionStartDT, this.ExecutionStartTZ);
			}
			set
			{
				// A null value clears both ExecutionStartDT and ExecutionStartTZ, and marks both
				// as set.
				if(!value.HasValue)
				{
					this.ExecutionStartDT = null;
					this.ExecutionStartTZ = null;
					return;
				}
				this.ExecutionStartDT = DateTimeHandling.ToUTCDateTime(value.Value);
				// The offset is stored in whole minutes. For example, +01:00 gives 60.
				this.ExecutionStartTZ = (int)value.Value.Offset.TotalMinutes;
			}
		}

		/// <summary>Computed.</summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public virtual Nullable<DateTimeOffset> ExecutionFinish
		{
			get
			{
				// The getter returns null whenever ExecutionFinishDT is null, regardless of
				// ExecutionFinishTZ.
				if(!this.ExecutionFinishDT.HasValue)
					return null;
				return DateTimeHandling.ReadDateTimeOffset(this.ExecutionFinishDT, this.ExecutionFinishTZ);
			}
			set
			{
				// A null value clears both ExecutionFinishDT and ExecutionFinishTZ, and marks both
				// as set.
				if(!value.HasValue)
				{
					this.ExecutionFinishDT = null;
					this.ExecutionFinishTZ = null;
					return;
				}
				this.ExecutionFinishDT = DateTimeHandling.ToUTCDateTime(value.Value);
				// The offset is stored in minutes. For example, -08:00 gives -480.
				this.ExecutionFinishTZ = (int)value.Value.Offset.TotalMinutes;
			}
		}

		/// <summary>Computed.</summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public virtual Nullable<DateTimeOffset> NextMirrorStart
		{
			get
			{
				// The getter returns null whenever NextMirrorStartDT is null, regardless of
				// NextMirrorStartTZ.
				if(!this.NextMirrorStartDT.HasValue)
					return null;
				return DateTimeHandling.ReadDateTimeOffset(this.NextMirrorStartDT, this.NextMirrorStartTZ);
			}
			set
			{
				// A null value clears both the mirror time and its offset, and marks both as set.
				if(!value.HasValue)
				{
					this.NextMirrorStartDT = null;
					this.NextMirrorStartTZ = null;
					return;
				}
				this.NextMirrorStartDT = DateTimeHandling.ToUTCDateTime(value.Value);
				// The offset is stored in minutes. For example, +09:00 gives 540.
				this.NextMirrorStartTZ = (int)value.Value.Offset.TotalMinutes;
			}
		}
	}
}
