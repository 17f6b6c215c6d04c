namespace RenroTia.adTempus.Shared
{
    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum AgentConnectionOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum AgentMatchRule { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum AgentSoftwareUpdateStatus { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum AgentUpdateOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum AlreadyRunningBehavior { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ChangeAuditSetting { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ClockChangeBehavior { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum CMResponseMatchOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ComparisonOperator { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ComputerMonitorOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ComputerMonitorType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ConditionFailureOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ConditionRule { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ConditionState { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ConsoleCaptureOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum CycleIDType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum DatabaseImportExportType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum DatabaseTaskType { }

    /// <summary>
    /// Kind of database the server uses; None is the default a session carries.
    /// </summary>
    public enum DatabaseType
    {
        None = 0,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum DateCriterionType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum DaySpecificationType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum DayTimeInterval { }

    /// <summary>
    /// Output format of a diagnostic report.
    /// </summary>
    public enum DiagnosticReportFormat
    {
        Text,
        HTML,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum DiagnosticReportSegments { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum EffectiveScheduleType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum EmailSaveFormat { }

    /// <summary>
    /// How the scheduler engine runs; None is the default a session carries.
    /// </summary>
    public enum EngineMode
    {
        None = 0,
        Server,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum EventLogMonitorOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum EventThresholdType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ExecutionOutcome { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ExecutionType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ExitCodeTestType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum FileBrowseOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum FileConditionOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum FileConditionType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum FileTransferMode { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum FileTriggerOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum FirewallType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum FTPEncryptionType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    [System.Flags]
    public enum HistoryClearOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum HistoryRetentionOptions { }

    /// <summary>
    /// How a job or group is held.
    /// </summary>
    public enum HoldType
    {
        Inherit,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum HolidayTreatment { }

    /// <summary>
    /// Outcome of importing one object; written and read by member name.
    /// </summary>
    public enum ImportResult
    {
        EscrowPasswordRequired = 1,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobAgentOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobConditionInstance { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobConditionOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobConditionType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobControlActionOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobControlActionType { }

    /// <summary>
    /// Job event that fires a response; None is the default of a parameter set.
    /// </summary>
    public enum JobEvent
    {
        None = 0,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobExecutionOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobExecutionTaskSuccessRule { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobExecutionTaskWaitType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobState { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobTriggerOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobTriggerTargetOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum JobTriggerType { }

    /// <summary>
    /// Rule for overriding a job variable's value.
    /// </summary>
    public enum JobVariableOverrideRule
    {
        OverrideDef,
    }

    /// <summary>
    /// Data type of a job variable's value.
    /// </summary>
    public enum JobVariableType
    {
        String = 0,
        Integer,
        Decimal,
        DateTime,
        Date,
        Time,
        Boolean,
    }

    /// <summary>
    /// Licence state reported at logon; None is the default a session carries.
    /// </summary>
    public enum LicenseStatus
    {
        None = 0,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum LoginType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum MailFetchProtocol { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum MessageAddressMode { }

    /// <summary>
    /// Severity of a log or notification message; Fail and Pass are the older names of Error and Success.
    /// </summary>
    public enum MessageType
    {
        Error,
        Warning,
        Success,
        Fail,
        Pass,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum MessagingServiceType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum MissedJobCheckOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum NotificationAddressType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum NotificationRecipientType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum NotificationTaskOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ObjectChangeType { }

    /// <summary>
    /// How one object refers to another; None is the value of a link not yet assigned.
    /// </summary>
    public enum ObjectLinkType
    {
        None = 0,
        JobCondition,
        JobControlAction,
        JobTrigger,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum OccurrenceType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum OptionType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum OutputCaptureOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ProcessConditionOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ProcessConditionType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ProcessPriority { }

    /// <summary>
    /// Options of a process trigger; None is the value of a parameter set not yet assigned.
    /// </summary>
    public enum ProcessTriggerOptions
    {
        None = 0,
    }

    /// <summary>
    /// Kind of proxy a file service connects through; stored as its underlying int.
    /// </summary>
    public enum ProxyType
    {
        None = 0,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum QueueState { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum RecurrenceStart { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum RelativityType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum RemoteAgentOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ResourceFailureAction { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum RestartOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ScriptConditionOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ScriptOptions { }

    /// <summary>
    /// How an access rule applies to the object it is set on and to its descendants. NoInheritance
    /// is compared as a whole value; the other four are tested as bits.
    /// </summary>
    [System.Flags]
    public enum SecurityInheritanceOptions
    {
        NoInheritance = 1,
        InheritOnly = 2,
        SkipOneLevel = 4,
        SubcontainersOnly = 8,
        ChildrenOnly = 16,
    }

    /// <summary>
    /// A permission, as the raw value that grant and deny lists hold. The code gives the values only,
    /// so the members are named after them; AllRights stands for every permission.
    /// </summary>
    public enum SecurityPermission
    {
        Permission1 = 1,
        Permission2 = 2,
        Permission8 = 8,
        Permission16 = 16,
        Permission32 = 32,
        Permission512 = 512,
        Permission65536 = 65536,
        Permission131072 = 131072,
        AllRights = 1048576,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ServiceControlOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ServiceControlType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum ShutdownOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum SMSNetworkProtocol { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum StepExecutionSequence { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum SuccessCriterion { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum TerminateProcessTaskOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum TerminationOptions { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum TextMatchRule { }

    /// <summary>
    /// Kind of token found in text; None is the value of a match not yet assigned.
    /// </summary>
    public enum TextTokenType
    {
        None = 0,
    }

    /// <summary>
    /// Format of a description text; Text is the default.
    /// </summary>
    public enum TextType
    {
        Text = 0,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum TimeCriterionType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum TimeZoneRule { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum TriggerState { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum TrustedServerType { }

    /// <summary>
    /// Whether a job run may interact with the desktop; Automatic is the default.
    /// </summary>
    public enum UserInteractionMode
    {
        Automatic = 0,
    }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum VariableUpdateScope { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum VariableUpdateType { }

    /// <summary>
    /// Used by the parts only as a stored value; its members are not named in the code.
    /// </summary>
    public enum WaitOptions { }
}
