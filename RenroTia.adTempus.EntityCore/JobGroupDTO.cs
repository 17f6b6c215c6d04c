/*
 * Carries a job group's data as a transfer object that writes itself to XML and reads itself back
 * one element at a time. Every plain and related property has a backing field plus a public Set
 * flag. Setters raise the flag, and WriteXml emits only flagged members, so a value that was never
 * assigned is left out rather than written as its default. Reading goes through TryReadXml, which
 * tries the base class first, then the element names this class owns, then CustomReadXml for the
 * count fields, which have no Set flags. WriteXml follows the same order: base output, flagged
 * scalars, the parent group, the related collections, then the counts.
 */
using System;
using System.Xml;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using RenroTia.adTempus.Shared;

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// UniqueID, IsReference, TargetDTOVersion and the ReadRelated/WriteRelated helpers used below
    /// are not declared in this class. ClassKeyName and CID tie each instance to the JobGroup
    /// class.
    /// </summary>
    public class JobGroupDTO : ADTObjectDTO, IXmlSerializable
    {
        /// <summary>
        /// Kept public and parameterless because XmlSerializer, which handles IXmlSerializable
        /// types, has to construct the object before it can ask it to read itself.
        /// </summary>
        public JobGroupDTO() { }

        private string m_Name;

        /// <summary>
        /// Raised by the Name setter and by TryReadXml. WriteXml writes Name only while this is
        /// true, so an assigned null is still passed to XmlUtil.WriteValue, while a Name that was
        /// never assigned is left out.
        /// </summary>
        public bool NameSet;

        public string Name { get { return this.m_Name; } set { this.m_Name = value; this.NameSet = true; } }
        private string m_FullName;

        public bool FullNameSet;

        public string FullName { get { return this.m_FullName; } set { this.m_FullName = value; this.FullNameSet = true; } }
        private string m_NamespaceImports;

        public bool NamespaceImportsSet;

        public string NamespaceImports { get { return this.m_NamespaceImports; } set { this.m_NamespaceImports = value; this.NamespaceImportsSet = true; } }
        private string m_AssemblyReferences;

        public bool AssemblyReferencesSet;

        public string AssemblyReferences { get { return this.m_AssemblyReferences; } set { this.m_AssemblyReferences = value; this.AssemblyReferencesSet = true; } }
        private HoldType m_HoldType;

        /// <summary>
        /// Tells an explicit default apart from no value. If HoldType is assigned its default enum
        /// value, this flag is raised and the value is written. On a fresh object the flag stays
        /// false and no HoldType element is written.
        /// </summary>
        public bool HoldTypeSet;

        public HoldType HoldType { get { return this.m_HoldType; } set { this.m_HoldType = value; this.HoldTypeSet = true; } }
        private CycleIDType m_CycleIDType;

        public bool CycleIDTypeSet;

        public CycleIDType CycleIDType { get { return this.m_CycleIDType; } set { this.m_CycleIDType = value; this.CycleIDTypeSet = true; } }
        private string m_CycleID;

        public bool CycleIDSet;

        public string CycleID { get { return this.m_CycleID; } set { this.m_CycleID = value; this.CycleIDSet = true; } }
        private string m_CycleIDPrefix;

        public bool CycleIDPrefixSet;

        public string CycleIDPrefix { get { return this.m_CycleIDPrefix; } set { this.m_CycleIDPrefix = value; this.CycleIDPrefixSet = true; } }
        private string m_CycleIDFormat;

        public bool CycleIDFormatSet;

        public string CycleIDFormat { get { return this.m_CycleIDFormat; } set { this.m_CycleIDFormat = value; this.CycleIDFormatSet = true; } }
        private bool m_UseInheritedResponses;

        public bool UseInheritedResponsesSet;

        /// <summary>
        /// Controls whether responses for the parent of this job group also apply to objects in this job group.
        /// </summary>
        public bool UseInheritedResponses { get { return this.m_UseInheritedResponses; } set { this.m_UseInheritedResponses = value; this.UseInheritedResponsesSet = true; } }
        /// <summary>
        /// Stored and serialized only, like HoldType and AllowHoldTypeOverride. This class does not
        /// resolve any inheritance from ParentGroup.
        /// </summary>
        private bool m_InheritHoldType;

        public bool InheritHoldTypeSet;

        /// <summary>
        /// Determines whether the hold type for a job group gets inherited from its parent.
        /// </summary>
        public bool InheritHoldType { get { return this.m_InheritHoldType; } set { this.m_InheritHoldType = value; this.InheritHoldTypeSet = true; } }
        private bool m_AllowHoldTypeOverride;

        public bool AllowHoldTypeOverrideSet;

        public bool AllowHoldTypeOverride { get { return this.m_AllowHoldTypeOverride; } set { this.m_AllowHoldTypeOverride = value; this.AllowHoldTypeOverrideSet = true; } }
        /// <summary>
        /// Fixed key naming this DTO's class. CID below carries the matching ClassID.
        /// </summary>
        public override String ClassKeyName { get { return "JobGroup"; } }

        /// <summary>
        /// Marked IgnoreDataMember and XmlIgnore so that DataContract and XmlSerializer member
        /// serialization skip this computed value. It comes from the type and is never stored.
        /// </summary>
        [IgnoreDataMember, XmlIgnore]
        public override ClassID CID { get { return ClassID.JobGroup; } }

        /// <summary>
        /// Created on the first read of Jobs. The getter raises JobsSet when it creates the
        /// collection, so merely inspecting it (dto.Jobs.Count returns 0 on a new object) makes
        /// WriteXml emit an empty Jobs collection. Assigning null also raises the flag, and the
        /// next read replaces the null with a new empty collection.
        /// </summary>
        private DTOCollection<JobDTO> m_Jobs;

        public bool JobsSet;

        /// <summary>
        /// Jobs defined in this job group.
        /// </summary>
        public DTOCollection<JobDTO> Jobs { get { if (this.m_Jobs == null) { this.m_Jobs = new DTOCollection<JobDTO>(); this.JobsSet = true; } return this.m_Jobs; } set { this.m_Jobs = value; this.JobsSet = true; } }
        private DTOCollection<JobExecutionTaskTargetDTO> m_ReferencingJobExecutionTaskTargets;

        public bool ReferencingJobExecutionTaskTargetsSet;

        /// <summary>
        /// Uses the same lazy pattern as Jobs: the first get allocates an empty collection and
        /// marks it as set.
        /// </summary>
        public DTOCollection<JobExecutionTaskTargetDTO> ReferencingJobExecutionTaskTargets { get { if (this.m_ReferencingJobExecutionTaskTargets == null) { this.m_ReferencingJobExecutionTaskTargets = new DTOCollection<JobExecutionTaskTargetDTO>(); this.ReferencingJobExecutionTaskTargetsSet = true; } return this.m_ReferencingJobExecutionTaskTargets; } set { this.m_ReferencingJobExecutionTaskTargets = value; this.ReferencingJobExecutionTaskTargetsSet = true; } }
        private DTOCollection<JobGroupDTO> m_Groups;

        public bool GroupsSet;

        /// <summary>
        /// Child groups have this same type, so a tree of groups is written recursively through
        /// WriteRelatedCollection. A child whose ParentGroup points back to this group then meets
        /// the WrittenObjects check at the top of WriteXml.
        /// </summary>
        public DTOCollection<JobGroupDTO> Groups { get { if (this.m_Groups == null) { this.m_Groups = new DTOCollection<JobGroupDTO>(); this.GroupsSet = true; } return this.m_Groups; } set { this.m_Groups = value; this.GroupsSet = true; } }
        private DTOCollection<ExclusionPeriodDTO> m_ExclusionPeriods;

        public bool ExclusionPeriodsSet;

        /// <summary>
        /// Time periods during which jobs in this group should not run.
        /// </summary>
        public DTOCollection<ExclusionPeriodDTO> ExclusionPeriods { get { if (this.m_ExclusionPeriods == null) { this.m_ExclusionPeriods = new DTOCollection<ExclusionPeriodDTO>(); this.ExclusionPeriodsSet = true; } return this.m_ExclusionPeriods; } set { this.m_ExclusionPeriods = value; this.ExclusionPeriodsSet = true; } }
        private DTOCollection<ScriptLibraryDTO> m_ScriptLibraries;

        public bool ScriptLibrariesSet;

        /// <summary>
        /// Script libraries to be included with jobs in this job group.
        /// </summary>
        public DTOCollection<ScriptLibraryDTO> ScriptLibraries { get { if (this.m_ScriptLibraries == null) { this.m_ScriptLibraries = new DTOCollection<ScriptLibraryDTO>(); this.ScriptLibrariesSet = true; } return this.m_ScriptLibraries; } set { this.m_ScriptLibraries = value; this.ScriptLibrariesSet = true; } }
        private DTOCollection<ResponseDTO> m_Responses;

        public bool ResponsesSet;

        public DTOCollection<ResponseDTO> Responses { get { if (this.m_Responses == null) { this.m_Responses = new DTOCollection<ResponseDTO>(); this.ResponsesSet = true; } return this.m_Responses; } set { this.m_Responses = value; this.ResponsesSet = true; } }
        /// <summary>
        /// Unlike the collections, ParentGroup is not created on read. It stays null until
        /// assigned, and reading it leaves ParentGroupSet unchanged.
        /// </summary>
        private JobGroupDTO m_ParentGroup;

        public bool ParentGroupSet;

        /// <summary>
        /// Related job group that this job group is defined under.
        /// </summary>
        public JobGroupDTO ParentGroup { get { return this.m_ParentGroup; } set { this.m_ParentGroup = value; this.ParentGroupSet = true; } }
        private DTOCollection<JobVariableDTO> m_JobVariables;

        public bool JobVariablesSet;

        public DTOCollection<JobVariableDTO> JobVariables { get { if (this.m_JobVariables == null) { this.m_JobVariables = new DTOCollection<JobVariableDTO>(); this.JobVariablesSet = true; } return this.m_JobVariables; } set { this.m_JobVariables = value; this.JobVariablesSet = true; } }
        /// <summary>
        /// Handles the element the reader is positioned on and returns true when some layer
        /// consumed it. The base class gets the first chance, so an element name it knows never
        /// reaches this switch. Names known to neither layer go to CustomReadXml, and this class's
        /// version of it returns false for anything unrecognised. Matching is by LocalName only, so
        /// the order of elements in the input does not matter here.
        /// </summary>
        protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.TryReadXml(context, reader))
                return true;

            switch (reader.LocalName)
            {
                case "Name":
                {
                    // Writes the backing field and raises the flag directly, which has the same
                    // effect as the Name setter. The current value is passed to XmlUtil.ReadValue
                    // together with the reader.
                    this.m_Name = XmlUtil.ReadValue(reader, this.Name);
                    this.NameSet = true;
                    return true;
                }
                case "FullName":
                {
                    this.m_FullName = XmlUtil.ReadValue(reader, this.FullName);
                    this.FullNameSet = true;
                    return true;
                }
                case "NamespaceImports":
                {
                    this.m_NamespaceImports = XmlUtil.ReadValue(reader, this.NamespaceImports);
                    this.NamespaceImportsSet = true;
                    return true;
                }
                case "AssemblyReferences":
                {
                    this.m_AssemblyReferences = XmlUtil.ReadValue(reader, this.AssemblyReferences);
                    this.AssemblyReferencesSet = true;
                    return true;
                }
                case "HoldType":
                {
                    // HoldType and CycleIDType are enums and go through the generic ReadValue
                    // form.
                    this.m_HoldType = XmlUtil.ReadValue<HoldType>(reader, this.HoldType);
                    this.HoldTypeSet = true;
                    return true;
                }
                case "CycleIDType":
                {
                    this.m_CycleIDType = XmlUtil.ReadValue<CycleIDType>(reader, this.CycleIDType);
                    this.CycleIDTypeSet = true;
                    return true;
                }
                case "CycleID":
                {
                    this.m_CycleID = XmlUtil.ReadValue(reader, this.CycleID);
                    this.CycleIDSet = true;
                    return true;
                }
                case "CycleIDPrefix":
                {
                    this.m_CycleIDPrefix = XmlUtil.ReadValue(reader, this.CycleIDPrefix);
                    this.CycleIDPrefixSet = true;
                    return true;
                }
                case "CycleIDFormat":
                {
                    this.m_CycleIDFormat = XmlUtil.ReadValue(reader, this.CycleIDFormat);
                    this.CycleIDFormatSet = true;
                    return true;
                }
                case "UseInheritedResponses":
                {
                    this.m_UseInheritedResponses = XmlUtil.ReadValue(reader, this.UseInheritedResponses);
                    this.UseInheritedResponsesSet = true;
                    return true;
                }
                case "InheritHoldType":
                {
                    this.m_InheritHoldType = XmlUtil.ReadValue(reader, this.InheritHoldType);
                    this.InheritHoldTypeSet = true;
                    return true;
                }
                case "AllowHoldTypeOverride":
                {
                    this.m_AllowHoldTypeOverride = XmlUtil.ReadValue(reader, this.AllowHoldTypeOverride);
                    this.AllowHoldTypeOverrideSet = true;
                    return true;
                }
                case "ParentGroup":
                {
                    // The field and the Set flag are both out arguments, so ReadRelatedDTO decides
                    // whether ParentGroupSet ends up true. Any earlier value of either is
                    // overwritten.
                    ReadRelatedDTO(context, reader, "ParentGroup", out this.m_ParentGroup, out this.ParentGroupSet);
                    return true;
                }
                case "Jobs":
                {
                    // Replaces any collection already held, including one created by an earlier
                    // read of Jobs, because the field is passed as an out argument.
                    ReadRelatedCollection(context, reader, "Jobs", out this.m_Jobs, out this.JobsSet);
                    return true;
                }
                case "ReferencingJobExecutionTaskTargets":
                {
                    ReadRelatedCollection(context, reader, "ReferencingJobExecutionTaskTargets", out this.m_ReferencingJobExecutionTaskTargets, out this.ReferencingJobExecutionTaskTargetsSet);
                    return true;
                }
                case "Groups":
                {
                    ReadRelatedCollection(context, reader, "Groups", out this.m_Groups, out this.GroupsSet);
                    return true;
                }
                case "ExclusionPeriods":
                {
                    ReadRelatedCollection(context, reader, "ExclusionPeriods", out this.m_ExclusionPeriods, out this.ExclusionPeriodsSet);
                    return true;
                }
                case "ScriptLibraries":
                {
                    ReadRelatedCollection(context, reader, "ScriptLibraries", out this.m_ScriptLibraries, out this.ScriptLibrariesSet);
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
        /// Writes attributes and child elements without starting an element of its own, so the
        /// caller must already have opened this object's element.
        /// </summary>
        public override void WriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            // An object already recorded in context.WrittenObjects is written only as a ref
            // attribute holding its UniqueID. A group reached twice, such as a parent seen again
            // through a child's ParentGroup, is therefore not expanded a second time, and the
            // recursion ends there.
            if (context.WrittenObjects.Contains(this))
            {
                writer.WriteAttributeString("ref", this.UniqueID.ToString());
                return;
            }

            base.WriteXml(context, writer);
            // For a reference object, only the output from base.WriteXml is kept. No member of
            // this class is written.
            if (this.IsReference)
                return;

            // Each member is written only when its Set flag is true. Values go through
            // XmlUtil.WriteValue together with TargetDTOVersion.
            if (this.NameSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Name", this.Name);
            if (this.FullNameSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "FullName", this.FullName);
            if (this.NamespaceImportsSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "NamespaceImports", this.NamespaceImports);
            if (this.AssemblyReferencesSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AssemblyReferences", this.AssemblyReferences);
            if (this.HoldTypeSet)
                XmlUtil.WriteValue<HoldType>(writer, this.TargetDTOVersion, "HoldType", this.HoldType);
            if (this.CycleIDTypeSet)
                XmlUtil.WriteValue<CycleIDType>(writer, this.TargetDTOVersion, "CycleIDType", this.CycleIDType);
            if (this.CycleIDSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "CycleID", this.CycleID);
            if (this.CycleIDPrefixSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "CycleIDPrefix", this.CycleIDPrefix);
            if (this.CycleIDFormatSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "CycleIDFormat", this.CycleIDFormat);
            if (this.UseInheritedResponsesSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UseInheritedResponses", this.UseInheritedResponses);
            if (this.InheritHoldTypeSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "InheritHoldType", this.InheritHoldType);
            if (this.AllowHoldTypeOverrideSet)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AllowHoldTypeOverride", this.AllowHoldTypeOverride);
            // ParentGroup and the collections are written through the base helpers. These receive
            // the same context, so nested objects are written against the same WrittenObjects set.
            if (this.ParentGroupSet)
                WriteRelatedDTO(context, writer, "ParentGroup", this.ParentGroup);
            // this.Jobs is read only after JobsSet has been checked, so the lazy getter does not
            // create a collection here for an unset member. If the flag is true but the field is
            // null, the getter supplies an empty collection.
            if (this.JobsSet)
                WriteRelatedCollection(context, writer, "Jobs", this.Jobs);
            if (this.ReferencingJobExecutionTaskTargetsSet)
                WriteRelatedCollection(context, writer, "ReferencingJobExecutionTaskTargets", this.ReferencingJobExecutionTaskTargets);
            if (this.GroupsSet)
                WriteRelatedCollection(context, writer, "Groups", this.Groups);
            if (this.ExclusionPeriodsSet)
                WriteRelatedCollection(context, writer, "ExclusionPeriods", this.ExclusionPeriods);
            if (this.ScriptLibrariesSet)
                WriteRelatedCollection(context, writer, "ScriptLibraries", this.ScriptLibraries);
            if (this.ResponsesSet)
                WriteRelatedCollection(context, writer, "Responses", this.Responses);
            if (this.JobVariablesSet)
                WriteRelatedCollection(context, writer, "JobVariables", this.JobVariables);
            // The count fields have no Set flags and are written last, after every flagged member.
            CustomWriteXml(context, writer);
        }

        /// <summary>
        /// Reads the instance-count and count elements, which are kept in public fields without Set
        /// flags. The base class is tried first. Any other name returns false, and TryReadXml
        /// passes that result back to its caller.
        /// </summary>
        protected override bool CustomReadXml(DTOSerializationContext context, XmlReader reader)
        {
            if (base.CustomReadXml(context, reader))
                return true;

            switch(reader.LocalName)
            {
                case "JobInstanceCounts":
                {
                    // JobInstanceCounts.FromXml builds the value from the reader and replaces any
                    // earlier InstanceCounts.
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
        /// InstanceCounts is written only when it is non-null, and the visible counts only when
        /// they have a value. JobCount and GroupCount are plain ints and are always written, so a
        /// group with nothing loaded still writes JobCount 0 and GroupCount 0.
        /// </summary>
        protected override void CustomWriteXml(DTOSerializationContext context, XmlWriter writer)
        {
            base.CustomWriteXml(context, writer);
            if (this.InstanceCounts != null)
                this.InstanceCounts.ToXml(writer);
            XmlUtil.WriteValue(writer, this.TargetDTOVersion, "JobCount", this.JobCount);
            if (this.VisibleJobCount != null)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "VisibleJobCount", this.VisibleJobCount.Value);
            XmlUtil.WriteValue(writer, this.TargetDTOVersion, "GroupCount", this.GroupCount);
            if (this.VisibleGroupCount != null)
                XmlUtil.WriteValue(writer, this.TargetDTOVersion, "VisibleGroupCount", this.VisibleGroupCount.Value);
        }

        /// <summary>
        /// Filled only by CustomReadXml or by direct assignment. While it is null, no instance
        /// counts are written.
        /// </summary>
        public JobInstanceCounts InstanceCounts;
        /// <summary>
        /// Number of jobs in this group.
        /// </summary>
        public int JobCount;

        /// <summary>
        /// Number of visible jobs in the group.
        /// </summary>
        public Nullable<int> VisibleJobCount;

        /// <summary>
        /// Number of groups in this group.
        /// </summary>
        public int GroupCount;

        /// <summary>
        /// Number of visible job groups in the group.
        /// </summary>
        public Nullable<int> VisibleGroupCount;
    }
}
