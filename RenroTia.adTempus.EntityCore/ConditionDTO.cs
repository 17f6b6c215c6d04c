/*
 * Defines the abstract base record for conditions. It holds wait and polling values, the enabled
 * state, a name and description override, user-interface extension data, and links to a JobDTO and
 * a JobStepDTO. As in the other DTOs, each value has a ...Set flag raised on assignment or read,
 * and WriteXml emits only flagged values after the ADTObjectDTO content. Job and JobStep are
 * related DTOs, handled through ReadRelatedDTO and WriteRelatedDTO instead of XmlUtil.
 */
using System;
using System.Xml;

using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// Abstract, so only derived types are ever created. Its ClassKeyName override returns
    /// "Condition" and is not sealed, so derived types can override it again.
    /// </summary>
    public abstract class ConditionDTO : ADTObjectDTO
    {
        /// <summary>
        /// WaitLimit and PollingInterval are ints with no range check here. Enabled and
        /// StaysTriggered are bools, and their false value is written only when flagged.
        /// </summary>
        private int m_WaitLimit;
        public bool WaitLimitSet;
        private bool m_Enabled;
        public bool EnabledSet;
        private string m_Name;
        public bool NameSet;
        private string m_UserInterfaceExtensionID;
        public bool UserInterfaceExtensionIDSet;
        private string m_UserInterfaceExtensionData;
        public bool UserInterfaceExtensionDataSet;
        private string m_DescriptionOverride;
        public bool DescriptionOverrideSet;
        private bool m_StaysTriggered;
        public bool StaysTriggeredSet;
        private int m_PollingInterval;
        public bool PollingIntervalSet;
        /// <summary>
        /// These are related DTOs rather than simple values. Because each has its own flag, a
        /// condition can carry a job, a job step, both or neither.
        /// </summary>
        private JobDTO m_Job;
        public bool JobSet;
        private JobStepDTO m_JobStep;
        public bool JobStepSet;

        /// <summary>
        /// Every setter stores the value and raises its flag; the getter returns the field whether
        /// or not the flag is set.
        /// </summary>
        public int WaitLimit
        {
            get { return m_WaitLimit; }
            set { m_WaitLimit = value; WaitLimitSet = true; }
        }

        public bool Enabled
        {
            get { return m_Enabled; }
            set { m_Enabled = value; EnabledSet = true; }
        }

        public string Name
        {
            get { return m_Name; }
            set { m_Name = value; NameSet = true; }
        }

        public string UserInterfaceExtensionID
        {
            get { return m_UserInterfaceExtensionID; }
            set { m_UserInterfaceExtensionID = value; UserInterfaceExtensionIDSet = true; }
        }

        public string UserInterfaceExtensionData
        {
            get { return m_UserInterfaceExtensionData; }
            set { m_UserInterfaceExtensionData = value; UserInterfaceExtensionDataSet = true; }
        }

        public string DescriptionOverride
        {
            get { return m_DescriptionOverride; }
            set { m_DescriptionOverride = value; DescriptionOverrideSet = true; }
        }

        public bool StaysTriggered
        {
            get { return m_StaysTriggered; }
            set { m_StaysTriggered = value; StaysTriggeredSet = true; }
        }

        public int PollingInterval
        {
            get { return m_PollingInterval; }
            set { m_PollingInterval = value; PollingIntervalSet = true; }
        }

        public override string ClassKeyName
        {
            get { return "Condition"; }
        }

        public JobDTO Job
        {
            get { return m_Job; }
            set { m_Job = value; JobSet = true; }
        }

        public JobStepDTO JobStep
        {
            get { return m_JobStep; }
            set { m_JobStep = value; JobStepSet = true; }
        }

        /// <summary>
        /// Same reading order as the other DTOs: ADTObjectDTO gets the first chance, then the names
        /// below, then CustomReadXml for anything left.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
                return true;
            switch (reader.LocalName)
            {
                case "WaitLimit":
                    m_WaitLimit = XmlUtil.ReadValue(reader, this.WaitLimit);
                    WaitLimitSet = true;
                    return true;
                case "Enabled":
                    m_Enabled = XmlUtil.ReadValue(reader, this.Enabled);
                    EnabledSet = true;
                    return true;
                case "Name":
                    m_Name = XmlUtil.ReadValue(reader, this.Name);
                    NameSet = true;
                    return true;
                case "UserInterfaceExtensionID":
                    m_UserInterfaceExtensionID = XmlUtil.ReadValue(reader, this.UserInterfaceExtensionID);
                    UserInterfaceExtensionIDSet = true;
                    return true;
                case "UserInterfaceExtensionData":
                    m_UserInterfaceExtensionData = XmlUtil.ReadValue(reader, this.UserInterfaceExtensionData);
                    UserInterfaceExtensionDataSet = true;
                    return true;
                case "DescriptionOverride":
                    m_DescriptionOverride = XmlUtil.ReadValue(reader, this.DescriptionOverride);
                    DescriptionOverrideSet = true;
                    return true;
                case "StaysTriggered":
                    m_StaysTriggered = XmlUtil.ReadValue(reader, this.StaysTriggered);
                    StaysTriggeredSet = true;
                    return true;
                case "PollingInterval":
                    m_PollingInterval = XmlUtil.ReadValue(reader, this.PollingInterval);
                    PollingIntervalSet = true;
                    return true;
                case "Job":
                    // ReadRelatedDTO sets both m_Job and JobSet through its out parameters, so no
                    // separate flag assignment follows; the JobStep case works the same way.
                    this.ReadRelatedDTO<JobDTO>(context, reader, "Job", out m_Job, out JobSet);
                    return true;
                case "JobStep":
                    this.ReadRelatedDTO<JobStepDTO>(context, reader, "JobStep", out m_JobStep, out JobStepSet);
                    return true;
                default:
                    return CustomReadXml(context, reader);
            }
        }

        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // An instance already in context.WrittenObjects is written only as a ref attribute
            // holding its UniqueID, not in full.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);

            // A reference object writes only the base content and none of the condition values.
            if (IsReference)
                return;
            // Example: a condition with only Enabled = false and PollingInterval = 60 assigned
            // writes Enabled as false and PollingInterval as 60. It skips the other eight values,
            // including the still-unflagged StaysTriggered, whose stored value is also false.
            if (WaitLimitSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "WaitLimit", WaitLimit);
            if (EnabledSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "Enabled", Enabled);
            if (NameSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "Name", Name);
            if (UserInterfaceExtensionIDSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "UserInterfaceExtensionID", UserInterfaceExtensionID);
            if (UserInterfaceExtensionDataSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "UserInterfaceExtensionData", UserInterfaceExtensionData);
            if (DescriptionOverrideSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "DescriptionOverride", DescriptionOverride);
            if (StaysTriggeredSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "StaysTriggered", StaysTriggered);
            if (PollingIntervalSet)
                XmlUtil.WriteValue(writer, TargetDTOVersion, "PollingInterval", PollingInterval);
            // Job and JobStep are written through WriteRelatedDTO with the shared context, after
            // all simple values. This matches the ReadRelatedDTO calls in TryReadXml.
            if (JobSet)
                WriteRelatedDTO(context, writer, "Job", Job);
            if (JobStepSet)
                WriteRelatedDTO(context, writer, "JobStep", JobStep);

        }
    }
}
