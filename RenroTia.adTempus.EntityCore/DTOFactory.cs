/*
 * Maps a bare entity class name such as "Job" to its DTO counterpart, either as a Type (GetType)
 * or as a new instance (CreateDTO). Both methods are a switch over the same 85 names, listed in
 * the same order, and in every case the answer is the name with "DTO" appended. Nothing links the
 * two lists but their text, so a name added to one must be added to the other or the two methods
 * will disagree. There is no fallback: unknown, empty or null names throw.
 */
#region ================================================
using System;
#endregion

namespace RenroTia.adTempus.EntityCore
{
    /// <summary>
    /// Declared without an access modifier, so the class is internal to its assembly; it is static
    /// and holds no state, so calls don't affect each other and can come in any order.
    /// </summary>
    static class DTOFactory
    {
        #region Public Methods
        /// <summary>
        /// Returns the DTO type for a class name without creating anything; for example "JobStep"
        /// gives typeof(JobStepDTO). Use CreateDTO instead when an instance is needed, since this
        /// method only names the type.
        /// </summary>
        public static Type GetType(String className)
        {
            // A C# switch on a string compares ordinally and case-sensitively against whole
            // strings; a null className matches no case and goes to default, so it throws
            // ArgumentOutOfRangeException rather than ArgumentNullException.
            switch (className)
            {
                // Cases are in alphabetical order ignoring case, which keeps this list aligned
                // with the one in CreateDTO for side-by-side checking.
                case "AccessControlEntry":
                    return typeof(AccessControlEntryDTO);

                case "AlertNotificationRule":
                    return typeof(AlertNotificationRuleDTO);

                case "CapturedFile":
                    return typeof(CapturedFileDTO);

                case "ClassOption":
                    return typeof(ClassOptionDTO);

                case "ComputerMonitor":
                    return typeof(ComputerMonitorDTO);

                case "ConditionStatus":
                    return typeof(ConditionStatusDTO);

                case "CredentialProfile":
                    return typeof(CredentialProfileDTO);

                case "CustomAction":
                    return typeof(CustomActionDTO);

                case "CustomCondition":
                    return typeof(CustomConditionDTO);

                case "CustomTask":
                    return typeof(CustomTaskDTO);

                case "CustomTrigger":
                    return typeof(CustomTriggerDTO);

                case "DatabaseOperationTask":
                    return typeof(DatabaseOperationTaskDTO);

                case "DateCriterion":
                    return typeof(DateCriterionDTO);

                case "DaySpecification":
                    return typeof(DaySpecificationDTO);

                case "EffectiveSchedule":
                    return typeof(EffectiveScheduleDTO);

                case "EmailTask":
                    return typeof(EmailTaskDTO);

                case "EmailTrigger":
                    return typeof(EmailTriggerDTO);

                case "EventLogMonitor":
                    return typeof(EventLogMonitorDTO);

                case "EventLogMonitorSource":
                    return typeof(EventLogMonitorSourceDTO);

                case "ExclusionPeriod":
                    return typeof(ExclusionPeriodDTO);

                case "ExecutionHistoryItem":
                    return typeof(ExecutionHistoryItemDTO);

                case "ExecutionHistoryStep":
                    return typeof(ExecutionHistoryStepDTO);

                case "FileCaptureAction":
                    return typeof(FileCaptureActionDTO);

                case "FileCaptureSpec":
                    return typeof(FileCaptureSpecDTO);

                case "FileCondition":
                    return typeof(FileConditionDTO);

                case "FileOperationTask":
                    return typeof(FileOperationTaskDTO);

                case "FileServiceProvider":
                    return typeof(FileServiceProviderDTO);

                case "FileTrigger":
                    return typeof(FileTriggerDTO);

                // Whole-string matching: "Job" maps only to JobDTO, while the twelve Job-prefixed
                // names below each reach their own case.
                case "Job":
                    return typeof(JobDTO);

                case "JobAgentJoin":
                    return typeof(JobAgentJoinDTO);

                case "JobCondition":
                    return typeof(JobConditionDTO);

                case "JobControlAction":
                    return typeof(JobControlActionDTO);

                // JobExecutionTask and JobExecutionTaskTarget differ only by a suffix and each
                // resolves to its own type; a name is never trimmed or shortened to find a match.
                case "JobExecutionTask":
                    return typeof(JobExecutionTaskDTO);

                case "JobExecutionTaskTarget":
                    return typeof(JobExecutionTaskTargetDTO);

                case "JobGroup":
                    return typeof(JobGroupDTO);

                case "JobQueue":
                    return typeof(JobQueueDTO);

                case "JobStatus":
                    return typeof(JobStatusDTO);

                case "JobStep":
                    return typeof(JobStepDTO);

                case "JobTrigger":
                    return typeof(JobTriggerDTO);

                case "JobTriggerTarget":
                    return typeof(JobTriggerTargetDTO);

                case "JobVariable":
                    return typeof(JobVariableDTO);

                case "LogMessage":
                    return typeof(LogMessageDTO);

                case "MessagingServiceProvider":
                    return typeof(MessagingServiceProviderDTO);

                case "NetworkConnection":
                    return typeof(NetworkConnectionDTO);

                case "NotificationAction":
                    return typeof(NotificationActionDTO);

                case "NotificationAddress":
                    return typeof(NotificationAddressDTO);

                case "NotificationGroup":
                    return typeof(NotificationGroupDTO);

                case "NotificationGroupMember":
                    return typeof(NotificationGroupMemberDTO);

                case "NotificationIndividual":
                    return typeof(NotificationIndividualDTO);

                case "NotificationTask":
                    return typeof(NotificationTaskDTO);

                case "ObjectChangeLog":
                    return typeof(ObjectChangeLogDTO);

                // "Option" and "ClassOption" are separate keys with separate DTO types; neither is
                // found through the other.
                case "Option":
                    return typeof(OptionDTO);

                case "ProcessCondition":
                    return typeof(ProcessConditionDTO);

                case "ProcessTrigger":
                    return typeof(ProcessTriggerDTO);

                // ProcessTriggerProcess begins with ProcessTrigger only as a string; the two keys
                // return different types here.
                case "ProcessTriggerProcess":
                    return typeof(ProcessTriggerProcessDTO);

                case "ProgramExecutionTask":
                    return typeof(ProgramExecutionTaskDTO);

                case "QueueAgentJoin":
                    return typeof(QueueAgentJoinDTO);

                case "RemoteAgent":
                    return typeof(RemoteAgentDTO);

                // Contains "CredentialProfile" but matches only this case; substring matches never
                // count.
                case "RemoteAgentCredentialProfile":
                    return typeof(RemoteAgentCredentialProfileDTO);

                // "Response" and "ResponseEvent" are distinct keys; any extra whitespace, as in
                // "Response ", matches neither and throws.
                case "Response":
                    return typeof(ResponseDTO);

                case "ResponseEvent":
                    return typeof(ResponseEventDTO);

                case "RestartComputerTask":
                    return typeof(RestartComputerTaskDTO);

                case "Schedule":
                    return typeof(ScheduleDTO);

                case "ScheduleTrigger":
                    return typeof(ScheduleTriggerDTO);

                case "Script":
                    return typeof(ScriptDTO);

                case "ScriptAction":
                    return typeof(ScriptActionDTO);

                case "ScriptCondition":
                    return typeof(ScriptConditionDTO);

                case "ScriptExecutionTask":
                    return typeof(ScriptExecutionTaskDTO);

                case "ScriptLibrary":
                    return typeof(ScriptLibraryDTO);

                case "SecurityLogin":
                    return typeof(SecurityLoginDTO);

                case "SecurityRole":
                    return typeof(SecurityRoleDTO);

                case "SecurityTemplate":
                    return typeof(SecurityTemplateDTO);

                case "ServerSettings":
                    return typeof(ServerSettingsDTO);

                case "ServiceControlTask":
                    return typeof(ServiceControlTaskDTO);

                case "SharedSchedule":
                    return typeof(SharedScheduleDTO);

                // Must be given exactly; "SpecifyTimeCriterion" or "TimeValue" alone are not keys
                // and throw.
                case "SpecifyTimeCriterionTimeValue":
                    return typeof(SpecifyTimeCriterionTimeValueDTO);

                case "StartupTrigger":
                    return typeof(StartupTriggerDTO);

                case "TerminateProcessTask":
                    return typeof(TerminateProcessTaskDTO);

                case "TimeCriterion":
                    return typeof(TimeCriterionDTO);

                case "TriggerStatus":
                    return typeof(TriggerStatusDTO);

                case "VariableCondition":
                    return typeof(VariableConditionDTO);

                case "VariableUpdateAction":
                    return typeof(VariableUpdateActionDTO);

                case "VariableUpdateTask":
                    return typeof(VariableUpdateTaskDTO);

                case "WebRequestTask":
                    return typeof(WebRequestTaskDTO);

                // Case matters: "WMITrigger" hits this case, but "WmiTrigger" or "wmitrigger"
                // reaches default. The list ignores case when ordering, which is why this follows
                // WebRequestTask.
                case "WMITrigger":
                    return typeof(WMITriggerDTO);

                // Any name not listed, including "" and null, ends here. The exception's parameter
                // name is the literal "dtoType", so callers reading ParamName see that rather than
                // "className".
                default:
                    throw new ArgumentOutOfRangeException("dtoType");
            }
        }


