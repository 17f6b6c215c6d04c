/*
 * Holds one entry of a JobExecutionTaskDTO's Targets collection and converts it to and from XML.
 * Each setter raises a public Set flag, WriteXml writes only flagged values, and TryReadXml gives
 * the base class the first chance at each element before matching the rest by local name. The
 * object links back to its owning task through Task and out to a JobDTO, a JobGroupDTO and a
 * JobVariableDTO collection. Those links are read through ReadRelatedDTO and ReadRelatedCollection
 * and written after all scalar values. The WrittenObjects check at the start of WriteXml turns an
 * object seen before into a ref attribute only.
 */
using RenroTia.adTempus.Shared;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using System;
using System.Xml;
namespace RenroTia.adTempus.EntityCore {
    ///Generated Code for JobExecutionTaskTarget
	public class JobExecutionTaskTargetDTO : ADTObjectDTO, IXmlSerializable {
	
		/// <summary>
		/// Most values here are nullable, unlike the owning task's ExecutionOptions and
		/// SkipIfAlreadyRunning, so assigning null raises the flag and WriteXml still passes the
		/// null value to XmlUtil.WriteValue.
		/// </summary>
		private string m_TargetComputer;
		public bool TargetComputerSet;
		private Guid? m_TargetJobOID;
		public bool TargetJobOIDSet;
		private Guid? m_TargetStepOID;
		public bool TargetStepOIDSet;
		private int? m_RetryLimit;
		public bool RetryLimitSet;
		private int? m_RestartDelay;
		public bool RestartDelaySet;
		private JobExecutionOptions? m_ExecutionOptions;
		public bool ExecutionOptionsSet;
		private string m_TargetJobName;
		public bool TargetJobNameSet;
		private Guid? m_AuthorizingLoginOID;
		public bool AuthorizingLoginOIDSet;
		private string m_AuthorizationToken;
		public bool AuthorizationTokenSet;
		private Guid? m_TargetServerID;
		public bool TargetServerIDSet;
		private int? m_MaxRunTime;
		public bool MaxRunTimeSet;
		/// <summary>
		/// Only an OID is kept for the success-rule script, where the owning task holds a full
		/// ScriptDTO.
		/// </summary>
		private Guid? m_SuccessRuleScriptOID;
		public bool SuccessRuleScriptOIDSet;
		private bool? m_SkipIfAlreadyRunning;
		public bool SkipIfAlreadyRunningSet;
		private Guid? m_TargetGroupOID;
		public bool TargetGroupOIDSet;
		private string m_TargetGroupName;
		public bool TargetGroupNameSet;
		/// <summary>
		/// Enabled, ExecutionSequence, WaitForJob and FailTaskIfJobFails are non-nullable, so
		/// before assignment they read as false or 0 while their flags stay false.
		/// </summary>
		private bool m_Enabled;
		public bool EnabledSet;
		private int m_ExecutionSequence;
		public bool ExecutionSequenceSet;
		private bool m_WaitForJob;
		public bool WaitForJobSet;
		private bool m_FailTaskIfJobFails;
		public bool FailTaskIfJobFailsSet;
		/// <summary>
		/// TargetJob and TargetJobGroup sit beside the TargetJobOID and TargetGroupOID values; each
		/// is flagged and written on its own, and setting one does not change the other.
		/// </summary>
		private JobDTO m_TargetJob;
		public bool TargetJobSet;
		/// <summary>
		/// Back-reference to the owning task, whose Targets can hold this object, so the two types
		/// can refer to each other in both directions.
		/// </summary>
		private JobExecutionTaskDTO m_Task;
		public bool TaskSet;
		private JobGroupDTO m_TargetJobGroup;
		public bool TargetJobGroupSet;
		private DTOCollection<JobVariableDTO> m_JobVariables;
		public bool JobVariablesSet;

		public string TargetComputer {
			get { return m_TargetComputer; }
			set {
				m_TargetComputer = value;
				TargetComputerSet = true;
			}
		}

		public Guid? TargetJobOID {
			get { return m_TargetJobOID; }
			set {
				m_TargetJobOID = value;
				TargetJobOIDSet = true;
			}
		}

