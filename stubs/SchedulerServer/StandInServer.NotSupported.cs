// Stands in for the scheduler server: the operations of the client contract that the client
// does not call. Each throws NotSupportedException.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.FileBrowse;
using RenroTia.adTempus.Shared.ObjectComparison;
using RenroTia.adTempus.Transport;

using ClassID = RenroTia.adTempus.Shared.ClassID;
using JobExecutionOptions = RenroTia.adTempus.Transport.JobExecutionOptions;

namespace SchedulerServer
{
    public partial class StandInServer
    {
        bool IClientServices.Ping()
        {
            throw new NotSupportedException();
        }

        void IClientServices.StartCredentialLogon(string clientVersion, string publicKey, out string logonSessionID, out byte[] logonSessionKey)
        {
            throw new NotSupportedException();
        }

        SessionProperties IClientServices.LogonWithCredentials(string sessionID, string encryptedUserID, string encryptedPassword)
        {
            throw new NotSupportedException();
        }

        void IClientServices.ChangePassword(string sessionID, string oldPasswordHashed, string newPasswordHashed)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<SecurityIdentifier> IClientServices.ResolveSecurityNames(string sessionID, string[] names)
        {
            throw new NotSupportedException();
        }

        SecurityIdentifier IClientServices.ResolveSecurityName(string sessionID, string names)
        {
            throw new NotSupportedException();
        }

        string IClientServices.SignDelegationToken(string sessionID, string action, Guid? sourceInstanceID, Guid? targetObject, string additionalData)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<LinkedServer> IClientServices.GetLinkedServers(string sessionID, Guid? machineID, string computerName, TrustedServerType? serverType)
        {
            throw new NotSupportedException();
        }

