/*
 * Carries the settings of a job-execution task and moves them to and from XML. Every property
 * setter raises a matching public Set flag, and WriteXml writes only the elements whose flag is
 * true, so the output holds just the values that were assigned or read. TryReadXml lets the base
 * class claim an element first, matches the remaining names against this class's fields, and
 * passes unknown names to CustomReadXml. Scalar values go through the setters, while
 * SuccessRuleScript and Targets are filled by ReadRelatedDTO and ReadRelatedCollection, which
 * write the backing field and its flag directly.
 */
using RenroTia.adTempus.Shared;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using System;
using System.Xml;
namespace RenroTia.adTempus.EntityCore {
    ///Generated Code for JobExecutionTask
	public class JobExecutionTaskDTO : TaskDTO, IXmlSerializable {
	
		/// <summary>
		/// Each backing field has a public Set flag, and WriteXml checks the flag rather than the
		/// value, so a bool never assigned is left out while one assigned false is written.
		/// </summary>
		private bool m_SkipIfAlreadyRunning;
		public bool SkipIfAlreadyRunningSet;
		private JobExecutionOptions m_ExecutionOptions;
		public bool ExecutionOptionsSet;
		private JobExecutionTaskWaitType m_WaitType;
		public bool WaitTypeSet;
		private JobExecutionTaskSuccessRule m_SuccessRule;
		public bool SuccessRuleSet;
		private int? m_MaximumRunTime;
		public bool MaximumRunTimeSet;
		private bool m_TerminateJobsOnTimeout;
		public bool TerminateJobsOnTimeoutSet;
		private bool m_TerminateJobsOnTerminate;
		public bool TerminateJobsOnTerminateSet;
		private int? m_MaximumDispatchWaitTime;
		public bool MaximumDispatchWaitTimeSet;
		private DTOCollection<JobExecutionTaskTargetDTO> m_Targets;
		public bool TargetsSet;
		private ScriptDTO m_SuccessRuleScript;
		public bool SuccessRuleScriptSet;

		public bool SkipIfAlreadyRunning {
			get { return m_SkipIfAlreadyRunning; }
			set {
				m_SkipIfAlreadyRunning = value;
				SkipIfAlreadyRunningSet = true;
			}
		}

		public JobExecutionOptions ExecutionOptions {
			get { return m_ExecutionOptions; }
			set {
				m_ExecutionOptions = value;
				ExecutionOptionsSet = true;
			}
		}

		public JobExecutionTaskWaitType WaitType {
			get { return m_WaitType; }
			set {
				m_WaitType = value;
				WaitTypeSet = true;
			}
		}

		public JobExecutionTaskSuccessRule SuccessRule {
			get { return m_SuccessRule; }
			set {
				m_SuccessRule = value;
				SuccessRuleSet = true;
			}
		}

		public int? MaximumRunTime {
			get { return m_MaximumRunTime; }
			set {
				m_MaximumRunTime = value;
				MaximumRunTimeSet = true;
			}
		}

		public bool TerminateJobsOnTimeout {
			get { return m_TerminateJobsOnTimeout; }
			set {
				m_TerminateJobsOnTimeout = value;
				TerminateJobsOnTimeoutSet = true;
			}
		}

		public bool TerminateJobsOnTerminate {
			get { return m_TerminateJobsOnTerminate; }
			set {
				m_TerminateJobsOnTerminate = value;
				TerminateJobsOnTerminateSet = true;
			}
		}

		public int? MaximumDispatchWaitTime {
			get { return m_MaximumDispatchWaitTime; }
			set {
				m_MaximumDispatchWaitTime = value;
				MaximumDispatchWaitTimeSet = true;
			}
		}

		public JobExecutionTaskDTO() {
		}

		public override string ClassKeyName {
			get { return "JobExecutionTask"; }
		}

		/// <summary>
		/// Excluded from XmlSerializer and data contract serialization; the value is fixed by the
		/// type.
		/// </summary>
		[IgnoreDataMember]
		[XmlIgnore]
		public override ClassID CID {
			get { return ClassID.JobExecutionTask; }
		}