		public Guid? TargetStepOID {
			get { return m_TargetStepOID; }
			set {
				m_TargetStepOID = value;
				TargetStepOIDSet = true;
			}
		}

		public int? RetryLimit {
			get { return m_RetryLimit; }
			set {
				m_RetryLimit = value;
				RetryLimitSet = true;
			}
		}

		public int? RestartDelay {
			get { return m_RestartDelay; }
			set {
				m_RestartDelay = value;
				RestartDelaySet = true;
			}
		}

		public JobExecutionOptions? ExecutionOptions {
			get { return m_ExecutionOptions; }
			set {
				m_ExecutionOptions = value;
				ExecutionOptionsSet = true;
			}
		}

		public string TargetJobName {
			get { return m_TargetJobName; }
			set {
				m_TargetJobName = value;
				TargetJobNameSet = true;
			}
		}

		public Guid? AuthorizingLoginOID {
			get { return m_AuthorizingLoginOID; }
			set {
				m_AuthorizingLoginOID = value;
				AuthorizingLoginOIDSet = true;
			}
		}

		public string AuthorizationToken {
			get { return m_AuthorizationToken; }
			set {
				m_AuthorizationToken = value;
				AuthorizationTokenSet = true;
			}
		}

		public Guid? TargetServerID {
			get { return m_TargetServerID; }
			set {
				m_TargetServerID = value;
				TargetServerIDSet = true;
			}
		}

		public int? MaxRunTime {
			get { return m_MaxRunTime; }
			set {
				m_MaxRunTime = value;
				MaxRunTimeSet = true;
			}
		}

		public Guid? SuccessRuleScriptOID {
			get { return m_SuccessRuleScriptOID; }
			set {
				m_SuccessRuleScriptOID = value;
				SuccessRuleScriptOIDSet = true;
			}
		}

		public bool? SkipIfAlreadyRunning {
			get { return m_SkipIfAlreadyRunning; }
			set {
				m_SkipIfAlreadyRunning = value;
				SkipIfAlreadyRunningSet = true;
			}
		}

		public Guid? TargetGroupOID {
			get { return m_TargetGroupOID; }
			set {
				m_TargetGroupOID = value;
				TargetGroupOIDSet = true;
			}
		}

		public string TargetGroupName {
			get { return m_TargetGroupName; }
			set {
				m_TargetGroupName = value;
				TargetGroupNameSet = true;
			}
		}

		public bool Enabled {
			get { return m_Enabled; }
			set {
				m_Enabled = value;
				EnabledSet = true;
			}
		}

		public int ExecutionSequence {
			get { return m_ExecutionSequence; }
			set {
				m_ExecutionSequence = value;
				ExecutionSequenceSet = true;
			}
		}

		public bool WaitForJob {
			get { return m_WaitForJob; }
			set {
				m_WaitForJob = value;
				WaitForJobSet = true;
			}
		}

		public bool FailTaskIfJobFails {
			get { return m_FailTaskIfJobFails; }
			set {
				m_FailTaskIfJobFails = value;
				FailTaskIfJobFailsSet = true;
			}
		}

		public JobExecutionTaskTargetDTO() {
		}

		public override string ClassKeyName {
			get { return "JobExecutionTaskTarget"; }
		}

		[IgnoreDataMember]
		[XmlIgnore]
		public override ClassID CID {
			get { return ClassID.JobExecutionTaskTarget; }
		}

		public JobDTO TargetJob {
			get { return m_TargetJob; }
			set {
				m_TargetJob = value;
				TargetJobSet = true;
			}
		}

		public JobExecutionTaskDTO Task {
			get { return m_Task; }
			set {
				m_Task = value;
				TaskSet = true;
			}
		}

		public JobGroupDTO TargetJobGroup {
			get { return m_TargetJobGroup; }
			set {
				m_TargetJobGroup = value;
				TargetJobGroupSet = true;
			}
		}

