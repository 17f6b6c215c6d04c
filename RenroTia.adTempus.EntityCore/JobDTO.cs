/*
 * Carries a job's settings, its single related objects and its child collections between layers,
 * and reads and writes them as XML. Every member has a public bool flag that records whether it
 * was assigned. Property setters raise that flag, and so does reading from XML. WriteXml emits
 * only flagged members, so a partly filled object serializes only what was given. TryReadXml lets
 * the base class claim an element first, then matches the element's local name, then falls back to
 * CustomReadXml. WriteXml writes base content, then scalar values, then related objects, then
 * collections, then custom content.
 */
using RenroTia.adTempus.Shared;
using System;
using System.Xml.Serialization;
using System.Xml;
using System.Runtime.Serialization;

namespace RenroTia.adTempus.EntityCore
{
  /// <summary>
  /// Each member is a private backing field, a public property and a public "Set" flag. The flag
  /// alone decides whether WriteXml emits the member, not whether the value differs from its
  /// default. Setting Priority to 0 still writes a Priority element with 0. Never touching Priority
  /// writes nothing for it.
  /// </summary>
  public class JobDTO : ADTObjectDTO, IXmlSerializable
  {
    /// <summary>
    /// Assign through the Name property or through TryReadXml so that NameSet follows. Code that
    /// writes m_Name directly leaves the flag as it was, and the new value is then not written.
    /// </summary>
    private string m_Name;
    /// <summary>A user-defined label for this Job</summary>
    public string Name
    {
      get { return m_Name; }
      set
      {
        m_Name = value;
        NameSet = true;
      }
    }
    /// <summary>
    /// This is a public field, so callers can reset it to false to drop Name from WriteXml output
    /// while keeping the value in memory. Every other "Set" flag in this class works the same way.
    /// </summary>
    public bool NameSet = false;
    /// <summary>
    /// Holds 0 until assigned, because an int field starts at zero. HistoryRetentionLimitSet
    /// separates an explicit 0 from an unset value.
    /// </summary>
    private int m_HistoryRetentionLimit;
    /// <summary>How many records will be kept in execution history for this job</summary>
    public int HistoryRetentionLimit
    {
      get { return m_HistoryRetentionLimit; }
      set
      {
        m_HistoryRetentionLimit = value;
        HistoryRetentionLimitSet = true;
      }
    }
    public bool HistoryRetentionLimitSet = false;
    /// <summary>
    /// Enum-typed members such as this one are read with an explicit type argument to
    /// XmlUtil.ReadValue. Int, bool and string members let the type be inferred from the second
    /// argument.
    /// </summary>
    private HistoryRetentionOptions m_HistoryRetentionOptions;
    public HistoryRetentionOptions HistoryRetentionOptions
    {
      get { return m_HistoryRetentionOptions; }
      set
      {
        m_HistoryRetentionOptions = value;
        HistoryRetentionOptionsSet = true;
      }
    }
    public bool HistoryRetentionOptionsSet = false;
    /// <summary>
    /// LogRetention follows the same assign-and-flag pattern as the members above. Its value is
    /// passed to XmlUtil.WriteValue unchanged.
    /// </summary>
    private int m_LogRetention;
    public int LogRetention
    {
      get { return m_LogRetention; }
      set
      {
        m_LogRetention = value;
        LogRetentionSet = true;
      }
    }
    public bool LogRetentionSet = false;

    /// <summary>
    /// ResourceWaitLimit has no range check here, so negative values are stored and written as
    /// given.
    /// </summary>
    private int m_ResourceWaitLimit;
    public int ResourceWaitLimit
    {
      get { return m_ResourceWaitLimit; }
      set
      {
        m_ResourceWaitLimit = value;
        ResourceWaitLimitSet = true;
      }
    }
    public bool ResourceWaitLimitSet = false;

    private RestartOptions m_RestartOptions;
    /// <summary>How to handle job restarts</summary>
    public RestartOptions RestartOptions
    {
      get { return m_RestartOptions; }
      set
      {
        m_RestartOptions = value;
        RestartOptionsSet = true;
      }
    }
    public bool RestartOptionsSet = false;