        bool IClientServices.AddOrUpdateLinkedServer(string sessionID, LinkedServer serverInfo, string serverCertificate, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        bool IClientServices.DeleteLinkedServer(string sessionID, Guid machineID, bool forceDelete, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        string IClientServices.GetDiagnosticInformation(string sessionID, DiagnosticReportSegments segments, DiagnosticReportFormat format)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<ServiceInfo> IClientServices.GetSystemServices(string sessionID)
        {
            throw new NotSupportedException();
        }

        void IClientServices.GetServerSettings(string sessionID, int fetchOptions, out ServerSettingsDTO serverSettings, out bool canModify)
        {
            throw new NotSupportedException();
        }

        void IClientServices.SaveServerSettings(string sessionID, ServerSettingsDTO serverSettings, ChangeLogParameters auditRecord, out ServerSettingsDTO updatedServerSettings)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<DirectoryInfo> IClientServices.FileBrowse(string sessionID, string root, FileBrowseOptions options, int maximumDepth, string fileFilters)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<EventLog> IClientServices.GetEventLogs(string sessionID)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<TagInformation> IClientServices.GetObjectTags(string sessionID, ClassID classID)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<ServerLoadInfo> IClientServices.GetServerLoadInfo(string sessionID, bool includeController, bool includeAgents, Guid[] agentOIDs)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<SecurityCertificate> IClientServices.GetSecurityCertificates(string sessionID, OID credentialProfileOID, int options)
        {
            throw new NotSupportedException();
        }

        bool IClientServices.SendSupportFiles(string sessionID, Guid? agentOID, DiagnosticSubmissionInformation info, out string message)
        {
            throw new NotSupportedException();
        }

        DTOCollection<JobGroupDTO> IClientServices.FetchJobGroupsForName(string sessionID, string name, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        DTOCollection<JobDTO> IClientServices.FetchJobsForGroup(string sessionID, OID groupOID, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        DTOCollection<JobGroupDTO> IClientServices.FetchJobGroupsForGroup(string sessionID, OID groupOID, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<OID> IClientServices.GetJobOIDsForGroup(string sessionID, OID groupOID, bool recursive, SecurityPermission requiredPermission)
        {
            throw new NotSupportedException();
        }

        DTOCollection<JobDTO> IClientServices.FetchJobsForName(string sessionID, string name, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        DTOCollection<JobDTO> IClientServices.FetchJobs(string sessionID, OID[] oids, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        JobGroupDTO IClientServices.FetchJobTree(string sessionID, OID baseGroupOID, bool recursive, bool includeGroups, bool includeJobs)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<JobLookupInfo> IClientServices.FetchJobLookup(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        FastTreeGroup IClientServices.FetchFastJobTree(string sessionID, SecurityPermission requiredPermission, bool includeGroupsWithNoJobs, bool includeJobs)
        {
            throw new NotSupportedException();
        }

        void IClientServices.SetHoldType(string sessionID, OID oid, HoldType value, MissedJobCheckOptions missedJobOptions, ChangeLogParameters auditRecord, bool? allowOverride, bool? inherit)
        {
            throw new NotSupportedException();
        }

        bool IClientServices.ExecuteJob(string sessionID, OID oid, JobExecutionOptions options, out MessageCollection messages, out DTOCollection<ExecutionHistoryItemDTO> createdInstances)
        {
            throw new NotSupportedException();
        }

        void IClientServices.TerminateJob(string sessionID, OID jobOID, TerminationOptions options, int instanceID, OID agentOID, string reason)
        {
            throw new NotSupportedException();
        }

        void IClientServices.ReleaseWaitingInstance(string sessionID, OID instanceOID, int options, string reason)
        {
            throw new NotSupportedException();
        }

        void IClientServices.ClearJobHistory(string sessionID, OID jobOID, HistoryClearOptions options)
        {
            throw new NotSupportedException();
        }

        void IClientServices.SetInstanceComments(string sessionID, OID oid, string comments)
        {
            throw new NotSupportedException();
        }

        void IClientServices.AcknowledgeInstanceStatus(string sessionID, OID[] instanceOIDs)
        {
            throw new NotSupportedException();
        }

        void IClientServices.AcknowledgeAllInstances(string sessionID, OID[] jobOIDs)
        {
            throw new NotSupportedException();
        }

        void IClientServices.OverrideInstanceStatus(string sessionID, OID oid, JobState newStatus, string reason)
        {
            throw new NotSupportedException();
        }

        void IClientServices.UpdateInstanceCustomProperties(string sessionID, OID oid, string customProperties)
        {
            throw new NotSupportedException();
        }

        void IClientServices.AcknowledgeLogMessageStatus(string sessionID, OID[] oids)
        {
            throw new NotSupportedException();
        }

        DTOCollection<ExecutionHistoryItemDTO> IClientServices.GetInstancesForRequest(string sessionID, Guid executionRequestID)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<JobExecutionTimes> IClientServices.GetJobExecutionTimes(string sessionID, JobQueryParameters queryParameters, DateTime startTime, DateTime endTime)
        {
            throw new NotSupportedException();
        }

        void IClientServices.GetJobMonitorData(string sessionID, int fetchOptions, InstanceQueryParameters queryParameters, DateTime startDate, DateTime endDate, out DateTime lastDateAvailable, ref DateTime? lastFetchTime, out ReadOnlyCollection<JobExecutionTimes> scheduledExecutions, out DTOCollection<ExecutionHistoryItemDTO> instances)
        {
            throw new NotSupportedException();
        }

        DTOCollection<TriggerStatusDTO> IClientServices.GetTriggerStatus(string sessionID, OID jobOID, OID triggerOID)
        {
            throw new NotSupportedException();
        }

        void IClientServices.ResyncJob(string sessionID, OID[] jobOIDs, int options)
        {
            throw new NotSupportedException();
        }

        bool IClientServices.CreateObjectSnapshots(string sessionID, List<OID> objectsToSnapshot, List<ChangeLogParameters> auditRecords, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        DTOCollection<DTOBase> IClientServices.FetchObjects(string sessionID, OID[] oids, int options)
        {
            throw new NotSupportedException();
        }

        void IClientServices.GetObjectPermissions(string sessionID, OID oid, out DTOCollection<AccessControlEntryDTO> directPermissions, out DTOCollection<AccessControlEntryDTO> inheritedPermissions)
        {
            throw new NotSupportedException();
        }

        string IClientServices.GetPermissionReport(string sessionID, OID objectOID, OID loginOID, int options)
        {
            throw new NotSupportedException();
        }

        void IClientServices.ResetObjectState(string sessionID, OID oid, int options)
        {
            throw new NotSupportedException();
        }

        Dictionary<OID,int[]> IClientServices.GetObjectEffectivePermissions(string sessionID, OID[] oids)
        {
            throw new NotSupportedException();
        }

        string IClientServices.GetDescriptionForObject(string sessionID, OID oid, string targetComputerName)
        {
            throw new NotSupportedException();
        }

        MessageCollection IClientServices.ValidateObjects(string sessionID, DTOCollection<DTOBase> objectsToValidate)
        {
            throw new NotSupportedException();
        }

        bool IClientServices.CanCreateObject(string sessionID, int cid, OID parentOID)
        {
            throw new NotSupportedException();
        }

        DTOCollection<DTOBase> IClientServices.DuplicateObject(string sessionID, OID oid)
        {
            throw new NotSupportedException();
        }

        FindReferenceResults IClientServices.GetObjectReferences(string sessionID, OID oid, string[] referencesToFetch, bool returnObjects, int options, OID[] referencesToIgnore)
        {
            throw new NotSupportedException();
        }

        FindReferenceResults IClientServices.ReplaceObjectReferences(string sessionID, OID oid, string[] referencesToFetch, bool returnObjects, int options, OID[] objectsToReplaceIn, OID replacementObjectOID, bool saveChanges, ChangeLogParameters changeLogParms)
        {
            throw new NotSupportedException();
        }

        CredentialProfileDTO IClientServices.FetchCredentialProfile(string sessionID, string userID, string profileType, string profileSelector)
        {
            throw new NotSupportedException();
        }

        DTOCollection<CredentialProfileDTO> IClientServices.FetchCredentialProfiles(string sessionID, string profileType, string profileSelector, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        void IClientServices.ChangeCredentialProfilePassword(string sessionID, OID profileOID, string oldPasswordEncrypted, string newPasswordEncrypted, DateTime? passwordExpirationDate)
        {
            throw new NotSupportedException();
        }

        bool IClientServices.VerifyCredentialProfilePassword(string sessionID, OID profileOID, string passwordToTestEncrypted, bool addPermission)
        {
            throw new NotSupportedException();
        }

        bool IClientServices.ValidateLoginCredentials(string sessionID, string serverName, string userID, string passwordEncrypted, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        DTOCollection<LogMessageDTO> IClientServices.FetchLogMessages(string sessionID, LogQueryParameters parameters)
        {
            throw new NotSupportedException();
        }

        DTOCollection<LogMessageDTO> IClientServices.FetchLogMessagesWithRecordCount(string sessionID, LogQueryParameters parameters, out int recordCount)
        {
            throw new NotSupportedException();
        }

        int IClientServices.CountLogMessages(string sessionID, LogQueryParameters parameters)
        {
            throw new NotSupportedException();
        }

        DTOCollection<ExecutionHistoryItemDTO> IClientServices.FetchJobHistoryWithRecordCount(string sessionID, InstanceQueryParameters parameters, out int recordCount)
        {
            throw new NotSupportedException();
        }

        int IClientServices.CountJobHistory(string sessionID, InstanceQueryParameters parameters)
        {
            throw new NotSupportedException();
        }

        void IClientServices.FetchJobHistoryAndMessages(string sessionID, InstanceQueryParameters historyParameters, LogQueryParameters logParameters, out DTOCollection<ExecutionHistoryItemDTO> history, out DTOCollection<LogMessageDTO> messages)
        {
            throw new NotSupportedException();
        }

        MessagingServiceProviderDTO IClientServices.FetchMessagingServiceProvider(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        DTOCollection<MessagingServiceProviderDTO> IClientServices.FetchMessagingServiceProviders(string sessionID, MessagingServiceType[] providerTypes, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        MessageCollection IClientServices.TestMessagingServiceProvider(string sessionID, MessagingServiceProviderDTO provider, string testData)
        {
            throw new NotSupportedException();
        }

        DTOCollection<NotificationRecipientDTO> IClientServices.FetchNotificationRecipients(string sessionID, NotificationRecipientType[] selelectionTypes, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        DTOCollection<NotificationRecipientDTO> IClientServices.FetchNotificationRecipientsForAddress(string sessionID, NotificationAddressType addressType, string address)
        {
            throw new NotSupportedException();
        }

        NotificationGroupDTO IClientServices.FetchNotificationGroup(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        NotificationIndividualDTO IClientServices.FetchNotificationIndividual(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        DTOCollection<RemoteAgentDTO> IClientServices.FetchRemoteAgents(string sessionID, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        RemoteAgentDTO IClientServices.FetchRemoteAgent(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        ScriptDTO IClientServices.FetchSharedScript(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        DTOCollection<ScriptDTO> IClientServices.FetchSharedScripts(string sessionID, string[] languages, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        ScriptLibraryDTO IClientServices.FetchScriptLibrary(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        DTOCollection<ScriptLibraryDTO> IClientServices.FetchScriptLibraries(string sessionID, string[] languages, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        MessageCollection IClientServices.ValidateScript(string sessionID, ScriptDTO script, OID credentialProfileOID)
        {
            throw new NotSupportedException();
        }

        MessageCollection IClientServices.TestScript(string sessionID, ScriptDTO script, OID credentialProfileOID)
        {
            throw new NotSupportedException();
        }

        MessageCollection IClientServices.ValidateScriptLibrary(string sessionID, ScriptLibraryDTO library, OID credentialProfileOID)
        {
            throw new NotSupportedException();
        }

        SharedScheduleDTO IClientServices.FetchSharedSchedule(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        DTOCollection<SharedScheduleDTO> IClientServices.FetchSharedSchedules(string sessionID, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        SharedScheduleDTO IClientServices.FetchHolidaySet(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        DTOCollection<SharedScheduleDTO> IClientServices.FetchHolidaySets(string sessionID, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        bool IClientServices.ExportData(string sessionID, ExportOptions options, out string fileID, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        bool IClientServices.ParseImportData(string sessionID, string fileID, ImportOptions options, out ImportFileInformation fileInformation, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        ImportResult IClientServices.ImportData(string sessionID, string fileID, ImportOptions options, out ObjectImportResultCollection importedObjects, out ReadOnlyCollection<ObjectComparison> objectComparisons, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        DTOCollection<SecurityLoginDTO> IClientServices.FetchSecurityLogins(string sessionID, int options, bool includePermissions, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        DTOCollection<SecurityLoginDTO> IClientServices.FetchSecurityLoginsOfType(string sessionID, LoginType[] types, int options, bool includePermissions, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        SecurityLoginDTO IClientServices.FetchSecurityLogin(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        DTOCollection<SecurityRoleDTO> IClientServices.FetchSecurityRoles(string sessionID, int options, bool includePermissions, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        SecurityRoleDTO IClientServices.FetchSecurityRole(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        DTOCollection<SecurityEntityDTO> IClientServices.FetchMembersForRole(string sessionID, OID roleOID, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        bool IClientServices.CreateDataSnapshot(string sessionID, List<OID> objectsToSnapshot, string label, string comments, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        DTOCollection<ObjectChangeLogDTO> IClientServices.QueryChangeLog(string sessionID, ChangeLogQueryParameters parameters)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<ObjectComparison> IClientServices.CompareObjectToSnapshot(string sessionID, ADTObjectDTO objectToCompare, Guid snapshotID, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<ObjectComparison> IClientServices.CompareObjectToObject(string sessionID, ADTObjectDTO sourceVersion, ADTObjectDTO targetVersion, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<ObjectComparison> IClientServices.CompareCurrentToSnapshot(string sessionID, OID objectToCompare, Guid snapshotID, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<ObjectComparison> IClientServices.CompareSnapshotToSnapshot(string sessionID, OID objectToCompare, Guid sourceSnapshotID, Guid targetSnapshotID, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<ObjectComparison> IClientServices.GetSnapshotChanges(string sessionID, OID objectToCompare, Guid snapshotID, out MessageCollection messages, out ObjectChangeLogDTO sourceChangeLog)
        {
            throw new NotSupportedException();
        }

        DTOCollection<ADTObjectDTO> IClientServices.ViewObjectFromSnapshot(string sessionID, OID objectToView, Guid snapshotID, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<ScheduleMatchDate> IClientServices.GetScheduleDatesForSharedSchedule(string sessionID, SharedScheduleDTO targetObject, DateTime startTime, DateTime endTime)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<ScheduleMatchDate> IClientServices.GetScheduleDatesForDateCriterion(string sessionID, DateCriterionDTO targetObject, DateTime startTime, DateTime endTime)
        {
            throw new NotSupportedException();
        }

        ReadOnlyCollection<DateTimeRange> IClientServices.GetRangesForExclusionPeriod(string sessionID, ExclusionPeriodDTO targetObject, DateTime startDateTime, DateTime endDateTime)
        {
            throw new NotSupportedException();
        }

        FileServiceProviderDTO IClientServices.FetchFileServiceProvider(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        DTOCollection<FileServiceProviderDTO> IClientServices.FetchFileServiceProviders(string sessionID, string[] providerTypes, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        MessageCollection IClientServices.TestFileServiceProvider(string sessionID, FileServiceProviderDTO provider, string testData)
        {
            throw new NotSupportedException();
        }

        void IClientServices.SearchAndReplace(string sessionID, ObjectSearchOptions options, out ReadOnlyCollection<SearchReplaceResult> results, out DTOCollection<ADTObjectDTO> foundDTOs, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        MessageCollection IClientServices.TestDatabaseConnection(string sessionID, DatabaseConnectionSettings settings)
        {
            throw new NotSupportedException();
        }

        DTOCollection<AlertNotificationRuleDTO> IClientServices.FetchAlertNotificationRules(string sessionID, int options)
        {
            throw new NotSupportedException();
        }

        string IClientServices.GetDiagnosticData(string sessionID, OID[] objectOIDs, int options)
        {
            throw new NotSupportedException();
        }

        ExclusionPeriodDTO IClientServices.FetchExclusionPeriod(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        DTOCollection<ExclusionPeriodDTO> IClientServices.FetchExclusionPeriods(string sessionID)
        {
            throw new NotSupportedException();
        }

        void IClientServices.FindVariablesAndInlineFunctions(string sessionID, TokenSearchOptions options, DTOCollection<ADTObjectDTO> objectsToSearch, out ReadOnlyCollection<TokenFindResult> results, out DTOCollection<ADTObjectDTO> foundDTOs, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }

        JobQueueDTO IClientServices.FetchJobQueue(string sessionID, string name)
        {
            throw new NotSupportedException();
        }

        DTOCollection<JobQueueDTO> IClientServices.FetchJobQueues(string sessionID, int options, int numberToFetch, ref uint cacheID, bool includeStatistics)
        {
            throw new NotSupportedException();
        }

        DTOCollection<JobDTO> IClientServices.FetchJobsForQueue(string sessionID, OID queueOID, int options, int numberToFetch, ref uint cacheID)
        {
            throw new NotSupportedException();
        }

        void IClientServices.UpdateQueueOrder(string sessionID, QueueOrderUpdate[] updates)
        {
            throw new NotSupportedException();
        }

        void IClientServices.ResyncRemoteAgent(string sessionID, Guid agentOID)
        {
            throw new NotSupportedException();
        }

        bool IClientServices.UpdateAgents(string sessionID, Guid[] agentsToUpdate, AgentUpdateOptions options, out MessageCollection messages)
        {
            throw new NotSupportedException();
        }
    }
}
