/*
 * Carries a job queue's data as a transfer object that writes itself to XML and reads itself back,
 * using the same Set-flag scheme as JobGroupDTO. Each property setter raises a public flag, and
 * only flagged members are written, so an unassigned value is left out rather than written as a
 * default. Reading runs through TryReadXml, which tries the base class, then the queue's own
 * element names, then CustomReadXml for the count fields. Writing emits the base content, the
 * flagged scalars, the related collections, then the counts, each of which is nullable here and
 * written only when it holds a value.
 */
using System;
using System.Xml;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// Holds no single related object, only five related collections, so only ReadRelatedCollection
    /// and WriteRelatedCollection are used.
    /// </summary>
    public class JobQueueDTO : ADTObjectDTO, IXmlSerializable
    {
        /// <summary>
        /// Kept public and parameterless because XmlSerializer has to construct the object before
        /// asking it to read itself.
        /// </summary>
        public JobQueueDTO() { }

        private string m_Name;

        public bool NameSet;

        public string Name { get { return this.m_Name; } set { this.m_Name = value; this.NameSet = true; } }
        private int m_MaxConcurrentJobs;

        /// <summary>
        /// Tells an assigned 0 apart from no value. Setting MaxConcurrentJobs to 0 raises this flag
        /// and 0 is written, while a new object writes nothing for it.
        /// </summary>
        public bool MaxConcurrentJobsSet;

        public int MaxConcurrentJobs { get { return this.m_MaxConcurrentJobs; } set { this.m_MaxConcurrentJobs = value; this.MaxConcurrentJobsSet = true; } }
        /// <summary>
        /// JobAgentOptions is read and written through the generic ReadValue and WriteValue forms,
        /// as HoldType is.
        /// </summary>
        private JobAgentOptions m_AgentOptions;

        public bool AgentOptionsSet;

        public JobAgentOptions AgentOptions { get { return this.m_AgentOptions; } set { this.m_AgentOptions = value; this.AgentOptionsSet = true; } }
        private bool m_RunOnController;

        public bool RunOnControllerSet;

        public bool RunOnController { get { return this.m_RunOnController; } set { this.m_RunOnController = value; this.RunOnControllerSet = true; } }
        private int m_MaxDistributedConcurrentJobs;

        public bool MaxDistributedConcurrentJobsSet;

        public int MaxDistributedConcurrentJobs { get { return this.m_MaxDistributedConcurrentJobs; } set { this.m_MaxDistributedConcurrentJobs = value; this.MaxDistributedConcurrentJobsSet = true; } }
        private bool m_ResubmitQueuedOnRestart;

        public bool ResubmitQueuedOnRestartSet;

        public bool ResubmitQueuedOnRestart { get { return this.m_ResubmitQueuedOnRestart; } set { this.m_ResubmitQueuedOnRestart = value; this.ResubmitQueuedOnRestartSet = true; } }
        /// <summary>
        /// Stored and serialized only. This class neither interprets nor range-checks the value.
        /// </summary>
        private int m_Priority;

        public bool PrioritySet;

        public int Priority { get { return this.m_Priority; } set { this.m_Priority = value; this.PrioritySet = true; } }
        private HoldType m_HoldType;

        public bool HoldTypeSet;

        public HoldType HoldType { get { return this.m_HoldType; } set { this.m_HoldType = value; this.HoldTypeSet = true; } }
        private bool m_AllowHoldTypeOverride;

        public bool AllowHoldTypeOverrideSet;

        public bool AllowHoldTypeOverride { get { return this.m_AllowHoldTypeOverride; } set { this.m_AllowHoldTypeOverride = value; this.AllowHoldTypeOverrideSet = true; } }
        /// <summary>
        /// Fixed key naming this DTO's class. CID carries the matching ClassID.
        /// </summary>
        public override String ClassKeyName { get { return "JobQueue"; } }

        /// <summary>
        /// Excluded from DataContract and XmlSerializer member serialization, because it is derived
        /// from the type and never stored.
        /// </summary>
        [IgnoreDataMember, XmlIgnore]
        public override ClassID CID { get { return ClassID.JobQueue; } }

        /// <summary>
        /// Created on the first read of Jobs, and that read also raises JobsSet. Even checking
        /// dto.Jobs.Count on a new queue therefore causes an empty Jobs collection to be written.
        /// Assigning null raises the flag too, and the next read replaces the null with a new empty
        /// collection.
        /// </summary>
        private DTOCollection<JobDTO> m_Jobs;

        public bool JobsSet;

        public DTOCollection<JobDTO> Jobs { get { if (this.m_Jobs == null) { this.m_Jobs = new DTOCollection<JobDTO>(); this.JobsSet = true; } return this.m_Jobs; } set { this.m_Jobs = value; this.JobsSet = true; } }
        private DTOCollection<ExclusionPeriodDTO> m_ExclusionPeriods;

        public bool ExclusionPeriodsSet;

        /// <summary>
        /// Time periods during which jobs in this queue should not run.
        /// </summary>
        public DTOCollection<ExclusionPeriodDTO> ExclusionPeriods { get { if (this.m_ExclusionPeriods == null) { this.m_ExclusionPeriods = new DTOCollection<ExclusionPeriodDTO>(); this.ExclusionPeriodsSet = true; } return this.m_ExclusionPeriods; } set { this.m_ExclusionPeriods = value; this.ExclusionPeriodsSet = true; } }
        /// <summary>
        /// Holds QueueAgentJoinDTO entries rather than agents directly. It has the same lazy,
        /// flag-raising getter as the other collections.
        /// </summary>
        private DTOCollection<QueueAgentJoinDTO> m_Agents;

        public bool AgentsSet;

        /// <summary>
        /// Agents to use for executing jobs in this queue.
        /// </summary>
        public DTOCollection<QueueAgentJoinDTO> Agents { get { if (this.m_Agents == null) { this.m_Agents = new DTOCollection<QueueAgentJoinDTO>(); this.AgentsSet = true; } return this.m_Agents; } set { this.m_Agents = value; this.AgentsSet = true; } }
        private DTOCollection<ResponseDTO> m_Responses;

        public bool ResponsesSet;

        public DTOCollection<ResponseDTO> Responses { get { if (this.m_Responses == null) { this.m_Responses = new DTOCollection<ResponseDTO>(); this.ResponsesSet = true; } return this.m_Responses; } set { this.m_Responses = value; this.ResponsesSet = true; } }
        private DTOCollection<JobVariableDTO> m_JobVariables;

        public bool JobVariablesSet;

        public DTOCollection<JobVariableDTO> JobVariables { get { if (this.m_JobVariables == null) { this.m_JobVariables = new DTOCollection<JobVariableDTO>(); this.JobVariablesSet = true; } return this.m_JobVariables; } set { this.m_JobVariables = value; this.JobVariablesSet = true; } }
        /// <summary>
        /// The base class gets each element first, then this switch matches on LocalName alone, so
        /// element order in the input does not matter here. Names known to neither layer go to
        /// CustomReadXml, whose version in this class returns false for anything unrecognised.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
                return true;

            switch (reader.LocalName)
            {
                case "Name":
                {
                    // Assigns the backing field and raises the flag directly, which has the same
                    // effect as the setter.
                    this.m_Name = XmlUtil.ReadValue(reader, this.Name);
                    this.NameSet = true;
                    return true;
                }
                case "MaxConcurrentJobs":
                {
                    this.m_MaxConcurrentJobs = XmlUtil.ReadValue(reader, this.MaxConcurrentJobs);
                    this.MaxConcurrentJobsSet = true;
                    return true;
                }
                case "AgentOptions":
                {
                    this.m_AgentOptions = XmlUtil.ReadValue<JobAgentOptions>(reader, this.AgentOptions);
                    this.AgentOptionsSet = true;
                    return true;
                }
                case "RunOnController":
                {
                    this.m_RunOnController = XmlUtil.ReadValue(reader, this.RunOnController);
                    this.RunOnControllerSet = true;
                    return true;
                }
                case "MaxDistributedConcurrentJobs":
                {
                    this.m_MaxDistributedConcurrentJobs = XmlUtil.ReadValue(reader, this.MaxDistributedConcurrentJobs);
                    this.MaxDistributedConcurrentJobsSet = true;
                    return true;
                }
                case "ResubmitQueuedOnRestart":
                {
                    this.m_ResubmitQueuedOnRestart = XmlUtil.ReadValue(reader, this.ResubmitQueuedOnRestart);
                    this.ResubmitQueuedOnRestartSet = true;
                    return true;
                }
                case "Priority":
                {
                    this.m_Priority = XmlUtil.ReadValue(reader, this.Priority);
                    this.PrioritySet = true;
                    return true;
                }
                case "HoldType":
                {
                    this.m_HoldType = XmlUtil.ReadValue<HoldType>(reader, this.HoldType);
                    this.HoldTypeSet = true;
                    return true;
                }
                case "AllowHoldTypeOverride":
                {
                    this.m_AllowHoldTypeOverride = XmlUtil.ReadValue(reader, this.AllowHoldTypeOverride);
                    this.AllowHoldTypeOverrideSet = true;
                    return true;
                }
                case "Jobs":
                {
                    // The field and the flag are out arguments, so ReadRelatedCollection sets both
                    // and replaces any collection already held.
                    ReadRelatedCollection(context, reader, "Jobs", out this.m_Jobs, out this.JobsSet);
                    return true;
                }
                case "ExclusionPeriods":
                {
                    ReadRelatedCollection(context, reader, "ExclusionPeriods", out this.m_ExclusionPeriods, out this.ExclusionPeriodsSet);
                    return true;
                }
                case "Agents":
                {
                    ReadRelatedCollection(context, reader, "Agents", out this.m_Agents, out this.AgentsSet);
                    return true;
                }
                case "Responses":
                {
                    ReadRelatedCollection(context, reader, "Responses", out this.m_Responses, out this.ResponsesSet);
                    return true;
                }
                case "JobVariables":
                {
                    ReadRelatedCollection(context, reader, "JobVariables", out this.m_JobVariables, out this.JobVariablesSet);
                    return true;
                }
                default:
                    // Calls the virtual CustomReadXml, so an override in a derived class is
                    // reached as well.
                    return CustomReadXml(context, reader);
            }
        }

        /// <summary>
        /// Writes attributes and child elements into an element the caller has already opened, in
        /// this order: reference check, base output, flagged scalars, collections, counts.
        /// </summary>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // An object already in context.WrittenObjects is written only as a ref attribute
            // holding its UniqueID, so a queue reached a second time is not expanded again.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);
            // For a reference object, only what base.WriteXml produced is kept.
            if (this.IsReference)
                return;

            if (this.NameSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Name", this.Name);
            if (this.MaxConcurrentJobsSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MaxConcurrentJobs", this.MaxConcurrentJobs);
            if (this.AgentOptionsSet)
                XmlUtil.WriteValue<JobAgentOptions>(writer, this.TargetDTOVersion, "AgentOptions", this.AgentOptions);
            if (this.RunOnControllerSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RunOnController", this.RunOnController);
            if (this.MaxDistributedConcurrentJobsSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "MaxDistributedConcurrentJobs", this.MaxDistributedConcurrentJobs);
            if (this.ResubmitQueuedOnRestartSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ResubmitQueuedOnRestart", this.ResubmitQueuedOnRestart);
            if (this.PrioritySet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Priority", this.Priority);
            if (this.HoldTypeSet)
                XmlUtil.WriteValue<HoldType>(writer, this.TargetDTOVersion, "HoldType", this.HoldType);
            if (this.AllowHoldTypeOverrideSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AllowHoldTypeOverride", this.AllowHoldTypeOverride);
            // Each collection getter is called only after its flag has been checked, so writing
            // does not create collections for unset members.
            if (this.JobsSet)
                WriteRelatedCollection(context, writer, "Jobs", this.Jobs);
            if (this.ExclusionPeriodsSet)
                WriteRelatedCollection(context, writer, "ExclusionPeriods", this.ExclusionPeriods);
            if (this.AgentsSet)
                WriteRelatedCollection(context, writer, "Agents", this.Agents);
            if (this.ResponsesSet)
                WriteRelatedCollection(context, writer, "Responses", this.Responses);
            if (this.JobVariablesSet)
                WriteRelatedCollection(context, writer, "JobVariables", this.JobVariables);
            // The counts have no Set flags and are written last.
            CustomWriteXml(context, writer);
        }

        /// <summary>
        /// Reads the instance-count and count elements into public fields without Set flags. The
        /// base class is tried first, and any other name returns false.
        /// </summary>
        protected override bool CustomReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.CustomReadXml(context, reader))
                return true;

            switch(reader.LocalName)
            {
                case "JobInstanceCounts":
                {
                    // FromXml builds a new value from the reader and replaces any earlier
                    // InstanceCounts.
                    this.InstanceCounts = JobInstanceCounts.FromXml(reader);
                    return true;
                }
                case "JobCount":
                {
                    this.JobCount = XmlUtil.ReadValue(reader, this.JobCount);
                    return true;
                }
                case "VisibleJobCount":
                {
                    this.VisibleJobCount = XmlUtil.ReadValue(reader, this.VisibleJobCount);
                    return true;
                }
                case "GroupCount":
                {
                    this.GroupCount = XmlUtil.ReadValue(reader, this.GroupCount);
                    return true;
                }
                case "VisibleGroupCount":
                {
                    this.VisibleGroupCount = XmlUtil.ReadValue(reader, this.VisibleGroupCount);
                    return true;
                }
                default:
                    return false;
            }
        }

        /// <summary>
        /// Every count here is Nullable&lt;int&gt; and is written only when it has a value, and
        /// InstanceCounts only when it is non-null. A queue whose counts were never read or
        /// assigned therefore writes none of them.
        /// </summary>
        protected override void CustomWriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            base.CustomWriteXml(context, writer);
            if (this.InstanceCounts != null)
                this.InstanceCounts.ToXml(writer);
            // Once the null check passes, JobCount is written through .Value, so a count of 0 is
            // still written.
            if (this.JobCount != null)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "JobCount", this.JobCount.Value);
            if (this.VisibleJobCount != null)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "VisibleJobCount", this.VisibleJobCount.Value);
            if (this.GroupCount != null)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "GroupCount", this.GroupCount.Value);
            if (this.VisibleGroupCount != null)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "VisibleGroupCount", this.VisibleGroupCount.Value);
        }

        /// <summary>
        /// Filled only by CustomReadXml or by direct assignment. While it is null, no instance
        /// counts are written.
        /// </summary>
        public JobInstanceCounts InstanceCounts;
        /// <summary>
        /// Number of jobs in the queue.
        /// </summary>
        public Nullable<int> JobCount;

        /// <summary>
        /// Stays null until it is read from XML or assigned, and while it is null it is left out of
        /// the output.
        /// </summary>
        public Nullable<int> VisibleJobCount;

        /// <summary>
        /// Read and written under the same element name that job groups use. Nothing in this class
        /// fills it except CustomReadXml.
        /// </summary>
        public Nullable<int> GroupCount;

        public Nullable<int> VisibleGroupCount;
    }
}