    /// <summary>
    /// This field has no access modifier, which makes it private by default, the same as the other
    /// backing fields.
    /// </summary>
    int m_WaitStartLimit;
    public int WaitStartLimit
    {
      get { return m_WaitStartLimit; }
      set
      {
        m_WaitStartLimit = value;
        WaitStartLimitSet = true;
      }
    }
    public bool WaitStartLimitSet = false;

    private AlreadyRunningBehavior m_AlreadyRunningBehavior;
    public AlreadyRunningBehavior AlreadyRunningBehavior
    {
      get { return m_AlreadyRunningBehavior; }
      set
      {
        m_AlreadyRunningBehavior = value;
        AlreadyRunningBehaviorSet = true;
      }
    }
    public bool AlreadyRunningBehaviorSet = false;

    private ResourceFailureAction m_ResourceFailureAction;
    public ResourceFailureAction ResourceFailureAction
    {
      get { return m_ResourceFailureAction; }
      set
      {
        m_ResourceFailureAction = value;
        ResourceFailureActionSet = true;
      }
    }
    public bool ResourceFailureActionSet = false;

    /// <summary>
    /// This property is declared before its backing field at the end of the group, which makes no
    /// difference in C#.
    /// </summary>
    public ConditionRule ConditionRule
    {
      get { return m_ConditionRule; }
      set
      {
        m_ConditionRule = value;
        ConditionRuleSet = true;
      }
    }
    /// <summary>
    /// No initializer is needed, because a bool field starts false. The result is the same as the
    /// explicit "= false" on other flags.
    /// </summary>
    public bool ConditionRuleSet;
    private ConditionRule m_ConditionRule;

    public ConditionFailureOptions ConditionFailureAction
    {
      get { return m_ConditionFailureAction; }
      set
      {
        m_ConditionFailureAction = value;
        ConditionFailureActionSet = true;
      }
    }
    public bool ConditionFailureActionSet;
    private ConditionFailureOptions m_ConditionFailureAction;

    /// <summary>How to sequence Job Steps within a Job</summary>
    public StepExecutionSequence StepExecutionRule
    {
      get { return m_StepExecutionRule; }
      set
      {
        m_StepExecutionRule = value;
        StepExecutionRuleSet = true;
      }
    }
    public bool StepExecutionRuleSet;
    private StepExecutionSequence m_StepExecutionRule;

    /// <summary>
    /// AgentType is a plain int rather than an enum, so any integer is accepted and written.
    /// </summary>
    public int AgentType
    {
      get { return m_AgentType; }
      set
      {
        m_AgentType = value;
        AgentTypeSet = true;
      }
    }
    public bool AgentTypeSet;
    private int m_AgentType;

    /// <summary>
    /// Priority accepts any int. Setting it marks PrioritySet even when the value is unchanged.
    /// </summary>
    private int m_Priority;
    public int Priority
    {
      get
      {
        return m_Priority;
      }
      set
      {
        m_Priority = value;
        PrioritySet = true;
      }
    }
    public bool PrioritySet;
    private bool m_RunElevated;
    public bool RunElevated
    {
      get
      {
        return m_RunElevated;
      }
      set
      {
        m_RunElevated = value;
        RunElevatedSet = true;
      }
    }
    public bool RunElevatedSet = false;
    /// <summary>
    /// String members accept null. Assigning null still sets the flag, so WriteXml passes a null
    /// value to XmlUtil.WriteValue.
    /// </summary>
    private string m_NamespaceImports;
    public string NamespaceImports
    {
      get
      {
        return m_NamespaceImports;
      }
      set
      {
        m_NamespaceImports = value;
        NamespaceImportsSet = true;
      }
    }

    public bool NamespaceImportsSet = false;