		/// <summary>
		/// Reading JobVariables while the field is null creates an empty collection and sets
		/// JobVariablesSet, so WriteXml will then pass that empty collection to
		/// WriteRelatedCollection.
		/// </summary>
		public DTOCollection<JobVariableDTO> JobVariables {
			get {
				if (m_JobVariables == null) {
					m_JobVariables = new DTOCollection<JobVariableDTO>();
					JobVariablesSet = true;
				}
				return m_JobVariables;
			}
			set {
				m_JobVariables = value;
				JobVariablesSet = true;
			}
		}

        /// <summary>
        /// Elements can arrive in any order, since each call handles the one element the reader is
        /// on and the switch picks the field by its local name.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader) {
		
            // The base class gets first claim, so a name it handles never reaches the switch
            // below.
            if (base.TryReadXml(context, reader)) {
                return true;
            }

		
		switch (reader.LocalName)
		{
		case "TargetComputer": 
				// The current value is passed with the reader, and the result goes through the
				// setter, so reading an element raises its Set flag even when the value equals the
				// default.
				TargetComputer = XmlUtil.ReadValue( reader,  TargetComputer ); 
				break;
		case "TargetJobOID": 
				TargetJobOID = XmlUtil.ReadValue( reader,  TargetJobOID ); 
				break;
		case "TargetStepOID": 
				TargetStepOID = XmlUtil.ReadValue( reader,  TargetStepOID ); 
				break;
		case "RetryLimit": 
				RetryLimit = XmlUtil.ReadValue( reader,  RetryLimit ); 
				break;
		case "RestartDelay": 
				RestartDelay = XmlUtil.ReadValue( reader,  RestartDelay ); 
				break;
		case "ExecutionOptions": 
				// The type argument names the non-nullable enum while the current value passed in
				// is nullable; the result is stored in the nullable property.
				ExecutionOptions = XmlUtil.ReadValue<JobExecutionOptions>( reader,  ExecutionOptions ); 
				break;
		case "TargetJobName": 
				TargetJobName = XmlUtil.ReadValue( reader,  TargetJobName ); 
				break;
		case "AuthorizingLoginOID": 
				AuthorizingLoginOID = XmlUtil.ReadValue( reader,  AuthorizingLoginOID ); 
				break;
		case "AuthorizationToken": 
				AuthorizationToken = XmlUtil.ReadValue( reader,  AuthorizationToken ); 
				break;
		case "TargetServerID": 
				TargetServerID = XmlUtil.ReadValue( reader,  TargetServerID ); 
				break;
		case "MaxRunTime": 
				MaxRunTime = XmlUtil.ReadValue( reader,  MaxRunTime ); 
				break;
		case "SuccessRuleScriptOID": 
				SuccessRuleScriptOID = XmlUtil.ReadValue( reader,  SuccessRuleScriptOID ); 
				break;
		case "SkipIfAlreadyRunning": 
				SkipIfAlreadyRunning = XmlUtil.ReadValue( reader,  SkipIfAlreadyRunning ); 
				break;
		case "TargetGroupOID": 
				TargetGroupOID = XmlUtil.ReadValue( reader,  TargetGroupOID ); 
				break;
		case "TargetGroupName": 
				TargetGroupName = XmlUtil.ReadValue( reader,  TargetGroupName ); 
				break;
		case "Enabled": 
				Enabled = XmlUtil.ReadValue( reader,  Enabled ); 
				break;
		case "ExecutionSequence": 
				ExecutionSequence = XmlUtil.ReadValue( reader,  ExecutionSequence ); 
				break;
		case "WaitForJob": 
				WaitForJob = XmlUtil.ReadValue( reader,  WaitForJob ); 
				break;
		case "FailTaskIfJobFails": 
				FailTaskIfJobFails = XmlUtil.ReadValue( reader,  FailTaskIfJobFails ); 
				break;
        		case "TargetJob":
        			// TargetJob, Task and TargetJobGroup skip their setters: ReadRelatedDTO fills
        			// the backing field and the Set flag through out parameters, so the helper
        			// decides whether the flag ends up true.
        			ReadRelatedDTO<JobDTO>( context, 
        			reader, 
        		        "TargetJob", 
					out m_TargetJob, 
					out TargetJobSet);
				break;
        		case "Task":
        			ReadRelatedDTO<JobExecutionTaskDTO>( context, 
        			reader, 
        		        "Task", 
					out m_Task, 
					out TaskSet);
				break;
        		case "TargetJobGroup":
        			ReadRelatedDTO<JobGroupDTO>( context, 
        			reader, 
        		        "TargetJobGroup", 
					out m_TargetJobGroup, 
					out TargetJobGroupSet);
				break;		
		case "JobVariables":
        		// The collection is handled the same way, with m_JobVariables and JobVariablesSet
        		// filled through out parameters rather than by the JobVariables setter.
        		ReadRelatedCollection<JobVariableDTO>(
				context,
				reader,
				"JobVariables",
				out m_JobVariables,
				out JobVariablesSet);
        		break;
			
			default:
			        // Unknown names go to CustomReadXml, and its result becomes this method's
			        // result.
			        return CustomReadXml(context,reader);
			}
			