		/// <summary>
		/// Reading Targets while the field is null creates an empty collection and sets TargetsSet,
		/// so WriteXml will then pass that empty collection to WriteRelatedCollection.
		/// </summary>
		public DTOCollection<JobExecutionTaskTargetDTO> Targets {
			get {
				if (m_Targets == null) {
					m_Targets = new DTOCollection<JobExecutionTaskTargetDTO>();
					TargetsSet = true;
				}
				return m_Targets;
			}
			set {
				m_Targets = value;
				TargetsSet = true;
			}
		}

		public ScriptDTO SuccessRuleScript {
			get { return m_SuccessRuleScript; }
			set {
				m_SuccessRuleScript = value;
				SuccessRuleScriptSet = true;
			}
		}

        /// <summary>
        /// Returns true when this class or the base class consumed the current element; otherwise
        /// returns whatever CustomReadXml reports.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader) {
		
            // The base class gets first claim, so an element name it handles never reaches the
            // switch below.
            if (base.TryReadXml(context, reader)) {
                return true;
            }

		
		switch (reader.LocalName)
		{
		case "SkipIfAlreadyRunning": 
				// The current value is passed with the reader, and the result goes through the
				// setter, so reading any element, even one holding a default, raises its Set flag.
				SkipIfAlreadyRunning = XmlUtil.ReadValue( reader,  SkipIfAlreadyRunning ); 
				break;
		case "ExecutionOptions": 
				ExecutionOptions = XmlUtil.ReadValue<JobExecutionOptions>( reader,  ExecutionOptions ); 
				break;
		case "WaitType": 
				WaitType = XmlUtil.ReadValue<JobExecutionTaskWaitType>( reader,  WaitType ); 
				break;
		case "SuccessRule": 
				SuccessRule = XmlUtil.ReadValue<JobExecutionTaskSuccessRule>( reader,  SuccessRule ); 
				break;
		case "MaximumRunTime": 
				MaximumRunTime = XmlUtil.ReadValue( reader,  MaximumRunTime ); 
				break;
		case "TerminateJobsOnTimeout": 
				TerminateJobsOnTimeout = XmlUtil.ReadValue( reader,  TerminateJobsOnTimeout ); 
				break;
		case "TerminateJobsOnTerminate": 
				TerminateJobsOnTerminate = XmlUtil.ReadValue( reader,  TerminateJobsOnTerminate ); 
				break;
		case "MaximumDispatchWaitTime": 
				MaximumDispatchWaitTime = XmlUtil.ReadValue( reader,  MaximumDispatchWaitTime ); 
				break;
        		case "SuccessRuleScript":
        			// The related script skips the setter: the helper fills m_SuccessRuleScript
        			// and SuccessRuleScriptSet through out parameters.
        			ReadRelatedDTO<ScriptDTO>( context, 
        			reader, 
        		        "SuccessRuleScript", 
					out m_SuccessRuleScript, 
					out SuccessRuleScriptSet);
				break;		
		case "Targets":
        		ReadRelatedCollection<JobExecutionTaskTargetDTO>(
				context,
				reader,
				"Targets",
				out m_Targets,
				out TargetsSet);
        		break;
			
			default:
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
		if(SkipIfAlreadyRunningSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "SkipIfAlreadyRunning", SkipIfAlreadyRunning);
		if(ExecutionOptionsSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "ExecutionOptions", ExecutionOptions);
		if(WaitTypeSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "WaitType", WaitType);
		if(SuccessRuleSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "SuccessRule", SuccessRule);
		if(MaximumRunTimeSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "MaximumRunTime", MaximumRunTime);
		if(TerminateJobsOnTimeoutSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "TerminateJobsOnTimeout", TerminateJobsOnTimeout);
		if(TerminateJobsOnTerminateSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "TerminateJobsOnTerminate", TerminateJobsOnTerminate);
		if(MaximumDispatchWaitTimeSet)
			XmlUtil.WriteValue(writer,TargetDTOVersion, "MaximumDispatchWaitTime", MaximumDispatchWaitTime);
		
		if(SuccessRuleScriptSet) {			
			WriteRelatedDTO(context,writer, "SuccessRuleScript",  SuccessRuleScript );
		}
		
		
		// This goes through the Targets getter, so if Targets was assigned null it is swapped for
		// an empty collection here before being written.
		if(TargetsSet)
			WriteRelatedCollection<JobExecutionTaskTargetDTO>(context,writer, "Targets", Targets);
			// Not governed by the if above: CustomWriteXml runs for every object that got past the
			// ref and IsReference checks.
			CustomWriteXml(context,writer);
		}
	}
}