    private string m_AssemblyReferences;
    public string AssemblyReferences
    {
      get
      {
        return m_AssemblyReferences;
      }
      set
      {
        m_AssemblyReferences = value;
        AssemblyReferencesSet = true;
      }
    }
    public bool AssemblyReferencesSet = false;
    private string m_UserInterfaceExtensionID;
    public string UserInterfaceExtensionID
    {
      get
      {
        return m_UserInterfaceExtensionID;
      }
      set
      {
        m_UserInterfaceExtensionID = value;
        UserInterfaceExtensionIDSet = true;
      }
    }
    public bool UserInterfaceExtensionIDSet = false;
    private string m_UserInterfaceExtensionData;
    public string UserInterfaceExtensionData
    {
      get
      {
        return m_UserInterfaceExtensionData;
      }
      set
      {
        m_UserInterfaceExtensionData = value;
        UserInterfaceExtensionDataSet = true;
      }
    }
    public bool UserInterfaceExtensionDataSet = false;
    private string m_TagList;
    public string TagList
    {
      get
      {
        return m_TagList;
      }
      set
      {
        m_TagList = value;
        TagListSet = true;
      }
    }
    public bool TagListSet = false;
    private string m_APITagList;
    public string APITagList
    {
      get
      {
        return m_APITagList;
      }
      set
      {
        m_APITagList = value;
        APITagListSet = true;
      }
    }
    public bool APITagListSet = false;
    private string m_APIExtensionData;
    public string APIExtensionData
    {
      get
      {
        return m_APIExtensionData;
      }
      set
      {
        m_APIExtensionData = value;
        APIExtensionDataSet = true;
      }
    }
    public bool APIExtensionDataSet = false;
    private string m_DescriptionOverride;
    public string DescriptionOverride
    {
      get
      {
        return m_DescriptionOverride;
      }
      set
      {
        m_DescriptionOverride = value;
        DescriptionOverrideSet = true;
      }
    }
    public bool DescriptionOverrideSet = false;
    private UserInteractionMode m_UserInteractionMode;
    public UserInteractionMode UserInteractionMode
    {
      get
      {
        return m_UserInteractionMode;
      }
      set
      {
        m_UserInteractionMode = value;
        UserInteractionModeSet = true;
      }
    }
    public bool UserInteractionModeSet = false;
    private HoldType m_HoldType;
    public HoldType HoldType
    {
      get
      {
        return m_HoldType;
      }
      set
      {
        m_HoldType = value;
        HoldTypeSet = true;
      }
    }
    public bool HoldTypeSet = false;
    /// <summary>
    /// UpdateCycleID is a bool, so false alone can't show that it was never set. UpdateCycleIDSet
    /// makes that distinction.
    /// </summary>
    private bool m_UpdateCycleID;
    public bool UpdateCycleID
    {
      get
      {
        return m_UpdateCycleID;
      }
      set
      {
        m_UpdateCycleID = value;
        UpdateCycleIDSet = true;
      }
    }
    public bool UpdateCycleIDSet = false;
    private bool m_UseInheritedResponses;
    public bool UseInheritedResponses
    {
      get
      {
        return m_UseInheritedResponses;
      }
      set
      {
        m_UseInheritedResponses = value;
        UseInheritedResponsesSet = true;
      }
    }
    public bool UseInheritedResponsesSet = false;
    private bool m_InheritHoldType;
    public bool InheritHoldType
    {
      get
      {
        return m_InheritHoldType;
      }
      set
      {
        m_InheritHoldType = value;
        InheritHoldTypeSet = true;
      }
    }
    public bool InheritHoldTypeSet = false;
    /// <summary>
    /// Only the base constructor runs. All flags start false, so a new instance writes nothing
    /// beyond what the base class writes until members are assigned.
    /// </summary>
    public JobDTO()
      :
      base()
    {
    }
    /// <summary>
    /// Returns the fixed key "Job" for this class in place of the base member.
    /// </summary>
    public override String ClassKeyName
    {
      get
      {
        return "Job";
      }
    }
    /// <summary>
    /// The attributes keep this computed value out of data-contract and XmlSerializer output. It
    /// always returns ClassID.Job.
    /// </summary>
    [IgnoreDataMember, XmlIgnore]
    public override ClassID CID
    {
      get
      {
        return ClassID.Job;
      }
    }

