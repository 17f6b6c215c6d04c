/*
 * Holds the settings of one job trigger target and converts them to and from XML. These cover the
 * target job's OID and name and a related JobDTO, a target computer, a server ID, a
 * RemoteAgentDTO, an agent match rule, authorization values, the trigger type, instance, options,
 * variable and enabled state. Each value has a backing field and a public Set flag raised by its
 * setter. TryReadXml fills one field per element once the base class declines it, and WriteXml
 * writes only flagged values. JobTrigger holds a JobTriggerDTO, the type whose Targets collection
 * holds objects of this class.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    public class JobTriggerTargetDTO : ADTObjectDTO, IXmlSerializable
    {
        /// <summary>
        /// The target job can be given by TargetJobOID, by TargetJobName or as the TargetJob
        /// object. Each has its own flag, so any combination of them may be written.
        /// </summary>
        private System.String m_TargetComputer;
        public bool TargetComputerSet;
        private System.Guid m_TargetJobOID;
        public bool TargetJobOIDSet;
        private System.String m_TargetJobName;
        public bool TargetJobNameSet;
        /// <summary>
        /// AuthorizingLoginOID and TargetServerID are nullable. Assigning null still raises the
        /// flag, so a flagged null is passed on to WriteValue.
        /// </summary>
        private Nullable<System.Guid> m_AuthorizingLoginOID;
        public bool AuthorizingLoginOIDSet;
        private System.String m_AuthorizationToken;
        public bool AuthorizationTokenSet;
        private Nullable<System.Guid> m_TargetServerID;
        public bool TargetServerIDSet;
        private Boolean m_Enabled;
        public bool EnabledSet;
        private AgentMatchRule m_AgentMatchRule;
        public bool AgentMatchRuleSet;
        private System.String m_TargetVariable;
        public bool TargetVariableSet;
        private JobTriggerType m_TriggerType;
        public bool TriggerTypeSet;
        private JobConditionInstance m_TargetInstance;
        public bool TargetInstanceSet;
        private JobTriggerTargetOptions m_TargetOptions;
        public bool TargetOptionsSet;
        /// <summary>
        /// TargetJob, JobTrigger and RemoteAgent are related objects. They are read through
        /// ReadRelatedDTO and written through WriteRelatedDTO, not as plain values.
        /// </summary>
        private JobDTO m_TargetJob;
        public bool TargetJobSet;
        private JobTriggerDTO m_JobTrigger;
        public bool JobTriggerSet;
        private RemoteAgentDTO m_RemoteAgent;
        public bool RemoteAgentSet;

        public System.String TargetComputer
        {
            get
            {
                return this.m_TargetComputer;
            }
            set
            {
                this.m_TargetComputer = value;
                this.TargetComputerSet = true;
            }
        }

        public System.Guid TargetJobOID
        {
            get
            {
                return this.m_TargetJobOID;
            }
            set
            {
                this.m_TargetJobOID = value;
                this.TargetJobOIDSet = true;
            }
        }

        public System.String TargetJobName
        {
            get
            {
                return this.m_TargetJobName;
            }
            set
            {
                this.m_TargetJobName = value;
                this.TargetJobNameSet = true;
            }
        }

        public Nullable<System.Guid> AuthorizingLoginOID
        {
            get
            {
                return this.m_AuthorizingLoginOID;
            }
            set
            {
                this.m_AuthorizingLoginOID = value;
                this.AuthorizingLoginOIDSet = true;
            }
        }

        public System.String AuthorizationToken
        {
            get
            {
                return this.m_AuthorizationToken;
            }
            set
            {
                this.m_AuthorizationToken = value;
                this.AuthorizationTokenSet = true;
            }
        }

        public Nullable<System.Guid> TargetServerID
        {
            get
            {
                return this.m_TargetServerID;
            }
            set
            {
                this.m_TargetServerID = value;
                this.TargetServerIDSet = true;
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

        public AgentMatchRule AgentMatchRule
        {
            get
            {
                return this.m_AgentMatchRule;
            }
            set
            {
                this.m_AgentMatchRule = value;
                this.AgentMatchRuleSet = true;
            }
        }

        public System.String TargetVariable
        {
            get
            {
                return this.m_TargetVariable;
            }
            set
            {
                this.m_TargetVariable = value;
                this.TargetVariableSet = true;
            }
        }

        public JobTriggerType TriggerType
        {
            get
            {
                return this.m_TriggerType;
            }
            set
            {
                this.m_TriggerType = value;
                this.TriggerTypeSet = true;
            }
        }

        public JobConditionInstance TargetInstance
        {
            get
            {
                return this.m_TargetInstance;
            }
            set
            {
                this.m_TargetInstance = value;
                this.TargetInstanceSet = true;
            }
        }

        public JobTriggerTargetOptions TargetOptions
        {
            get
            {
                return this.m_TargetOptions;
            }
            set
            {
                this.m_TargetOptions = value;
                this.TargetOptionsSet = true;
            }
        }

        /// <summary>
        /// All flags start false, so a new target writes none of its own elements until values are
        /// set.
        /// </summary>
        public JobTriggerTargetDTO()
        {
        }

        public override String ClassKeyName
        {
            get { return "JobTriggerTarget"; }
        }

		/// <summary>
		/// Excluded from XmlSerializer and data-contract output; CID and ClassKeyName both identify
		/// the class as JobTriggerTarget.
		/// </summary>
		[IgnoreDataMember]
        [XmlIgnore()]
        public override ClassID CID
        {
            get { return ClassID.JobTriggerTarget; }
        }

        public JobDTO TargetJob
        {
            get
            {
                return this.m_TargetJob;
            }
            set
            {
                this.m_TargetJob = value;
                this.TargetJobSet = true;
            }
        }

        /// <summary>
        /// Unlike Targets on JobTriggerDTO, this getter creates nothing on read, so a null
        /// JobTrigger stays unflagged until it is assigned.
        /// </summary>
        public JobTriggerDTO JobTrigger
        {
            get
            {
                return this.m_JobTrigger;
            }
            set
            {
                this.m_JobTrigger = value;
                this.JobTriggerSet = true;
            }
        }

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

        /// <summary>
        /// Returns true once an element is consumed. base.TryReadXml is tried first, then the
        /// element's local name selects the field.
        /// </summary>
        protected override Boolean TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader)) return true;

            switch (reader.LocalName)
            {
                case "TargetComputer":
                    this.TargetComputer = XmlUtil.ReadValue<System.String>(reader, this.TargetComputer);
                    this.TargetComputerSet = true;
                    return true;

                case "TargetJobOID":
                    this.TargetJobOID = XmlUtil.ReadValue<System.Guid>(reader, this.TargetJobOID);
                    this.TargetJobOIDSet = true;
                    return true;

                case "TargetJobName":
                    this.TargetJobName = XmlUtil.ReadValue<System.String>(reader, this.TargetJobName);
                    this.TargetJobNameSet = true;
                    return true;

                case "AuthorizingLoginOID":
                    // Nullable Guids are read with ReadValue<Guid?> so the value read matches the
                    // field's nullable type; the current value is passed along as with the other
                    // fields.
                    this.AuthorizingLoginOID = XmlUtil.ReadValue<System.Guid?>(reader, this.AuthorizingLoginOID);
                    this.AuthorizingLoginOIDSet = true;
                    return true;

                case "AuthorizationToken":
                    this.AuthorizationToken = XmlUtil.ReadValue<System.String>(reader, this.AuthorizationToken);
                    this.AuthorizationTokenSet = true;
                    return true;

                case "TargetServerID":
                    this.TargetServerID = XmlUtil.ReadValue<System.Guid?>(reader, this.TargetServerID);
                    this.TargetServerIDSet = true;
                    return true;

                case "Enabled":
                    this.Enabled = XmlUtil.ReadValue<Boolean>(reader, this.Enabled);
                    this.EnabledSet = true;
                    return true;

                case "AgentMatchRule":
                    this.AgentMatchRule = XmlUtil.ReadValue<AgentMatchRule>(reader, this.AgentMatchRule);
                    this.AgentMatchRuleSet = true;
                    return true;

                case "TargetVariable":
                    this.TargetVariable = XmlUtil.ReadValue<System.String>(reader, this.TargetVariable);
                    this.TargetVariableSet = true;
                    return true;

                case "TriggerType":
                    this.TriggerType = XmlUtil.ReadValue<JobTriggerType>(reader, this.TriggerType);
                    this.TriggerTypeSet = true;
                    return true;

                case "TargetInstance":
                    this.TargetInstance = XmlUtil.ReadValue<JobConditionInstance>(reader, this.TargetInstance);
                    this.TargetInstanceSet = true;
                    return true;

                case "TargetOptions":
                    this.TargetOptions = XmlUtil.ReadValue<JobTriggerTargetOptions>(reader, this.TargetOptions);
                    this.TargetOptionsSet = true;
                    return true;

                case "TargetJob":
                    // ReadRelatedDTO assigns m_TargetJob and TargetJobSet through out parameters,
                    // so the setter is not involved.
                    ReadRelatedDTO(context, reader, "TargetJob", out this.m_TargetJob, out this.TargetJobSet);
                    return true;

                case "JobTrigger":
                    ReadRelatedDTO(context, reader, "JobTrigger", out this.m_JobTrigger, out this.JobTriggerSet);
                    return true;

                case "RemoteAgent":
                    ReadRelatedDTO(context, reader, "RemoteAgent", out this.m_RemoteAgent, out this.RemoteAgentSet);
                    return true;

                // Any element name not listed here goes to CustomReadXml, and its result is
                // returned.
                default:
                    return CustomReadXml(context, reader);
            }
        }

        /// <summary>
        /// A second encounter of the same instance, found through context.WrittenObjects, becomes
        /// only a ref attribute carrying UniqueID.
        /// </summary>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);

            // If the base class marks this object as a reference, none of its own fields are
            // written.
            if (this.IsReference) return;

            // Scalars are written first, in declaration order, with TargetDTOVersion passed along.
            // The three related objects follow, and CustomWriteXml runs last.
            if (this.TargetComputerSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetComputer", this.TargetComputer);
            if (this.TargetJobOIDSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetJobOID", this.TargetJobOID);
            if (this.TargetJobNameSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetJobName", this.TargetJobName);
            // The nullable values go to WriteValue as Guid?, including null when the flag is on.
            if (this.AuthorizingLoginOIDSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AuthorizingLoginOID", this.AuthorizingLoginOID);
            if (this.AuthorizationTokenSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AuthorizationToken", this.AuthorizationToken);
            if (this.TargetServerIDSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetServerID", this.TargetServerID);
            if (this.EnabledSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Enabled", this.Enabled);
            if (this.AgentMatchRuleSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AgentMatchRule", this.AgentMatchRule);
            if (this.TargetVariableSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetVariable", this.TargetVariable);
            if (this.TriggerTypeSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TriggerType", this.TriggerType);
            if (this.TargetInstanceSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetInstance", this.TargetInstance);
            if (this.TargetOptionsSet) XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TargetOptions", this.TargetOptions);
            if (this.TargetJobSet) WriteRelatedDTO(context, writer, "TargetJob", this.TargetJob);
            if (this.JobTriggerSet) WriteRelatedDTO(context, writer, "JobTrigger", this.JobTrigger);
            if (this.RemoteAgentSet) WriteRelatedDTO(context, writer, "RemoteAgent", this.RemoteAgent);

            CustomWriteXml(context, writer);
        }
    }
}
