/*
 * Holds one job step's settings and its links to a task, a job, a condition script, and
 * collections of conditions, responses and job variables, and moves them to and from XML. Each
 * value has a private backing field and a public Set flag that every property setter turns on.
 * WriteXml writes only the values whose flag is on, so a step can carry a partial set of values.
 * TryReadXml handles one element per call: the base class gets the first chance, and any name
 * neither handles goes to CustomReadXml. SetSequenceNumber keeps StepNumber in line with the
 * step's position in a sequenced parent collection.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// Implements ISequencedCollectionMember so a parent collection can renumber the step through
    /// SetSequenceNumber.
    /// </summary>
    public class JobStepDTO : ADTObjectDTO, IXmlSerializable, ISequencedCollectionMember
    {
        /// <summary>
        /// Each m_ field is paired with a public Set flag. The flag, not the field's value, decides
        /// whether WriteXml writes it, so a default such as 0 or false is written only after it was
        /// assigned or read.
        /// </summary>
        private int m_StepNumber;
        public bool StepNumberSet;
        private String m_Name;
        public bool NameSet;
        private Int32 m_ResourceWaitLimit;
        public bool ResourceWaitLimitSet;
        private ResourceFailureAction m_ResourceFailureAction;
        public bool ResourceFailureActionSet;
        private ConditionRule m_ConditionRule;
        public bool ConditionRuleSet;
        private ConditionFailureOptions m_ConditionFailureAction;
        public bool ConditionFailureActionSet;
        private Boolean m_Enabled;
        public bool EnabledSet;
        private DTOCollection<ConditionDTO> m_Conditions;
        public bool ConditionsSet;
        private DTOCollection<ResponseDTO> m_Responses;
        public bool ResponsesSet;
        /// <summary>
        /// The Job, ConditionScript and Task fields and the three collection fields are filled by
        /// ReadRelatedDTO and ReadRelatedCollection. Those methods assign the field and its flag
        /// through out parameters and bypass the property setters.
        /// </summary>
        private JobDTO m_Job;
        public bool JobSet;
        private ScriptDTO m_ConditionScript;
        public bool ConditionScriptSet;
        private TaskDTO m_Task;
        public bool TaskSet;
        private DTOCollection<JobVariableDTO> m_JobVariables;
        public bool JobVariablesSet;

        /// <summary>
        /// One-based; SetSequenceNumber derives it from a zero-based sequence number.
        /// </summary>
        public int StepNumber
        {
            get
            {
                return this.m_StepNumber;
            }
            set
            {
                this.m_StepNumber = value;
                this.StepNumberSet = true;
            }
        }

        public String Name
        {
            get
            {
                return this.m_Name;
            }
            set
            {
                this.m_Name = value;
                this.NameSet = true;
            }
        }

        public Int32 ResourceWaitLimit
        {
            get
            {
                return this.m_ResourceWaitLimit;
            }
            set
            {
                this.m_ResourceWaitLimit = value;
                this.ResourceWaitLimitSet = true;
            }
        }

        public ResourceFailureAction ResourceFailureAction
        {
            get
            {
                return this.m_ResourceFailureAction;
            }
            set
            {
                this.m_ResourceFailureAction = value;
                this.ResourceFailureActionSet = true;
            }
        }

        public ConditionRule ConditionRule
        {
            get
            {
                return this.m_ConditionRule;
            }
            set
            {
                this.m_ConditionRule = value;
                this.ConditionRuleSet = true;
            }
        }

        public ConditionFailureOptions ConditionFailureAction
        {
            get
            {
                return this.m_ConditionFailureAction;
            }
            set
            {
                this.m_ConditionFailureAction = value;
                this.ConditionFailureActionSet = true;
            }
        }

        public Boolean Enabled
        {
            get
            {
                return this.m_Enabled;
            }
            set
            {
                this.m_Enabled = value;
                this.EnabledSet = true;
            }
        }

        /// <summary>
        /// Leaves every Set flag false, so a new step writes none of this class's elements until
        /// values are assigned or read.
        /// </summary>
        public JobStepDTO()
        {
        }

        public override String ClassKeyName
        {
            get { return "JobStep"; }
        }

		/// <summary>
		/// Excluded from XmlSerializer and data-contract output; it and ClassKeyName both identify
		/// the class as JobStep.
		/// </summary>
		[IgnoreDataMember]
        [XmlIgnore()]
        public override ClassID CID
        {
            get { return ClassID.JobStep; }
        }

        /// <summary>
        /// A get on a null field creates an empty collection and sets ConditionsSet. Merely reading
        /// this property therefore makes WriteXml pass the empty collection to
        /// WriteRelatedCollection.
        /// </summary>
        public DTOCollection<ConditionDTO> Conditions
        {
            get
            {
                if (this.m_Conditions == null)
                {
                    this.m_Conditions = new DTOCollection<ConditionDTO>();
                    this.ConditionsSet = true;
                }
                return this.m_Conditions;
            }

            set
            {
                // Assigning null still sets the flag; the next get then replaces the null with a
                // fresh empty collection.
                this.m_Conditions = value;
                this.ConditionsSet = true;
            }
        }

        /// <summary>
        /// Same lazy creation as Conditions: the first get on a null field both allocates the
        /// collection and sets ResponsesSet.
        /// </summary>
        public DTOCollection<ResponseDTO> Responses
        {
            get
            {
                if (this.m_Responses == null)
                {
                    this.m_Responses = new DTOCollection<ResponseDTO>();
                    this.ResponsesSet = true;
                }
                return this.m_Responses;
            }

            set
            {
                this.m_Responses = value;
                this.ResponsesSet = true;
            }
        }

        /// <summary>
        /// Job, ConditionScript and Task have plain getters, so a null value stays null and reading
        /// it does not set the flag.
        /// </summary>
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

        public ScriptDTO ConditionScript
        {
            get
            {
                return this.m_ConditionScript;
            }
            set
            {
                this.m_ConditionScript = value;
                this.ConditionScriptSet = true;
            }
        }

        public TaskDTO Task
        {
            get
            {
                return this.m_Task;
            }
            set
            {
                this.m_Task = value;
                this.TaskSet = true;
            }
        }

        /// <summary>
        /// Same lazy creation as Conditions: reading a null JobVariables allocates it and marks it
        /// for output.
        /// </summary>
        public DTOCollection<JobVariableDTO> JobVariables
        {
            get
            {
                if (this.m_JobVariables == null)
                {
                    this.m_JobVariables = new DTOCollection<JobVariableDTO>();
                    this.JobVariablesSet = true;
                }
                return this.m_JobVariables;
            }

            set
            {
                this.m_JobVariables = value;
                this.JobVariablesSet = true;
            }
        }

        /// <summary>
        /// Returns true once the element at the reader is consumed. Because base.TryReadXml runs
        /// first, an element name the base class handles never reaches the switch.
        /// </summary>
        protected override Boolean TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader)) return true;

            switch (reader.LocalName)
            {
                case "StepNumber":
                    // ReadValue receives the current value along with the reader, and its result
                    // is stored through the setter, which marks the flag.
                    this.StepNumber = XmlUtil.ReadValue<Int32>(reader, this.StepNumber);
                    this.StepNumberSet = true;
                    return true;

                case "Name":
                    this.Name = XmlUtil.ReadValue<String>(reader, this.Name);
                    this.NameSet = true;
                    return true;

                case "ResourceWaitLimit":
                    this.ResourceWaitLimit = XmlUtil.ReadValue<Int32>(reader, this.ResourceWaitLimit);
                    this.ResourceWaitLimitSet = true;
                    return true;

                case "ResourceFailureAction":
                    this.ResourceFailureAction = XmlUtil.ReadValue<ResourceFailureAction>(reader, this.ResourceFailureAction);
                    this.ResourceFailureActionSet = true;
                    return true;

                case "ConditionRule":
                    this.ConditionRule = XmlUtil.ReadValue<ConditionRule>(reader, this.ConditionRule);
                    this.ConditionRuleSet = true;
                    return true;

                case "ConditionFailureAction":
                    this.ConditionFailureAction = XmlUtil.ReadValue<ConditionFailureOptions>(reader, this.ConditionFailureAction);
                    this.ConditionFailureActionSet = true;
                    return true;

                case "Enabled":
                    this.Enabled = XmlUtil.ReadValue<Boolean>(reader, this.Enabled);
                    this.EnabledSet = true;
                    return true;

                case "Task":
                    // Related objects go through ReadRelatedDTO, which fills the backing field and
                    // its flag through out parameters instead of the setter.
                    ReadRelatedDTO(context, reader, "Task", out this.m_Task, out this.TaskSet);
                    return true;

                case "Job":
                    ReadRelatedDTO(context, reader, "Job", out this.m_Job, out this.JobSet);
                    return true;

                case "ConditionScript":
                    ReadRelatedDTO(context, reader, "ConditionScript", out this.m_ConditionScript, out this.ConditionScriptSet);
                    return true;

                case "Conditions":
                    // The out parameter replaces m_Conditions outright, so a collection the getter
                    // created earlier is not merged with what is read.
                    ReadRelatedCollection(context, reader, "Conditions", out this.m_Conditions, out this.ConditionsSet);
                    return true;

                case "Responses":
                    ReadRelatedCollection(context, reader, "Responses", out this.m_Responses, out this.ResponsesSet);
                    return true;

                case "JobVariables":
                    ReadRelatedCollection(context, reader, "JobVariables", out this.m_JobVariables, out this.JobVariablesSet);
                    return true;

                default:
                    // Names not listed here go to CustomReadXml, and its result becomes this
                    // method's result.
                    return CustomReadXml(context, reader);
            }
        }

        /// <summary>
        /// The WrittenObjects check comes before anything else. An instance already recorded in the
        /// context is written only as a ref attribute holding its UniqueID, and none of its content
        /// is repeated.
        /// </summary>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            // The base class writes its part first; if IsReference is then true, the step's own
            // values are skipped.
            base.WriteXml(context, writer);

            if (this.IsReference) return;

            // Values are written in a fixed order, each only when its flag is on: the scalars with
            // TargetDTOVersion, then Task, Job and ConditionScript, then the three collections,
            // and CustomWriteXml last.
            if (this.StepNumberSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "StepNumber", this.StepNumber);
            if (this.NameSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Name", this.Name);
            if (this.ResourceWaitLimitSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ResourceWaitLimit", this.ResourceWaitLimit);
            if (this.ResourceFailureActionSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ResourceFailureAction", this.ResourceFailureAction);
            if (this.ConditionRuleSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ConditionRule", this.ConditionRule);
            if (this.ConditionFailureActionSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ConditionFailureAction", this.ConditionFailureAction);
            if (this.EnabledSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Enabled", this.Enabled);
            if (this.TaskSet) WriteRelatedDTO(context, writer, "Task", this.Task);
            if (this.JobSet) WriteRelatedDTO(context, writer, "Job", this.Job);
            if (this.ConditionScriptSet) WriteRelatedDTO(context, writer, "ConditionScript", this.ConditionScript);
            if (this.ConditionsSet) WriteRelatedCollection(context, writer, "Conditions", this.Conditions);
            if (this.ResponsesSet) WriteRelatedCollection(context, writer, "Responses", this.Responses);
            if (this.JobVariablesSet) WriteRelatedCollection(context, writer, "JobVariables", this.JobVariables);

            CustomWriteXml(context, writer);
        }

        #region ISequencedCollectionMember Members

        /// <summary>
        /// Maps a zero-based sequence number to a one-based StepNumber, so 0 gives 1 and 4 gives 5.
        /// The setter runs only when the value differs. Renumbering a step that is already in place
        /// therefore does not set StepNumberSet by itself.
        /// </summary>
        public void SetSequenceNumber(string ParentNavigatorName, int newSequenceNumber)
        {
            if (newSequenceNumber + 1 != this.StepNumber) this.StepNumber = newSequenceNumber + 1;
        }

        #endregion
    }
}