        /// <summary>
        /// Builds a new, empty DTO through its parameterless constructor; each call returns a
        /// distinct object, so two calls with "Job" give two separate JobDTO instances. The
        /// declared return type means every class listed must derive from DTOBase, and the caller
        /// casts to the concrete type to reach its own members.
        /// </summary>
        public static DTOBase CreateDTO(String className)
        {
            // Same string rules as GetType: exact, case-sensitive match, with null and unknown
            // names falling to default. For any accepted name the object built has the type
            // GetType returns, e.g. CreateDTO("Schedule").GetType() equals
            // DTOFactory.GetType("Schedule").
            switch (className)
            {
                // Entries mirror GetType one for one; adding a name here without adding it there,
                // or the reverse, lets one method accept a name the other rejects.
                case "AccessControlEntry":
                    return new AccessControlEntryDTO();

                case "AlertNotificationRule":
                    return new AlertNotificationRuleDTO();

                case "CapturedFile":
                    return new CapturedFileDTO();

                case "ClassOption":
                    return new ClassOptionDTO();

                case "ComputerMonitor":
                    return new ComputerMonitorDTO();

                case "ConditionStatus":
                    return new ConditionStatusDTO();

                case "CredentialProfile":
                    return new CredentialProfileDTO();

                case "CustomAction":
                    return new CustomActionDTO();

                case "CustomCondition":
                    return new CustomConditionDTO();

                case "CustomTask":
                    return new CustomTaskDTO();

                case "CustomTrigger":
                    return new CustomTriggerDTO();

                case "DatabaseOperationTask":
                    return new DatabaseOperationTaskDTO();

                case "DateCriterion":
                    return new DateCriterionDTO();

                case "DaySpecification":
                    return new DaySpecificationDTO();

                case "EffectiveSchedule":
                    return new EffectiveScheduleDTO();

                case "EmailTask":
                    return new EmailTaskDTO();

                case "EmailTrigger":
                    return new EmailTriggerDTO();

                case "EventLogMonitor":
                    return new EventLogMonitorDTO();

                case "EventLogMonitorSource":
                    return new EventLogMonitorSourceDTO();

                case "ExclusionPeriod":
                    return new ExclusionPeriodDTO();

                case "ExecutionHistoryItem":
                    return new ExecutionHistoryItemDTO();

                case "ExecutionHistoryStep":
                    return new ExecutionHistoryStepDTO();

                case "FileCaptureAction":
                    return new FileCaptureActionDTO();

                case "FileCaptureSpec":
                    return new FileCaptureSpecDTO();

                case "FileCondition":
                    return new FileConditionDTO();

                case "FileOperationTask":
                    return new FileOperationTaskDTO();

                case "FileServiceProvider":
                    return new FileServiceProviderDTO();

                case "FileTrigger":
                    return new FileTriggerDTO();

                // Returns a fresh JobDTO; nothing is looked up or cached, so its fields hold
                // whatever JobDTO's constructor sets.
                case "Job":
                    return new JobDTO();

                case "JobAgentJoin":
                    return new JobAgentJoinDTO();

                case "JobCondition":
                    return new JobConditionDTO();

                case "JobControlAction":
                    return new JobControlActionDTO();

                case "JobExecutionTask":
                    return new JobExecutionTaskDTO();

                case "JobExecutionTaskTarget":
                    return new JobExecutionTaskTargetDTO();

                case "JobGroup":
                    return new JobGroupDTO();

                case "JobQueue":
                    return new JobQueueDTO();

                case "JobStatus":
                    return new JobStatusDTO();

                case "JobStep":
                    return new JobStepDTO();

                case "JobTrigger":
                    return new JobTriggerDTO();

                case "JobTriggerTarget":
                    return new JobTriggerTargetDTO();

                // A JobVariableDTO made here starts empty; JobVariableDictionary in this assembly
                // creates its JobVariableDTO objects directly rather than through this factory.
                case "JobVariable":
                    return new JobVariableDTO();

                case "LogMessage":
                    return new LogMessageDTO();

                case "MessagingServiceProvider":
                    return new MessagingServiceProviderDTO();

                case "NetworkConnection":
                    return new NetworkConnectionDTO();

                case "NotificationAction":
                    return new NotificationActionDTO();

                case "NotificationAddress":
                    return new NotificationAddressDTO();

                case "NotificationGroup":
                    return new NotificationGroupDTO();

                case "NotificationGroupMember":
                    return new NotificationGroupMemberDTO();

                case "NotificationIndividual":
                    return new NotificationIndividualDTO();

                case "NotificationTask":
                    return new NotificationTaskDTO();

                case "ObjectChangeLog":
                    return new ObjectChangeLogDTO();

                case "Option":
                    return new OptionDTO();

                case "ProcessCondition":
                    return new ProcessConditionDTO();

                case "ProcessTrigger":
                    return new ProcessTriggerDTO();

                case "ProcessTriggerProcess":
                    return new ProcessTriggerProcessDTO();

                case "ProgramExecutionTask":
                    return new ProgramExecutionTaskDTO();

                case "QueueAgentJoin":
                    return new QueueAgentJoinDTO();

                case "RemoteAgent":
                    return new RemoteAgentDTO();

                case "RemoteAgentCredentialProfile":
                    return new RemoteAgentCredentialProfileDTO();

                case "Response":
                    return new ResponseDTO();

                case "ResponseEvent":
                    return new ResponseEventDTO();

                case "RestartComputerTask":
                    return new RestartComputerTaskDTO();

                // Schedule, ScheduleTrigger and SharedSchedule each produce a different class;
                // none is built from another.
                case "Schedule":
                    return new ScheduleDTO();

                case "ScheduleTrigger":
                    return new ScheduleTriggerDTO();

                case "Script":
                    return new ScriptDTO();

                case "ScriptAction":
                    return new ScriptActionDTO();

                case "ScriptCondition":
                    return new ScriptConditionDTO();

                case "ScriptExecutionTask":
                    return new ScriptExecutionTaskDTO();

                case "ScriptLibrary":
                    return new ScriptLibraryDTO();

                case "SecurityLogin":
                    return new SecurityLoginDTO();

                case "SecurityRole":
                    return new SecurityRoleDTO();

                case "SecurityTemplate":
                    return new SecurityTemplateDTO();

                case "ServerSettings":
                    return new ServerSettingsDTO();

                case "ServiceControlTask":
                    return new ServiceControlTaskDTO();

                case "SharedSchedule":
                    return new SharedScheduleDTO();

                case "SpecifyTimeCriterionTimeValue":
                    return new SpecifyTimeCriterionTimeValueDTO();

                case "StartupTrigger":
                    return new StartupTriggerDTO();

                case "TerminateProcessTask":
                    return new TerminateProcessTaskDTO();

                case "TimeCriterion":
                    return new TimeCriterionDTO();

                case "TriggerStatus":
                    return new TriggerStatusDTO();

                case "VariableCondition":
                    return new VariableConditionDTO();

                case "VariableUpdateAction":
                    return new VariableUpdateActionDTO();

                case "VariableUpdateTask":
                    return new VariableUpdateTaskDTO();

                case "WebRequestTask":
                    return new WebRequestTaskDTO();

                // Spelled with uppercase WMI; "WmiTrigger" falls to default here just as in
                // GetType.
                case "WMITrigger":
                    return new WMITriggerDTO();

                // Nothing is created for an unlisted name; the throw carries the same "dtoType"
                // parameter name as GetType's default.
                default:
                    throw new ArgumentOutOfRangeException("dtoType");
            }
        }
        #endregion
    }
}