			return true;
			}
			
          
		public override void WriteXml(DTOSerializationContext context, XmlWriter writer) {
		
			// An object already in WrittenObjects is written only as a ref attribute carrying its
			// UniqueID, so an object met again is not expanded again.
			if (context.WrittenObjects.Contains(this)) {
				writer.WriteAttributeString("ref", UniqueID.ToString());
				return;
			}
			
			base.WriteXml(context, writer);
			
			// When IsReference is true, output stops after the base class's content.
			if (IsReference) {
				return;
			}			
		

		// Each scalar is written only when its flag is set, in field declaration order, with the
		// same TargetDTOVersion passed to every write.
		if(TargetComputerSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "TargetComputer", TargetComputer);
		if(TargetJobOIDSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "TargetJobOID", TargetJobOID);
		if(TargetStepOIDSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "TargetStepOID", TargetStepOID);
		if(RetryLimitSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "RetryLimit", RetryLimit);
		if(RestartDelaySet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "RestartDelay", RestartDelay);
		if(ExecutionOptionsSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "ExecutionOptions", ExecutionOptions);
		if(TargetJobNameSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "TargetJobName", TargetJobName);
		if(AuthorizingLoginOIDSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "AuthorizingLoginOID", AuthorizingLoginOID);
		if(AuthorizationTokenSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "AuthorizationToken", AuthorizationToken);
		if(TargetServerIDSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "TargetServerID", TargetServerID);
		if(MaxRunTimeSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "MaxRunTime", MaxRunTime);
		if(SuccessRuleScriptOIDSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "SuccessRuleScriptOID", SuccessRuleScriptOID);
		if(SkipIfAlreadyRunningSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "SkipIfAlreadyRunning", SkipIfAlreadyRunning);
		if(TargetGroupOIDSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "TargetGroupOID", TargetGroupOID);
		if(TargetGroupNameSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "TargetGroupName", TargetGroupName);
		if(EnabledSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "Enabled", Enabled);
		if(ExecutionSequenceSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "ExecutionSequence", ExecutionSequence);
		if(WaitForJobSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "WaitForJob", WaitForJob);
		if(FailTaskIfJobFailsSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "FailTaskIfJobFails", FailTaskIfJobFails);
		
		// Related objects come after every scalar, in the order TargetJob, Task, TargetJobGroup,
		// then JobVariables.
		if(TargetJobSet) {			
			WriteRelatedDTO(context,writer, "TargetJob",  TargetJob );
		}
		
		// If writing Task reaches the owning task's WriteXml while that task is already in
		// WrittenObjects, only a ref attribute is written for it.
		if(TaskSet) {			
			WriteRelatedDTO(context,writer, "Task",  Task );
		}
		
		if(TargetJobGroupSet) {			
			WriteRelatedDTO(context,writer, "TargetJobGroup",  TargetJobGroup );
		}
		
		
		// This goes through the JobVariables getter, so a null assigned earlier is replaced here
		// by an empty collection before being written.
		if(JobVariablesSet)
			WriteRelatedCollection<JobVariableDTO>(context,writer, "JobVariables", JobVariables);
			// Not governed by the if above: CustomWriteXml runs for every object that got past the
			// ref and IsReference checks.
			CustomWriteXml(context,writer);
		}
	}
}