    /// <summary>
    /// The collection properties below create their collection on first read rather than in the
    /// constructor.
    /// </summary>
    private DTOCollection<ConditionDTO> m_Conditions;
    /// <summary>Reference to the child conditions records for this job</summary>
    public DTOCollection<ConditionDTO> Conditions
    {
      // Reading Conditions on a fresh object creates an empty collection and sets ConditionsSet. A
      // plain read such as Conditions.Count therefore makes WriteXml pass this empty collection to
      // WriteRelatedCollection. WriteXml itself reads the property only after checking the flag,
      // so it never triggers the creation.
      get
      {
        if (m_Conditions == null)
        {
          m_Conditions = new DTOCollection<ConditionDTO>();
          ConditionsSet = true;
        }
        return m_Conditions;
      }
      // Null is accepted here and sets the flag. The next get then replaces the null with a new
      // empty collection. After Conditions = null, WriteXml hands WriteRelatedCollection an empty
      // collection, not null.
      set
      {
        m_Conditions = value;
        ConditionsSet = true;
      }
    }
    public bool ConditionsSet = false;
    private DTOCollection<JobAgentJoinDTO> m_RemoteAgents;
    /// <summary>
    /// Same lazy-create-and-flag behaviour as Conditions.
    /// </summary>
    public DTOCollection<JobAgentJoinDTO> RemoteAgents
    {
      get
      {
        if (m_RemoteAgents == null)
        {
          m_RemoteAgents = new DTOCollection<JobAgentJoinDTO>();
          RemoteAgentsSet = true;
        }
        return m_RemoteAgents;
      }
      set
      {
        m_RemoteAgents = value;
        RemoteAgentsSet = true;
      }
    }
    public bool RemoteAgentsSet = false;
    private DTOCollection<ScriptLibraryDTO> m_ScriptLibraries;
    public DTOCollection<ScriptLibraryDTO> ScriptLibraries
    {
      get
      {
        if (m_ScriptLibraries == null)
        {
          m_ScriptLibraries = new DTOCollection<ScriptLibraryDTO>();
          ScriptLibrariesSet = true;
        }
        return m_ScriptLibraries;
      }
      set
      {
        m_ScriptLibraries = value;
        ScriptLibrariesSet = true;
      }
    }
    public bool ScriptLibrariesSet = false;
    private DTOCollection<JobStepDTO> m_Steps;
    /// <summary>Steps that make up the work of the job</summary>
    public DTOCollection<JobStepDTO> Steps
    {
      get
      {
        if (m_Steps == null)
        {
          m_Steps = new DTOCollection<JobStepDTO>();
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
    public bool StepsSet = false;
    private DTOCollection<ResourceDTO> m_Resources;
    public DTOCollection<ResourceDTO> Resources
    {
      get
      {
        if (m_Resources == null)
        {
          m_Resources = new DTOCollection<ResourceDTO>();
          ResourcesSet = true;
        }
        return m_Resources;
      }
      set
      {
        m_Resources = value;
        ResourcesSet = true;
      }
    }
    public bool ResourcesSet = false;
    private DTOCollection<ResponseDTO> m_Responses;
    public DTOCollection<ResponseDTO> Responses
    {
      get
      {
        if (m_Responses == null)
        {
          m_Responses = new DTOCollection<ResponseDTO>();
          ResponsesSet = true;
        }
        return m_Responses;
      }
      set
      {
        m_Responses = value;
        ResponsesSet = true;
      }
    }
    public bool ResponsesSet = false;
    private DTOCollection<TriggerDTO> m_Triggers;
    public DTOCollection<TriggerDTO> Triggers
    {
      get
      {
        if (m_Triggers == null)
        {
          m_Triggers = new DTOCollection<TriggerDTO>();
          TriggersSet = true;
        }
        return m_Triggers;
      }
      set
      {
        m_Triggers = value;
        TriggersSet = true;
      }
    }
    public bool TriggersSet = false;
    /// <summary>
    /// Unlike the collections, single related objects are never created on read. The getter returns
    /// null until something is assigned. Assigning null still sets CredentialsSet, so
    /// WriteRelatedDTO receives null.
    /// </summary>
    private CredentialProfileDTO m_Credentials;
    /// <summary>Optional credential profile to use when running this job</summary>
    public CredentialProfileDTO Credentials
    {
      get
      {
        return m_Credentials;
      }
      set
      {
        m_Credentials = value;
        CredentialsSet = true;
      }
    }
    public bool CredentialsSet = false;
    /// <summary>
    /// Group follows the same rule as Credentials: no lazy creation, and null is accepted and
    /// flagged.
    /// </summary>
    private JobGroupDTO m_Group;
    /// <summary>Optional group this job belongs to</summary>
    public JobGroupDTO Group
    {
      get
      {
        return m_Group;
      }
      set
      {
        m_Group = value;
        GroupSet = true;
      }
    }
    public bool GroupSet = false;
    private JobQueueDTO m_JobQueue;
    public JobQueueDTO JobQueue
    {
      get
      {
        return m_JobQueue;
      }
      set
      {
        m_JobQueue = value;
        JobQueueSet = true;
      }
    }
    public bool JobQueueSet = false;
    private ScriptDTO m_ConditionScript;
    public ScriptDTO ConditionScript
    {
      get
      {
        return m_ConditionScript;
      }
      set
      {
        m_ConditionScript = value;
        ConditionScriptSet = true;
      }
    }
    public bool ConditionScriptSet = false;
    /// <summary>
    /// JobStatus is written with the related objects, after all scalar members.
    /// </summary>
    private JobStatusDTO m_JobStatus;
    public JobStatusDTO JobStatus
    {
      get
      {
        return m_JobStatus;
      }
      set
      {
        m_JobStatus = value;
        JobStatusSet = true;
      }
    }
    public bool JobStatusSet = false;
    /// <summary>
    /// Same lazy-create-and-flag behaviour as the other collections.
    /// </summary>
    private DTOCollection<JobVariableDTO> m_JobVariables;
    /// <summary>The list of variables for this job</summary>
    public DTOCollection<JobVariableDTO> JobVariables
    {
      get
      {
        if (m_JobVariables == null)
        {
          m_JobVariables = new DTOCollection<JobVariableDTO>();
          JobVariablesSet = true;
        }
        return m_JobVariables;
      }
      set
      {
        m_JobVariables = value;
        JobVariablesSet = true;
      }
    }
    public bool JobVariablesSet = false;

    /// <summary>
    /// Returns true when the current element was consumed. The base class is asked first, so an
    /// element name the base recognises never reaches the cases below. The switch matches on
    /// LocalName, so the order of elements in the input does not matter.
    /// </summary>
    protected override bool TryReadXml(DTOSerializationContext context, XmlReader reader)
    {
      if (base.TryReadXml(context, reader) == true)
        return true;

      // Each scalar case passes the property's current value to XmlUtil.ReadValue as its second
      // argument. It stores the result in the backing field and sets the flag itself, which
      // matches what the property setter would do.
      switch (reader.LocalName)
      {
        case "Name":
          // The backing field is written directly and NameSet is raised on the next line, so the
          // outcome is the same as assigning Name.
          m_Name = XmlUtil.ReadValue(reader, this.Name);
          NameSet = true;
          return true;
        case "HistoryRetentionLimit":
          m_HistoryRetentionLimit = XmlUtil.ReadValue(reader, this.HistoryRetentionLimit);
          HistoryRetentionLimitSet = true;
          return true;
        case "HistoryRetentionOptions":
          // The explicit type argument picks the enum overload or instantiation for
          // HistoryRetentionOptions.
          m_HistoryRetentionOptions = XmlUtil.ReadValue<HistoryRetentionOptions>(reader, this.HistoryRetentionOptions);
          HistoryRetentionOptionsSet = true;
          return true;
        case "LogRetention":
          m_LogRetention = XmlUtil.ReadValue(reader, this.LogRetention);
          LogRetentionSet = true;
          return true;
        case "ResourceWaitLimit":
          m_ResourceWaitLimit = XmlUtil.ReadValue(reader, this.ResourceWaitLimit);
          ResourceWaitLimitSet = true;
          return true;
        case "RestartOptions":
          m_RestartOptions = XmlUtil.ReadValue<RestartOptions>(reader, this.RestartOptions);
          RestartOptionsSet = true;
          return true;
        case "WaitStartLimit":
          m_WaitStartLimit = XmlUtil.ReadValue(reader, this.WaitStartLimit);
          WaitStartLimitSet = true;
          return true;
        case "AlreadyRunningBehavior":
          m_AlreadyRunningBehavior = XmlUtil.ReadValue<AlreadyRunningBehavior>(reader, this.AlreadyRunningBehavior);
          AlreadyRunningBehaviorSet = true;
          return true;
        case "ResourceFailureAction":
          m_ResourceFailureAction = XmlUtil.ReadValue<ResourceFailureAction>(reader, this.ResourceFailureAction);
          ResourceFailureActionSet = true;
          return true;
        // ConditionRule and ConditionFailureAction are read like the other enum members. Their
        // values are only stored here and not checked against each other.
        case "ConditionRule":
          m_ConditionRule = XmlUtil.ReadValue<ConditionRule>(reader, this.ConditionRule);
          ConditionRuleSet = true;
          return true;
        case "ConditionFailureAction":
          m_ConditionFailureAction = XmlUtil.ReadValue<ConditionFailureOptions>(reader, this.ConditionFailureAction);
          ConditionFailureActionSet = true;
          return true;
        case "StepExecutionRule":
          m_StepExecutionRule = XmlUtil.ReadValue<StepExecutionSequence>(reader, this.StepExecutionRule);
          StepExecutionRuleSet = true;
          return true;
        case "AgentType":
          m_AgentType = XmlUtil.ReadValue(reader, this.AgentType);
          AgentTypeSet = true;
          return true;
        case "Priority":
          m_Priority = XmlUtil.ReadValue(reader, this.Priority);
          PrioritySet = true;
          return true;
        case "RunElevated":
          m_RunElevated = XmlUtil.ReadValue(reader, this.RunElevated);
          RunElevatedSet = true;
          return true;
        case "NamespaceImports":
          m_NamespaceImports = XmlUtil.ReadValue(reader, this.NamespaceImports);
          NamespaceImportsSet = true;
          return true;
        case "AssemblyReferences":
          m_AssemblyReferences = XmlUtil.ReadValue(reader, this.AssemblyReferences);
          AssemblyReferencesSet = true;
          return true;
        case "UserInterfaceExtensionID":
          m_UserInterfaceExtensionID = XmlUtil.ReadValue(reader, this.UserInterfaceExtensionID);
          UserInterfaceExtensionIDSet = true;
          return true;
        case "UserInterfaceExtensionData":
          m_UserInterfaceExtensionData = XmlUtil.ReadValue(reader, this.UserInterfaceExtensionData);
          UserInterfaceExtensionDataSet = true;
          return true;
        case "TagList":
          m_TagList = XmlUtil.ReadValue(reader, this.TagList);
          TagListSet = true;
          return true;
        case "APITagList":
          m_APITagList = XmlUtil.ReadValue(reader, this.APITagList);
          APITagListSet = true;
          return true;
        case "APIExtensionData":
          m_APIExtensionData = XmlUtil.ReadValue(reader, this.APIExtensionData);
          APIExtensionDataSet = true;
          return true;
        case "DescriptionOverride":
          m_DescriptionOverride = XmlUtil.ReadValue(reader, this.DescriptionOverride);
          DescriptionOverrideSet = true;
          return true;
        case "UserInteractionMode":
          m_UserInteractionMode = XmlUtil.ReadValue<UserInteractionMode>(reader, this.UserInteractionMode);
          UserInteractionModeSet = true;
          return true;
        case "HoldType":
          m_HoldType = XmlUtil.ReadValue<HoldType>(reader, this.HoldType);
          HoldTypeSet = true;
          return true;
        case "UpdateCycleID":
          m_UpdateCycleID = XmlUtil.ReadValue(reader, this.UpdateCycleID);
          UpdateCycleIDSet = true;
          return true;
        case "UseInheritedResponses":
          m_UseInheritedResponses = XmlUtil.ReadValue(reader, this.UseInheritedResponses);
          UseInheritedResponsesSet = true;
          return true;
        case "InheritHoldType":
          m_InheritHoldType = XmlUtil.ReadValue(reader, this.InheritHoldType);
          InheritHoldTypeSet = true;
          return true;

        // Related objects are read by ReadRelatedDTO, which gets both the backing field and the
        // flag as out parameters. It must assign both, so the flag ends up as that helper sets it
        // rather than being forced to true here.
        case "JobStatus":
          this.ReadRelatedDTO<JobStatusDTO>(context, reader, "JobStatus", out m_JobStatus, out JobStatusSet);
          return true;
        case "Credentials":
          this.ReadRelatedDTO<CredentialProfileDTO>(context, reader, "Credentials", out m_Credentials, out CredentialsSet);
          return true;
        case "Group":
          this.ReadRelatedDTO<JobGroupDTO>(context, reader, "Group", out m_Group, out GroupSet);
          return true;
        case "JobQueue":
          this.ReadRelatedDTO<JobQueueDTO>(context, reader, "JobQueue", out m_JobQueue, out JobQueueSet);
          return true;
        case "ConditionScript":
          this.ReadRelatedDTO<ScriptDTO>(context, reader, "ConditionScript", out m_ConditionScript, out ConditionScriptSet);
          return true;
        // With an out parameter, the helper can't read the existing collection through it and must
        // assign a new value. Whatever was in m_Conditions before is replaced rather than merged.
        case "Conditions":
          this.ReadRelatedCollection<ConditionDTO>(context, reader, "Conditions", out m_Conditions, out ConditionsSet);
          return true;
        case "RemoteAgents":
          this.ReadRelatedCollection<JobAgentJoinDTO>(context, reader, "RemoteAgents", out m_RemoteAgents, out RemoteAgentsSet);
          return true;
        case "ScriptLibraries":
          this.ReadRelatedCollection<ScriptLibraryDTO>(context, reader, "ScriptLibraries", out m_ScriptLibraries, out ScriptLibrariesSet);
          return true;
        // Steps are read the same way as the other collections. The resulting collection and
        // StepsSet come entirely from ReadRelatedCollection.
        case "Steps":
          this.ReadRelatedCollection<JobStepDTO>(context, reader, "Steps", out m_Steps, out StepsSet);
          return true;
        case "Resources":
          this.ReadRelatedCollection<ResourceDTO>(context, reader, "Resources", out m_Resources, out ResourcesSet);
          return true;
        case "Responses":
          this.ReadRelatedCollection<ResponseDTO>(context, reader, "Responses", out m_Responses, out ResponsesSet);
          return true;
        case "Triggers":
          this.ReadRelatedCollection<TriggerDTO>(context, reader, "Triggers", out m_Triggers, out TriggersSet);
          return true;
        case "JobVariables":
          this.ReadRelatedCollection<JobVariableDTO>(context, reader, "JobVariables", out m_JobVariables, out JobVariablesSet);
          return true;

      }

      // Unrecognised element names go to CustomReadXml, and its result becomes this method's
      // return value.
      return CustomReadXml(context, reader);
    }

    /// <summary>
    /// Writes this job's content in a fixed order: a reference or base content, then scalars, then
    /// related objects, then collections, then custom content.
    /// </summary>
    public override void WriteXml(
      DTOSerializationContext context,
      XmlWriter writer)
    {
      // If the context has already recorded this object, only a "ref" attribute holding UniqueID
      // is written, and the method returns. A repeat occurrence in the object graph then becomes a
      // pointer instead of a second full copy.
      if (context.WrittenObjects.Contains(this))
      {
        writer.WriteAttributeString("ref", this.UniqueID.ToString());
        return;
      }
      // Base content is written first, so base members come before job members in the output. If
      // IsReference is true, only that base content is written and no job member is emitted.
      base.WriteXml(context, writer);
      if (this.IsReference) return;

      // Each scalar is written only if its flag is set. TargetDTOVersion is passed to every
      // XmlUtil.WriteValue call. The write order need not match any read order, because reading
      // dispatches by element name.
      if (this.NameSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Name", this.Name);
      }
      if (this.HistoryRetentionLimitSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "HistoryRetentionLimit", this.HistoryRetentionLimit);
      }
      if (this.HistoryRetentionOptionsSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "HistoryRetentionOptions", this.HistoryRetentionOptions);
      }
      if (this.LogRetentionSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "LogRetention", this.LogRetention);
      }
      if (this.ResourceWaitLimitSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ResourceWaitLimit", this.ResourceWaitLimit);
      }
      if (this.RestartOptionsSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RestartOptions", this.RestartOptions);
      }
      if (this.WaitStartLimitSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "WaitStartLimit", this.WaitStartLimit);
      }
      if (this.AlreadyRunningBehaviorSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AlreadyRunningBehavior", this.AlreadyRunningBehavior);
      }
      if (this.ResourceFailureActionSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ResourceFailureAction", this.ResourceFailureAction);
      }
      if (this.ConditionRuleSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ConditionRule", this.ConditionRule);
      }
      if (this.ConditionFailureActionSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "ConditionFailureAction", this.ConditionFailureAction);
      }
      if (this.StepExecutionRuleSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "StepExecutionRule", this.StepExecutionRule);
      }
      if (this.AgentTypeSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AgentType", this.AgentType);
      }
      if (this.PrioritySet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "Priority", this.Priority);
      }
      if (this.RunElevatedSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "RunElevated", this.RunElevated);
      }
      if (this.NamespaceImportsSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "NamespaceImports", this.NamespaceImports);
      }
      if (this.AssemblyReferencesSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "AssemblyReferences", this.AssemblyReferences);
      }
      if (this.UserInterfaceExtensionIDSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UserInterfaceExtensionID", this.UserInterfaceExtensionID);
      }
      if (this.UserInterfaceExtensionDataSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UserInterfaceExtensionData", this.UserInterfaceExtensionData);
      }
      if (this.TagListSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "TagList", this.TagList);
      }
      if (this.APITagListSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "APITagList", this.APITagList);
      }
      if (this.APIExtensionDataSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "APIExtensionData", this.APIExtensionData);
      }
      if (this.DescriptionOverrideSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "DescriptionOverride", this.DescriptionOverride);
      }
      if (this.UserInteractionModeSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UserInteractionMode", this.UserInteractionMode);
      }
      // HoldType and InheritHoldType are written independently, so one can be present in the
      // output without the other.
      if (this.HoldTypeSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "HoldType", this.HoldType);
      }
      if (this.UpdateCycleIDSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UpdateCycleID", this.UpdateCycleID);
      }
      if (this.UseInheritedResponsesSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "UseInheritedResponses", this.UseInheritedResponses);
      }
      if (this.InheritHoldTypeSet == true)
      {
        XmlUtil.WriteValue(writer, this.TargetDTOVersion, "InheritHoldType", this.InheritHoldType);
      }
      // Single related objects are written after all scalars, through WriteRelatedDTO. A flagged
      // null is passed as null.
      if (this.JobStatusSet == true)
      {
        this.WriteRelatedDTO(context, writer, "JobStatus", this.JobStatus);
      }
      if (this.CredentialsSet == true)
      {
        this.WriteRelatedDTO(context, writer, "Credentials", this.Credentials);
      }
      if (this.GroupSet == true)
      {
        this.WriteRelatedDTO(context, writer, "Group", this.Group);
      }
      if (this.JobQueueSet == true)
      {
        this.WriteRelatedDTO(context, writer, "JobQueue", this.JobQueue);
      }
      if (this.ConditionScriptSet == true)
      {
        this.WriteRelatedDTO(context, writer, "ConditionScript", this.ConditionScript);
      }
      // Collections come last among the standard members. Reading the property here can turn a
      // flagged null field into a new empty collection before it is written.
      if (this.ConditionsSet == true)
      {
        this.WriteRelatedCollection<ConditionDTO>(context, writer, "Conditions", this.Conditions);
      }
      if (this.RemoteAgentsSet == true)
      {
        this.WriteRelatedCollection<JobAgentJoinDTO>(context, writer, "RemoteAgents", this.RemoteAgents);
      }
      if (this.ScriptLibrariesSet == true)
      {
        this.WriteRelatedCollection<ScriptLibraryDTO>(context, writer, "ScriptLibraries", this.ScriptLibraries);
      }
      // Steps are written only when StepsSet is true. An unread, unassigned Steps collection is
      // left out entirely.
      if (this.StepsSet == true)
      {
        this.WriteRelatedCollection<JobStepDTO>(context, writer, "Steps", this.Steps);
      }
      if (this.ResourcesSet == true)
      {
        this.WriteRelatedCollection<ResourceDTO>(context, writer, "Resources", this.Resources);
      }
      if (this.ResponsesSet == true)
      {
        this.WriteRelatedCollection<ResponseDTO>(context, writer, "Responses", this.Responses);
      }
      if (this.TriggersSet == true)
      {
        this.WriteRelatedCollection<TriggerDTO>(context, writer, "Triggers", this.Triggers);
      }
      if (this.JobVariablesSet == true)
      {
        this.WriteRelatedCollection<JobVariableDTO>(context, writer, "JobVariables", this.JobVariables);
      }

      // CustomWriteXml runs last, so any custom content follows every standard element.
      this.CustomWriteXml(context, writer);
    }

  }
}
