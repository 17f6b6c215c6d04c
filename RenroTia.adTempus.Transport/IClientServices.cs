using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ServiceModel;

using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Resources;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Shared.FileBrowse;
using RenroTia.adTempus.Shared.ObjectComparison;
using JetBrains.Annotations;

using ClassID=RenroTia.adTempus.Shared.ClassID;

namespace RenroTia.adTempus.Transport
{
	/// <summary>
	/// Primary service contract for adTempus clients
	/// </summary>
	[ServiceContract(
		SessionMode=SessionMode.Required,
		Namespace="http://fenvara.com/adTempus/4.0")]
	public interface IClientServices
	{
		#region Server Information and Logon

		/// <summary>
		/// Check that the WCF connection can be made, and that the server is running.
		/// </summary>
		/// <returns>
		/// True if the connection test succeeds.
		/// </returns>
		[OperationContract]
		bool Ping();

		/// <summary>
		/// Create a new client session, using integrated logon
		/// </summary>
		/// <param name="clientVersion">version string for the client. Must be equal to the version returned by the server</param>
		/// <param name="publicKey">public key used to encrypt session data</param>
		/// <returns>
		/// SessionProperties object, returned with the security and permission information for the session
		/// </returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		SessionProperties LogonIntegrated(
			string clientVersion,
			string publicKey
			);

		/// <summary>
		/// Start logon using (optional) explicit credentials
		/// </summary>
		/// <param name="clientVersion">version string for the client. Must be equal to the version returned by the server</param>
		/// <param name="publicKey">public key used to encrypt session data</param>
		/// <param name="logonSessionID">ID of a newly created logon session, scoped to the current session</param>
		/// <param name="logonSessionKey">symmetric key, encrypted with the supplied public key, used for transmitting login information</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void StartCredentialLogon(
			string clientVersion,
			string publicKey,
			out string logonSessionID,
			out byte[] logonSessionKey
			);
		
		/// <summary>
		/// Logon to adTempus server with credentials
		/// </summary>
		/// <param name="sessionID">existing server session ID. The session must have been initialized with indentity "basic"</param>
		/// <param name="encryptedUserID">userID, encrypted with the session key</param>
		/// <param name="encryptedPassword">empty string, or user password encrypted with the session key</param>
		/// <returns>
		/// SessionProperties object, returned with the security and permission information for the session
		/// </returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		SessionProperties LogonWithCredentials(
			string sessionID,
			string encryptedUserID,
			string encryptedPassword
			);

		/// <summary>
		/// End a session. Further calls made using the session must return an authentication error
		/// </summary>
		/// <param name="sessionID">session ID</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void Logoff(
			string sessionID
			);

		/// <summary>
		/// Change the validation password for the current session
		/// </summary>
		/// <param name="sessionID">session ID</param>
		/// <param name="oldPasswordHashed">password used to initiate the session</param>
		/// <param name="newPasswordHashed">new password to set for the sessio</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void ChangePassword(
			string sessionID,
			string oldPasswordHashed,
			string newPasswordHashed
			);

		/// <summary>
		/// Resolve security identifiers to account names using active directory
		/// </summary>
		/// <param name="sessionID">session identifier</param>
		/// <param name="names">collection of file names to resolve</param>
		/// <returns>Collection of security identifiers</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<SecurityIdentifier> ResolveSecurityNames(
			string sessionID,
			string[] names
			);

		/// <summary>
		/// Resolve security identifier to account name using active directory
		/// </summary>
		/// <param name="sessionID">session identifier</param>
		/// <param name="names">name to resolve</param>
		/// <returns>Security identifier</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		SecurityIdentifier ResolveSecurityName(
			string sessionID,
			string names
			);

		/// <summary>
		/// Create a password-protected ticket, for use by an agent when making a delegated request.
		/// </summary>
		/// <param name="sessionID">an existing session</param>
		/// <param name="action">the action that is being requested</param>
		/// <param name="sourceInstanceID">id of the item being requested</param>
		/// <param name="targetObject">additional OID to validate, i.e. for pause job</param>
		/// <param name="additionalData">custom validation data specific to the transfer request</param>
		/// <returns>an encrypted system token, to be transferred to a target controller as an impersonation token</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		string SignDelegationToken(
			string sessionID,
			string action,
			Guid? sourceInstanceID,
			Guid? targetObject,
			string additionalData
			);

		/// <summary>
		/// Fetch info about trusted servers
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="machineID">optional machine ID</param>
		/// <param name="computerName">optional computer ID</param>
		/// <param name="serverType">optional server type</param>
		/// <returns>A collection containing the requested LinkedServer info</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<LinkedServer> GetLinkedServers(
			string sessionID,
			Guid? machineID,
			string computerName,
			TrustedServerType? serverType
			);

		/// <summary>
		/// Add or update an entry in the trusted server list
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="serverInfo">LinkedServer info</param>
		/// <param name="serverCertificate">Trusted Server's public key</param>
		/// <param name="messages">Messages about the operation</param>
		/// <returns>True if the operation succeeds, false if not.</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		bool AddOrUpdateLinkedServer(
			string sessionID,
			LinkedServer serverInfo,
			string serverCertificate,
			out MessageCollection messages
			);

		/// <summary>
		/// Delete an entry in the trusted server list
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="machineID">ID of the LinkedServer to be removed</param>
		/// <param name="forceDelete">whether the delete should happen even if a sync or log forwarding for the server is active</param>
		/// <param name="messages">Messages about the operation</param>
		/// <returns>True if the operation succeeds, false if not.</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		bool DeleteLinkedServer(
			string sessionID,
			Guid machineID,
			bool forceDelete,
			out MessageCollection messages
			);

		/// <summary>
		/// Fetch a formatted report containing diagnostic info about the controller
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="segments">segments of the report to generate (can report standard items and custom sections)</param>
		/// <param name="format">text | HTML</param>
		/// <returns>Formatted diagnostic report</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		string GetDiagnosticInformation(
			string sessionID,
			DiagnosticReportSegments segments,
			DiagnosticReportFormat format
			);

		/// <summary>
		/// Get service information
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <returns>Collection of service status objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<ServiceInfo> GetSystemServices(
			string sessionID
			);

		/// <summary>
		/// Get current server settings
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="fetchOptions">fetch options</param>
		/// <param name="serverSettings">Current server settings components. An object's child components are present in the collection, but are incomplete</param>
		/// <param name="canModify">true if this session's identity permits changes to server settings</param>
		/// <returns>Operation status</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void GetServerSettings(
			string sessionID,
			int fetchOptions,
			out ServerSettingsDTO serverSettings,
			out bool canModify
			);

		/// <summary>
		/// Save the current server settings
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="serverSettings">updated server configuration</param>
		/// <param name="auditRecord">audit information</param>
		/// <param name="updatedServerSettings">current server settings</param>
		/// <returns>Operation status</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void SaveServerSettings(
			string sessionID,
			ServerSettingsDTO serverSettings,
			ChangeLogParameters auditRecord,
			out ServerSettingsDTO updatedServerSettings
			);

		/// <summary>
		/// Perform a file browse on the server
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="root">root path</param>
		/// <param name="options">options controling how the file browse is performed</param>
		/// <param name="maximumDepth">maximum folder browse depth</param>
		/// <param name="fileFilters">semi-colon delimited list of filters for file names to include</param>
		/// <returns>Operation status and data, if the operation succeeds</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<DirectoryInfo> FileBrowse(
			string sessionID,
			string root, 
			FileBrowseOptions options,
			int maximumDepth,
			string fileFilters
			);

		/// <summary>
		/// Get a list of server  event logs supported by the current operating system version
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <returns>list of event logs</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<EventLog> GetEventLogs(
			string sessionID
			);

		/// <summary>
		/// Get a list of Tag target objects for a TagInformation
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="classID">Class of object for which Tag target objects should be fetched</param>
		/// <returns>List of TagInformation objects describing OID query parameters, script methods, and other properties of a target object</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<TagInformation> GetObjectTags(
			string sessionID,
			ClassID classID
			);

		/// <summary>
		/// Get a list of ServerLoadInfo for the current server
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="includeController">whether to fetch load info for the local controller</param>
		/// <param name="includeAgents">whether to fetch load info for any remote agents</param>
		/// <param name="agentOIDs">optional OIDs of remote agents for which load should be fetched. If null or an empty collection, all agents will be fetch, if includeAgents is true.</param>
		/// <returns>List of ServerLoadInfo</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<ServerLoadInfo> GetServerLoadInfo(
			string sessionID,
			bool includeController,
			bool includeAgents,
			Guid[] agentOIDs
			);

		/// <summary>
		/// Get a list of security certificates available on the server
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="credentialProfileOID">OID of profile to check for existing certificates</param>
		/// <param name="options">DTO fetch options</param>
		/// <returns>collection of SecurityCertificates; never null, but may be empty</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<SecurityCertificate> GetSecurityCertificates(
			string sessionID,
			OID credentialProfileOID, 
			int options
			);

		/// <summary>
		/// Generate a diagnostic report, and send to technical support via email or FTP
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="agentOID">the OID of a remote agent, to collect diagnostic report from it</param>
		/// <param name="info">DiagnosticSubmissionInformation - description of what components to send</param>
		/// <param name="message">Output - informational message about the operation</param>
		/// <returns>True if the submission was successfully sent, false on error</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		bool SendSupportFiles(
			string sessionID,
			Guid? agentOID,
			DiagnosticSubmissionInformation info,
			out string message
			);

		#endregion Server Information and Logon

		#region Job Information

		/// <summary>
		/// Fetch JobGroup records
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">name portion of group OID</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>JobGroup objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<JobGroupDTO> FetchJobGroupsForName(
			string sessionID,
			string name,
			int options,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch Job records in a group
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="groupOID">group OID for which jobs should be fetched</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Jobs in the group. The collection is sorted by job name before return</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<JobDTO> FetchJobsForGroup(
			string sessionID,
			OID groupOID,
			int options,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch JobGroup records in a group
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="groupOID">group OID for which child groups should be fetched</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Child groups of the requested group</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<JobGroupDTO> FetchJobGroupsForGroup(
			string sessionID,
			OID groupOID,
			int options,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch ObjectLookupInfo for Job records in a group
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="groupOID">An OID - group OIDs are the ultimate parent of a job id</param>
		/// <param name="recursive">If true, the server will recurse child groups and return any jobs there</param>
		/// <param name="requiredPermission">The server will only return ids for a requested permission</param>
		/// <returns>All matching job OIDs</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<OID> GetJobOIDsForGroup(
			string sessionID,
			OID groupOID,
			bool recursive,
			SecurityPermission requiredPermission
			);

		/// <summary>
		/// Fetch Job records
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">name of job to be fetched</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Job objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<JobDTO> FetchJobsForName(
			string sessionID,
			string name,
			int options,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch Job records
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="filter">Filter criteria container</param>
		/// <param name="fetchOptions">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Job objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<JobDTO> FetchJobsWithFilter(
			string sessionID,
			JobFetchFilter filter,
			int fetchOptions,
			int numberToFetch,
			ref uint cacheID
			);

		/// <summary>
		/// Fetch Job records, with only the requested fields populated.
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oids">OIDs of jobs to be fetched</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Job objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<JobDTO> FetchJobs(
			string sessionID,
			OID[] oids,
			int options,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch a tree of JobGroup objects, containing job objects and their shared schedules, but no custom scripts
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="baseGroupOID">starting group OID. If empty, the entire job tree is returned</param>
		/// <param name="recursive">should child groups be recursively fetched</param>
		/// <param name="includeGroups">should group memberhsip information be included</param>
		/// <param name="includeJobs">should job information be included</param>
		/// <returns>JobGroup object, containing child group and jobs in the requested tree</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		JobGroupDTO FetchJobTree(
			string sessionID,
			OID baseGroupOID,
			bool recursive,
			bool includeGroups,
			bool includeJobs
			);

		/// <summary>
		/// Fetch information about jobs and groups, for matching job and/or or group names. Information includes name, type and OID.
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">name to match, case insensitive "Like" semantics, with % as the wild card. No regex support.</param>
		/// <returns>collection of job lookup items, ordered by type and name, ascending.</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<JobLookupInfo> FetchJobLookup(
			string sessionID,
			string name
			);

		/// <summary>
		/// Server-side fastpath to fetch job tree data, very simplified
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="requiredPermission">Fetch objects that have at least the requested permission</param>
		/// <param name="includeGroupsWithNoJobs">Include groups that have no matching jobs</param>
		/// <param name="includeJobs">Include detailed job information in the job tree</param>
		/// <returns>JobGroup object, containing child group and jobs in the requested tree, with group and job permission</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		FastTreeGroup FetchFastJobTree(
			string sessionID,
			SecurityPermission requiredPermission,
			bool includeGroupsWithNoJobs,
			bool includeJobs
			);

		/// <summary>
		/// Set the HoldType flag on a job or group
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oid">targetted job or group</param>
		/// <param name="value">HoldType state</param>
		/// <param name="missedJobOptions">missed job check options</param>
		/// <param name="auditRecord">audit information</param>
		/// <param name="allowOverride">allow or disallow a child job or group (has an explicit hold override flag) to set it's hold state to inherit. Only used when value is not Inherit</param>
		/// <param name="inherit">HoldType state is set to Inherit in a chain, this specifies whether to change all child job HoldType values</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void SetHoldType(
			string sessionID,
			OID oid,
			HoldType value,
			MissedJobCheckOptions missedJobOptions,
			ChangeLogParameters auditRecord,
			bool? allowOverride = null,
			bool? inherit = null
			);

		/// <summary>
		/// Create a new execution for the requested job, and populate any resultant messages
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oid">OID of job to be executed</param>
		/// <param name="options">Options affecting the returned object</param>
		/// <param name="messages">Messages resulting from the operation</param>
		/// <param name="createdInstances">Collection of instances that were created, if the requested options resulted in their creation</param>
		/// <returns>True if the operation succeeds, false if not.</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		bool ExecuteJob(
			string sessionID,
			OID oid,
			JobExecutionOptions options,
			out MessageCollection messages,
			out DTOCollection<ExecutionHistoryItemDTO> createdInstances
			);

		/// <summary>
		/// Terminate a running instance of a job
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="jobOID">OID of job that will be terminated</param>
		/// <param name="options">Termination options</param>
		/// <param name="instanceID">0 to terminate all instances, non-zero to terminate a specific instance</param>
		/// <param name="agentOID">OID of agent running the job</param>
		/// <param name="reason">reason that instance was terminated</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void TerminateJob(
			string sessionID,
			OID jobOID,
			TerminationOptions options,
			int instanceID,
			OID agentOID,
			string reason
			);

		/// <summary>
		/// Release a waiting instance from it's waiting state, and allow it to run, or to error.
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="instanceOID">OID of waiting instance to be released</param>
		/// <param name="options">Release options</param>
		/// <param name="reason">reason that instance is being released</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void ReleaseWaitingInstance(
			string sessionID,
			OID instanceOID,
			int options,
			string reason
			);

		/// <summary>
		/// Clear all history for a specified job
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="jobOID">OID of job whose history should be cleared</param>
		/// <param name="options">flags controlling which history items are cleared</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void ClearJobHistory(
			string sessionID,
			OID jobOID,
			HistoryClearOptions options
			);

		/// <summary>
		/// Set comments for an instance
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oid">target instance</param>
		/// <param name="comments">comments to be set on the instance</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void SetInstanceComments(
			string sessionID,
			OID oid,
			string comments
			);

		/// <summary>
		/// Acknowledge status and cause codes for instance and sub-instances. Marks the sub-instances as complete.
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="instanceOIDs">instances - and any sub-instances of those OIDs - for which to acknowledge errors</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void AcknowledgeInstanceStatus(
			string sessionID,
			[MessageParameter(Name="oids")] OID[] instanceOIDs
			);

		/// <summary>
		/// Acknowledge all instances for a job
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="jobOIDs">jobs for which to acknowledge all instances</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void AcknowledgeAllInstances(
			string sessionID,
			OID[] jobOIDs
			);

		/// <summary>
		/// Manually override an instance status
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oid">OID of target instance</param>
		/// <param name="newStatus">new instance status</param>
		/// <param name="reason">reason for override</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void OverrideInstanceStatus(
			string sessionID,
			OID oid,
			JobState newStatus,
			string reason
			);

		/// <summary>
		/// Update the custom properties for a single (running) instance
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oid">OID of target instance</param>
		/// <param name="customProperties">new custom properties value for the object</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void UpdateInstanceCustomProperties(
			string sessionID,
			OID oid,
			string customProperties
			);

		/// <summary>
		/// Mark the provided log entries as acknowledged
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oids">OIDs of messages to acknowledge</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void AcknowledgeLogMessageStatus(
			string sessionID,
			OID[] oids
			);

		/// <summary>
		/// Fetch all of the job instances resulting from an execution request
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="executionRequestID">execution request ID</param>
		/// <returns>collection of ExecutionHistoryItemDTO</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<ExecutionHistoryItemDTO> GetInstancesForRequest(
			string sessionID,
			Guid executionRequestID
			);

		/// <summary>
		/// Fetch job execution times
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="queryParameters">parameters used to select jobs</param>
		/// <param name="startTime">the time from which jobs should be fetched</param>
		/// <param name="endTime">the time to which jobs should be fetched</param>
		/// <returns>Collection of JobExecutionTimes</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<JobExecutionTimes> GetJobExecutionTimes(
			string sessionID,
			JobQueryParameters queryParameters,
			DateTime startTime,
			DateTime endTime
			);

		/// <summary>
		/// Get all job and instance information used by the job monitor view
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="fetchOptions">options controlling fetch behavior</param>
		/// <param name="queryParameters">set of parameters used to control the server's object cache</param>
		/// <param name="startDate">first date and time to be returned</param>
		/// <param name="endDate">date and time till which jobs/instances are returned</param>
		/// <param name="lastDateAvailable">the time of the last instance being returned</param>
		/// <param name="lastFetchTime">Last fetch time for each type of job, used to only transfer job data that has been updated by the client. On output, contains the last time that the client was updated</param>
		/// <param name="scheduledExecutions">Expressions for job schedules for the requested jobs - instance schedules are part of the instance data</param>
		/// <param name="instances">all instances newer than the datetime cutoff for the requested jobs</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void GetJobMonitorData(
			string sessionID,
			int fetchOptions,
			InstanceQueryParameters queryParameters,
			DateTime startDate,
			DateTime endDate,
			out DateTime lastDateAvailable,
			ref DateTime? lastFetchTime,
			out ReadOnlyCollection<JobExecutionTimes> scheduledExecutions,
			out DTOCollection<ExecutionHistoryItemDTO> instances
			);

		/// <summary>
		/// Fetch a collection of jobs and links for a list of jobs. The client user must have 
		/// at least Read permission on the requested jobs for this call to succeed.
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="jobOIDs">OIDs of jobs to fetch</param>
		/// <param name="chainID">chain ID to fetch - optional for live jobs</param>
		/// <param name="jobs">all requested jobs</param>
		/// <param name="links">all requested job links</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void FetchJobChain(
			string sessionID,
			OID[] jobOIDs,
			Guid? chainID,
			out DTOCollection<JobDTO> jobs,
			out List<ObjectLinkInfo> links
			);

		/// <summary>
		/// Get trigger status for a job behind a trigger. If the trigger is not a JobTrigger (or if no OID is provided), the full state 
		/// of all job triggers is returned.
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="jobOID">OID of job to examine</param>
		/// <param name="triggerOID">OID of a trigger. Both jobOID and triggerOID cannot be empty</param>
		/// <returns>Collection of relevant TriggerStatusDTOs</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<TriggerStatusDTO> GetTriggerStatus(
			string sessionID,
			OID jobOID,
			OID triggerOID
			);

		/// <summary>
		/// Resynchronize an existing job group or job with its corresponding Job Control
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="jobOIDs">OIDs of jobs for which to resync or load schedule information</param>
		/// <param name="options">ADTJobResyncOptions value</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void ResyncJob(
			string sessionID,
			OID[] jobOIDs,
			int options
			);

		#endregion Job Information

		#region Object Information

		/// <summary>
		/// Commit a set of updated objects, and delete all objects in a list of deletions
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="ObjectsToSave">objects to be saved</param>
		/// <param name="OIDSToDelete">objects to be deleted</param>
		/// <param name="auditRecords">audit information for the operations</param>
		/// <returns>updated saved objects, in the same order as they were received in the call</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<DTOBase> CommitUnitOfWork(
			string sessionID,
			DTOCollection<DTOBase> ObjectsToSave,
			List<OID> OIDSToDelete,
			List<ChangeLogParameters> auditRecords
			);

		/// <summary>
		/// Create a snapshot of current persisted object state
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="objectsToSnapshot">objects to snapshot</param>
		/// <param name="auditRecords">audit records - must equal the number of objects in objectsToSnapshot</param>
		/// <param name="messages">Output - MessageCollection, containing any messages on status</param>
		/// <returns>true if the snapshot operation succeeds, false if any errors occur</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		bool CreateObjectSnapshots(
			string sessionID,
			List<OID> objectsToSnapshot,
			List<ChangeLogParameters> auditRecords,
			out MessageCollection messages
			);

		/// <summary>
		/// Fetch any type of an object, and one level of it's tree. All returned objects are checkout-locked for the session. Expected 
		/// to be used during GUI save operations, to provide any checked out instances on the client for consistency.
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="OID">OID of target object</param>
		/// <param name="options">DTO fetch options</param>
		/// <returns>DTOCollection containing the requested object and its tree</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<DTOBase> FetchObject(
			string sessionID,
			OID OID,
			int options
			);

		/// <summary>
		/// Bulk fetch objects by OID. Does not take checkout-locks on the results, and no tree information is returned.
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oids">OIDs of target objects</param>
		/// <param name="options">DTO fetch options</param>
		/// <returns>DTOCollection containing the requested objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<DTOBase> FetchObjects(
			string sessionID,
			OID[] oids,
			int options
			);

		/// <summary>
		/// Get permission information for an object
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oid">target object</param>
		/// <param name="directPermissions">permissions defined directly on the object</param>
		/// <param name="inheritedPermissions">inherited permissions from parent objects</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void GetObjectPermissions(
			string sessionID, 
			OID oid,
			out DTOCollection<AccessControlEntryDTO> directPermissions,
			out DTOCollection<AccessControlEntryDTO> inheritedPermissions
			);

		/// <summary>
		/// Fetch a formatted report containing permission information for an object
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="objectOID">OID of target object</param>
		/// <param name="loginOID">OID of security login to analyze. If empty analyze the current login</param>
		/// <param name="options">options controlling the report content</param>
		/// <returns>Formatted permission text report</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		string GetPermissionReport(
			string sessionID, 
			OID objectOID,
			OID loginOID,
			int options
			);
		
		/// <summary>
		/// Reset the state of an object (like a hung instance)
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oid">oid of object to reset</param>
		/// <param name="options">reset options</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void ResetObjectState(
			string sessionID,
			OID oid,
			int options
			);

		/// <summary>
		/// Fetch the effective permissions for the current user, on a collection of objects
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oids">OIDs of objects to fetch</param>
		/// <returns>all permission bits for the current user, on each object</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		Dictionary<OID,int[]> GetObjectEffectivePermissions(
			string sessionID,
			OID[] oids
			);

		/// <summary>
		/// Fetch the description of a managed object. Description algorithms are part of the server, and are implemented 
		/// in adTempus.Core.PersistedObjectShell. 
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="targetComputerName">If provided, the caller's current application machine name. Used to generate relative paths if the application name sent in the request is fully qualified.</param>
		/// <param name="oid">object to fetch</param>
		/// <returns>description string for the object</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		string GetDescriptionForObject(
			string sessionID,
			OID oid,
			string targetComputerName
			);

		/// <summary>
		/// Validate a collection of objects, and any object children.
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="objectsToValidate">objects to validate. Must contain at least one object (the root) and may contain child objects as well as member objects</param>
		/// <returns>A collection of Message objects, containing any messages associated with the objects. Validation failure results in Error messages</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		MessageCollection ValidateObjects(
			string sessionID,
			DTOCollection<DTOBase> objectsToValidate
			);

		/// <summary>
		/// Check if an object of the requested class can be created under the requested parent
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="cid">class ID of the proposed new object</param>
		/// <param name="parentOID">OID of the new object's parent</param>
		/// <returns>true if the object provided (basic state) would be allowed by the host server, false if not</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		bool CanCreateObject(
			string sessionID,
			int cid,
			OID parentOID
			);

		/// <summary>
		/// Create an unsaved object with default states
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="cid">ClassID</param>
		/// <param name="parentOID">OID of parent group (if any), relevant when inserting jobs and declaration that can be attached to a specific group</param>
		/// <returns>New instance of the requested type</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<DTOBase> CreateObject(
			string sessionID,
			int cid,
			OID parentOID
			);

		/// <summary>
		/// Make a duplicate of an existing object
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oid">OID of object to duplicate</param>
		/// <returns>Collection of duplicated DTOs, with new names and empty OIDs</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<DTOBase> DuplicateObject(
			string sessionID,
			OID oid
			);

		/// <summary>
		/// Find all references to an object
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oid">oid of object for which references should be fetched</param>
		/// <param name="referencesToFetch">reference names to fetch - determined by ADTObject-derived classes '.GetReferences()'</param>
		/// <param name="returnObjects">return objects (as opposed to just returning a collection of referring OIDs)</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="referencesToIgnore">OIDs to ignore when returning references</param>
		/// <returns>results - either a list of OIDs or a list of DTOs</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		FindReferenceResults GetObjectReferences(
			string sessionID,
			OID oid,
			string[] referencesToFetch,
			bool returnObjects,
			int options,
			OID[] referencesToIgnore = null
			);

		/// <summary>
		/// Replace references to an object on other objects
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="oid">oid of object for which references should be removed</param>
		/// <param name="referencesToFetch">reference names to fetch - determined by ADTObject-derived classes '.GetReferences()'</param>
		/// <param name="returnObjects">return objects (as opposed to just returning a collection of referring OIDs)</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="objectsToReplaceIn">objects in which to replace references to current oid. If already fetched, these OIDs will be ignored in references and objects returned (and not saved).</param>
		/// <param name="replacementObjectOID">OID with which to replace references</param>
		/// <param name="saveChanges">update the object references. If false, this method becomes a synonym for GetObjectReferences</param>
		/// <param name="changeLogParms">audit record</param>
		/// <returns>results - either a list of OIDs or a list of DTOs</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		FindReferenceResults ReplaceObjectReferences(
			string sessionID,
			OID oid,
			string[] referencesToFetch,
			bool returnObjects,
			int options,
			OID[] objectsToReplaceIn,
			OID replacementObjectOID,
			bool saveChanges,
			ChangeLogParameters changeLogParms
			);

		/// <summary>
		/// Fetch a credential profile, used for job execution and agent authentication
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="profileType">type of credential profile</param>
		/// <param name="profileSelector">profile name</param>
		/// <param name="userID">if true, then the profileSelector is the profile user ID and userID is also supplied</param>
		/// <returns>credential profile as a DTO</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		CredentialProfileDTO FetchCredentialProfile(
			string sessionID,
			string userID,
			string profileType,
			string profileSelector
			);

		/// <summary>
		/// Fetch all credential profiles matching a specified name and type
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="profileType">adTempus (logon user profile), controller (service logon AND machine profile authentication), agent (service logon AND machine profile authentication), task (task authentication) or mail</param>
		/// <param name="profileSelector">profile name, or empty to fetch all profiles of the requested type</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Credential profile collection</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<CredentialProfileDTO> FetchCredentialProfiles(
			string sessionID,
			string profileType,
			string profileSelector,
			int options,
			int numberToFetch,
			ref uint cacheID);
		
		/// <summary>
		/// Change the password on a credential profile
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="profileOID">OID of target credential profile</param>
		/// <param name="oldPasswordEncrypted">current password, encrypted with the current session encryption key</param>
		/// <param name="newPasswordEncrypted">new password, encrypted with the current session encryption key</param>
		/// <param name="passwordExpirationDate">optional new expiration date</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void ChangeCredentialProfilePassword(
			string sessionID,
			OID profileOID,
			string oldPasswordEncrypted,
			string newPasswordEncrypted,
			DateTime? passwordExpirationDate
			);

		/// <summary>
		/// Verify that a password provided is the same as the profile's current password, and optionally add profile access
		/// permission for the current user/defined groups.
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="profileOID">OID of target credential profile</param>
		/// <param name="passwordToTestEncrypted">password under test, encrypted with the current session encryption key</param>
		/// <param name="addPermission">whether to add permission if the test password is correct</param>
		/// <returns>True if the provided password matches the specified profile, false if not</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		bool VerifyCredentialProfilePassword(
			string sessionID,
			OID profileOID,
			string passwordToTestEncrypted,
			bool addPermission
			);

		/// <summary>
		/// Check that a set of login credentials are valid (including password)
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="serverName">name of server to target, or empty to target the current server</param>
		/// <param name="userID">userID to validate</param>
		/// <param name="passwordEncrypted">password to validate for the provided user ID</param>
		/// <param name="messages">MessageCollection providing additional information about the prompt</param>
		/// <returns>true if the provided login credentials are valid, false it not.</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		bool ValidateLoginCredentials(
			string sessionID,
			string serverName,
			string userID,
			string passwordEncrypted,
			out MessageCollection messages
			);

		#endregion Object Information

		#region Log entries and Job History information

		/// <summary>
		/// Fetch Log Message entries
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="parameters">query parameters</param>
		/// <returns>query results, if the operation succeeds</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<LogMessageDTO> FetchLogMessages(
			string sessionID,
			LogQueryParameters parameters
			);

		/// <summary>
		/// Fetch Log Message entries, and a total number of available records
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="parameters">query parameters</param>
		/// <param name="recordCount">number of available records, on output</param>
		/// <returns>query results, if the operation succeeds</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<LogMessageDTO> FetchLogMessagesWithRecordCount(
			string sessionID,
			LogQueryParameters parameters,
			out int recordCount
			);

		/// <summary>
		/// Count log entries matching parameters
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="parameters">query parameters</param>
		/// <returns>Count of messages matching the requested parameters</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		int CountLogMessages(
			string sessionID,
			LogQueryParameters parameters
			);

		/// <summary>
		/// Fetch ExecutionHistoryItemDTO records
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="parameters">query parameters</param>
		/// <returns>query results, if the operation succeeds</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<ExecutionHistoryItemDTO> FetchJobHistory(
			string sessionID,
			InstanceQueryParameters parameters
			);

		/// <summary>
		/// Fetch ExecutionHistoryItemDTO records, and a total number of available records
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="parameters">query parameters</param>
		/// <param name="recordCount">number of available records, on output</param>
		/// <returns>query results, if the operation succeeds</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<ExecutionHistoryItemDTO> FetchJobHistoryWithRecordCount(
			string sessionID,
			InstanceQueryParameters parameters,
			out int recordCount
			);

		/// <summary>
		/// Count job instances matching parameters
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="parameters">query parameters</param>
		/// <returns>Count of messages matching the requested parameters</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		int CountJobHistory(
			string sessionID,
			InstanceQueryParameters parameters
			);

		/// <summary>
		/// Fetch instances and messages
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="historyParameters">instance query parameters</param>
		/// <param name="logParameters">query parameters</param>
		/// <param name="history">instance query results</param>
		/// <param name="messages">log message query results</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void FetchJobHistoryAndMessages(
			string sessionID,
			InstanceQueryParameters historyParameters,
			LogQueryParameters logParameters,
			out DTOCollection<ExecutionHistoryItemDTO> history,
			out DTOCollection<LogMessageDTO> messages
			);

		#endregion Log entries and Job History information

		#region Service Provider and Notification Objects
		/// <summary>
		/// Fetch a messaging service provider by name
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">name of the provider</param>
		/// <returns>DTO message service provider</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		MessagingServiceProviderDTO FetchMessagingServiceProvider(
			string sessionID,
			string name);

		/// <summary>
		/// Fetch MessagingServiceProvider DTOs
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="providerTypes">provider types to include (can be all provider types)</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Messaging service providers</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<MessagingServiceProviderDTO> FetchMessagingServiceProviders(
			string sessionID,
			MessagingServiceType[] providerTypes,
			int options,
			int numberToFetch,
			ref uint cacheID
			);

		/// <summary>
		/// Test a messaging service provider object
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="provider">provider object to test</param>
		/// <param name="testData">Recipient address or phone number - the data used to send the notification</param>
		/// <returns>success results, to display in a message dialog</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		MessageCollection TestMessagingServiceProvider(
			string sessionID,
			MessagingServiceProviderDTO provider,
			string testData
			);

		/// <summary>
		/// Fetch NotificationRecipient objects by type
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="selelectionTypes">recipient types</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>NotificationRecipient objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<NotificationRecipientDTO> FetchNotificationRecipients(
			string sessionID,
			NotificationRecipientType[] selelectionTypes,
			int options,
			int numberToFetch,
			ref uint cacheID
			);

		/// <summary>
		/// Fetch NotificationRecipient records for an address, be it SMS or e-mail
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="addressType">address type</param>
		/// <param name="address">address to search for. Only members of NotificationIndividual will have addresses.</param>
		/// <returns>Matching NotificationRecipient objects (can be any type)</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<NotificationRecipientDTO> FetchNotificationRecipientsForAddress(
			string sessionID,
			NotificationAddressType addressType,
			string address
			);

		/// <summary>
		/// Fetch NotificationGroup object, by name
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">name of notification group</param>
		/// <returns>NotificationGroup object, or null if the object can't be found by name</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		NotificationGroupDTO FetchNotificationGroup(
			string sessionID,
			string name
			);

		/// <summary>
		/// Fetch NotificationIndividual record by name
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">name of recipient to find</param>
		/// <returns>NotificationIndividual object, or null if the object can't be found by name</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		NotificationIndividualDTO FetchNotificationIndividual(
			string sessionID,
			string name
			);

		#endregion Service Provider and Notification Objects

		#region Agent, Script and Schedule Objects

		/// <summary>
		/// Fetch RemoteAgents
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>RemoteAgent objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<RemoteAgentDTO> FetchRemoteAgents(
			string sessionID,
			int options,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch a remote agent
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">agent name</param>
		/// <returns>RemoteAgent object, or null if the object can't be found by name</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		RemoteAgentDTO FetchRemoteAgent(
			string sessionID,
			string name
			);

		/// <summary>
		/// Fetch a shared script object. Returned objects are checkout-locked to the current user/session
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">name in full OID format - can contain multiple levels</param>
		/// <returns>DTO script object</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ScriptDTO FetchSharedScript(
			string sessionID,
			string name);

		/// <summary>
		/// Fetch SharedScript objects
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="languages">languages to include (can be all languages)</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Scripts</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<ScriptDTO> FetchSharedScripts(
			string sessionID,
			string[] languages,
			int options,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch a shared script library. Returned objects are checkout-locked to the current user/session
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">library name</param>
		/// <returns>DTO script library object</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ScriptLibraryDTO FetchScriptLibrary(
			string sessionID,
			string name);

		/// <summary>
		/// Fetch ScriptLibrary objects
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="languages">languages to include (can be all languages)</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Script libraries</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<ScriptLibraryDTO> FetchScriptLibraries(
			string sessionID,
			string[] languages,
			int options,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Validate a shared script object
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="script">script object to validate</param>
		/// <param name="credentialProfileOID">OID of credential profile to use for remote execution of scripts. Required for agent execution - scripts will default to the Controller hosted on the server.</param>
		/// <returns>passing grades, or status with errors</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		MessageCollection ValidateScript(
			string sessionID,
			ScriptDTO script,
			OID credentialProfileOID);

		/// <summary>
		/// Test a shared script object, and compile the script if it is an incremental change
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="script">script object to test</param>
		/// <param name="credentialProfileOID">OID of credential profile to use for remote execution of scripts. Required for agent execution - scripts will default to the Controller hosted on the server.</param>
		/// <returns>success results, to display in a message dialog</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		MessageCollection TestScript(
			string sessionID,
			ScriptDTO script,
			OID credentialProfileOID);

		/// <summary>
		/// Validate a shared script library object
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="library">script library object to validate</param>
		/// <param name="credentialProfileOID">OID of credential profile to use for remote execution of scripts. Required for agent execution - scripts will default to the Controller hosted on the server.</param>
		/// <returns>passing grades, or status with errors</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		MessageCollection ValidateScriptLibrary(
			string sessionID,
			ScriptLibraryDTO library,
			OID credentialProfileOID);

		/// <summary>
		/// Fetch a shared schedule object
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">schedule name in full OID format - can contain multiple levels</param>
		/// <returns>DTO schedule object</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		SharedScheduleDTO FetchSharedSchedule(
			string sessionID,
			string name);

		/// <summary>
		/// Fetch SharedSchedule objects
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Schedules</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<SharedScheduleDTO> FetchSharedSchedules(
			string sessionID,
			int options,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch a holiday set object
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">holiday set name</param>
		/// <returns>DTO schedule object</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		SharedScheduleDTO FetchHolidaySet(
			string sessionID,
			string name);

		/// <summary>
		/// Fetch HolidaySet objects
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Schedules</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<SharedScheduleDTO> FetchHolidaySets(
			string sessionID,
			int options,
			int numberToFetch,
			ref uint cacheID);

		#endregion
		
		#region Import / Export functionality

		/// <summary>
		/// Export server data to XML, and provide a fileID for accessing resultant data 
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="options">parameters controling export behavior</param>
		/// <param name="fileID">on success, this parameter contains a file identifier for accessing the result file. If the exported data is small, the service returns an empty fileID, and MessageCollection.XMLText becomes available</param>
		/// <param name="messages">Output - MessageCollection, containing any messages on errors. If a parameter conflict occurs, it is recorded in MessageCollection.XMLText, and the operation fails</param>
		/// <returns>true if the export operation succeeds, false if any errors occur</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		bool ExportData(
			string sessionID,
			ExportOptions options,
			out string fileID,
			out MessageCollection messages
			);

		/// <summary>
		/// Parse import data and return information about it to the user
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="fileID">file ID to parse and analyze. If the import data is small, and the fileID was emmitted as a MessageCollection.XMLText, this parameter can be an empty string</param>
		/// <param name="options">options controling the import behavior (or any import analysis behavior)</param>
		/// <param name="fileInformation">output - contains information about objects types and counts, escrow, and version info</param>
		/// <param name="messages">output - importation messages, if the operation fails</param>
		/// <returns>true if the import operation succeeds, false if an error occurs</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		bool ParseImportData(
			string sessionID,
			string fileID,
			ImportOptions options,
			out ImportFileInformation fileInformation,
			out MessageCollection messages
			);

		/// <summary>
		/// Import data into the database, or perform a dry-run analysis of effective import state. If an escrow password is required and not provided, 
		/// ImportResult.EscrowPasswordRequired is returened
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="fileID">file ID to parse and analyze. If the import data is small, and the fileID was emmitted as a MessageCollection.XMLText, this parameter can be an empty string</param>
		/// <param name="options">options controling the import behavior (or any import analysis behavior)</param>
		/// <param name="importedObjects">imported objects, a subset of the objects contained in the import file</param>
		/// <param name="objectComparisons">contains comparison information for objects - some comparison operations already exist in the database, partial imports do not contain all comparison operations called for by the import file</param>
		/// <param name="messages">output - importation messages, if the operation fails</param>
		/// <returns>importation result</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ImportResult ImportData(
			string sessionID,
			string fileID,
			ImportOptions options,
			out ObjectImportResultCollection importedObjects,
			out ReadOnlyCollection<ObjectComparison> objectComparisons,
			out MessageCollection messages
			);

		#endregion Import / Export functionality

		#region Security Information

		/// <summary>
		/// Fetch SecurityLogin records
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="includePermissions">include permissions for fetched logins</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>SecurityLogin objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<SecurityLoginDTO> FetchSecurityLogins(
			string sessionID,
			int options,
			bool includePermissions,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch SecurityLogin records based on login type (of member objects)
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="types">login types to fetch</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="includePermissions">include permissions for fetched logins</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>SecurityLogin objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<SecurityLoginDTO> FetchSecurityLoginsOfType(
			string sessionID,
			LoginType[] types,
			int options,
			bool includePermissions,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch a DTO SecurityLogin
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">login name - may contain multiple levels</param>
		/// <returns>SecurityLogin</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		SecurityLoginDTO FetchSecurityLogin(
			string sessionID,
			string name);

		/// <summary>
		/// Fetch SecurityRole records
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="includePermissions">include permissions for fetched roles</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>SecurityRole objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<SecurityRoleDTO> FetchSecurityRoles(
			string sessionID,
			int options,
			bool includePermissions,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch SecurityEntity records
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="includePermissions">include permissions for fetched roles</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>SecurityEntity objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<SecurityEntityDTO> FetchSecurityEntities(
			string sessionID,
			int options,
			bool includePermissions,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch a DTO SecurityRole
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">role name - may contain multiple levels</param>
		/// <returns>SecurityRole</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		SecurityRoleDTO FetchSecurityRole(
			string sessionID,
			string name);

		/// <summary>
		/// Fetch members of a role
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="roleOID">role OID</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Collection of security entities</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<SecurityEntityDTO> FetchMembersForRole(
			string sessionID,
			OID roleOID,
			int options,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Fetch AccessControlEntity records that reference a SecurityEntity. This does not get any other permissions related to a SecurityEntity
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="securityEntityOID">OID of security entity for which ACE sets should be fetched</param>
		/// <returns>Collection of AccessControlEntry records related to the security entity</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<AccessControlEntryDTO> FetchSecurityEntityAces(
			string sessionID,
			OID securityEntityOID
			);

		#endregion Security Information

		#region Object Comparison and Auditing

		/// <summary>
		/// Create a full snapshot of a set of current objects, including related objects 
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="objectsToSnapshot">objects to snapshot</param>
		/// <param name="label">snapshot label</param>
		/// <param name="comments">snapshot comments</param>
		/// <param name="messages">Output - MessageCollection, containing any messages on status</param>
		/// <returns>true if the snapshot operation succeeds, false if any errors occur</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		bool CreateDataSnapshot(
			string sessionID,
			List<OID> objectsToSnapshot,
			string label,
			string comments,
			out MessageCollection messages
			);

		/// <summary>
		/// Query the change log, based on query parameters
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="parameters">query parameters</param>
		/// <returns>collection of log entries</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<ObjectChangeLogDTO> QueryChangeLog(
			string sessionID,
			ChangeLogQueryParameters parameters
			);

		/// <summary>
		/// Compare an object to a snapshot
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="objectToCompare">object to compare and reconcile</param>
		/// <param name="snapshotID">snapshot ID to which the objectToCompare should be compared</param>
		/// <param name="messages">Output - MessageCollection, containing any messages on status</param>
		/// <returns>ObjectComparison objects representing a full tree of the difference in snapshot v.current object state</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<ObjectComparison> CompareObjectToSnapshot(
			string sessionID,
			ADTObjectDTO objectToCompare,
			Guid snapshotID,
			out MessageCollection messages
			);

		/// <summary>
		/// Compare an object to another object (of the same type)
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="sourceVersion">source of the comparison (first version, or "-")</param>
		/// <param name="targetVersion">target of the comparison (second version, or "+")</param>
		/// <param name="messages">Output - MessageCollection, containing any messages on status</param>
		/// <returns>ObjectComparison objects representing a full tree of the difference of source versus target object state</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<ObjectComparison> CompareObjectToObject(
			string sessionID,
			ADTObjectDTO sourceVersion,
			ADTObjectDTO targetVersion,
			out MessageCollection messages
			);

		/// <summary>
		/// Compare the current state of an object to a snapshot
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="objectToCompare">object to compare and reconcile</param>
		/// <param name="snapshotID">snapshot ID to which the objectToCompare should be compared</param>
		/// <param name="messages">Output - MessageCollection, containing any messages on status</param>
		/// <returns>ObjectComparison objects representing a full tree of the difference in snapshot v.current object state</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<ObjectComparison> CompareCurrentToSnapshot(
			string sessionID,
			OID objectToCompare,
			Guid snapshotID,
			out MessageCollection messages
			);

		/// <summary>
		/// Produce a list of ObjectComparison - changes to an object between two snapshots
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="objectToCompare">object to compare and reconcile</param>
		/// <param name="sourceSnapshotID">snapshot ID of the source snapshot for the comparison</param>
		/// <param name="targetSnapshotID">snapshot ID of the target snapshot for the comparison</param>
		/// <param name="messages">Output - MessageCollection, containing any messages on status</param>
		/// <returns>ObjectComparison objects representing a full tree of the difference in snapshot v.snapshot object state</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<ObjectComparison> CompareSnapshotToSnapshot(
			string sessionID,
			OID objectToCompare,
			Guid sourceSnapshotID,
			Guid targetSnapshotID,
			out MessageCollection messages
			);

		/// <summary>
		/// Get a list of object changes between a snapshot date and the current time. Also provides source ChangeLog for the requested snapshot ID.
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="objectToCompare">object to compare and reconcile</param>
		/// <param name="snapshotID">snapshot ID to which the objectToCompare should be compared</param>
		/// <param name="messages">Output - MessageCollection, containing any messages on status</param>
		/// <param name="sourceChangeLog">Source data snapshot ChangeLog object for additional information about the comparison</param>
		/// <returns>ObjectComparison objects representing a full tree of the difference in snapshot v.current object state</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<ObjectComparison> GetSnapshotChanges(
			string sessionID,
			OID objectToCompare,
			Guid snapshotID,
			out MessageCollection messages,
			out ObjectChangeLogDTO sourceChangeLog
			);

		/// <summary>
		/// Fetch DTOs from a snapshot
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="objectToView">object to fetch from the snapshot</param>
		/// <param name="snapshotID">snapshot ID to from which to fetch</param>
		/// <param name="messages">Output - MessageCollection, containing any messages on status</param>
		/// <returns>One or more DTOs, current version of an owned object is returned, with previous snapshot returned as a parent object. This allows compare-with-current for owned objects.</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<ADTObjectDTO> ViewObjectFromSnapshot(
			string sessionID,
			OID objectToView,
			Guid snapshotID,
			out MessageCollection messages
			);

		/// <summary>
		/// Return the collection of job date and times that fall within the defined start time and end time
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="targetObject">shared schedule to evaluate</param>
		/// <param name="startTime">start time for the period of interest</param>
		/// <param name="endTime">end time for the period of interest</param>
		/// <returns>all dates with dates and times that the job at OID is estimated to run</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<ScheduleMatchDate> GetScheduleDatesForSharedSchedule(
			string sessionID,
			SharedScheduleDTO targetObject,
			DateTime startTime,
			DateTime endTime
			);

		/// <summary>
		/// Return the collection of job date and times that fall within the defined start time and end time
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="targetObject">date criterion to evaluate</param>
		/// <param name="startTime">start time for the period of interest</param>
		/// <param name="endTime">end time for the period of interest</param>
		/// <returns>all dates with dates and times that the job at OID is estimated to run</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<ScheduleMatchDate> GetScheduleDatesForDateCriterion(
			string sessionID,
			DateCriterionDTO targetObject,
			DateTime startTime,
			DateTime endTime
			);

		/// <summary>
		/// Return the collection of date and time ranges covered by an exclusion period within the defined start time and end time
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="targetObject">exclusion period to evaluate</param>
		/// <param name="startDateTime">start time for the period of interest</param>
		/// <param name="endDateTime">end time for the period of interest</param>
		/// <returns>date and time ranges of the exclusion period</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ReadOnlyCollection<DateTimeRange> GetRangesForExclusionPeriod(
			string sessionID,
			ExclusionPeriodDTO targetObject,
			DateTime startDateTime,
			DateTime endDateTime
			);

		#endregion Object Comparison and Auditing

		#region File Service Provider functionality

		/// <summary>
		/// Fetch a file service provider object by name
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">name of the provider</param>
		/// <returns>DTO file service provider</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		FileServiceProviderDTO FetchFileServiceProvider(
			string sessionID,
			string name
			);

		/// <summary>
		/// Fetch FileServiceProvider DTOs based on provider type
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="providerTypes">requested provider types. If the array is null, all types are returned</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>File service providers</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<FileServiceProviderDTO> FetchFileServiceProviders(
			string sessionID,
			string[] providerTypes,
			int options,
			int numberToFetch,
			ref uint cacheID
			);

		/// <summary>
		/// Test a file service provider object
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="provider">provider object to test</param>
		/// <param name="testData">Server name or directory for the provider object</param>
		/// <returns>success results, to display in a message dialog</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		MessageCollection TestFileServiceProvider(
			string sessionID,
			FileServiceProviderDTO provider,
			string testData
			);

		#endregion File Service Provider functionality

		#region Service Provider and Notification Objects

		/// <summary>
		/// Search for the contents of a search term and do replacement. 
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="options">ObjectSearchOptions - options controling the search/replace behavior</param>
		/// <param name="results">On output, a collection of SearchReplaceResult objects describing the objects in which the term was found and, if the operation was a replacement, the changes made to those objects.</param>
		/// <param name="foundDTOs">On output, a collection of found objects, which come back in OID-checkout status</param>
		/// <param name="messages">status messages resulting from the operation</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void SearchAndReplace(
			string sessionID,
			ObjectSearchOptions options,
			out ReadOnlyCollection<SearchReplaceResult> results,
			out DTOCollection<ADTObjectDTO> foundDTOs,
			out MessageCollection messages
			);

		/// <summary>
		/// Test a database connection
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="settings">Database connection settings</param>
		/// <returns>Collection of messages. Message.Text is set to the test query if multiple queries fail and only one can be shown on the UI.</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		MessageCollection TestDatabaseConnection(
			string sessionID,
			DatabaseConnectionSettings settings
			);

		/// <summary>
		/// Fetch AlertNotificationRule objects, including all triggers that exactly match the notification rules
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="options">DTO fetch options</param>
		/// <returns>matching AlertNotificationRule objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<AlertNotificationRuleDTO> FetchAlertNotificationRules(
			string sessionID,
			int options
			);

		/// <summary>
		/// Generate a diagnostic report for a set of objects
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="objectOIDs">Collection of OIDs for which to generate the report</param>
		/// <param name="options">DiagnosticInformationReportOptions</param>
		/// <returns>Report of requested objects</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		string GetDiagnosticData(
			string sessionID,
			OID[] objectOIDs,
			int options
			);

		/// <summary>
		/// Fetch ExclusionPeriod object by name.
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">name of exclusion period</param>
		/// <returns>ExclusionPeriod object, or null if the object can't be found by name</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		ExclusionPeriodDTO FetchExclusionPeriod(
			string sessionID,
			string name
			);

		/// <summary>
		/// Fetch all ExclusionPeriod objects on the system
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <returns>collection of exclusion periods</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<ExclusionPeriodDTO> FetchExclusionPeriods(
			string sessionID
			);

		/// <summary>
		/// Find variable and inline function references in objects
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="options">TokenSearchOptions - options controling the search behavior</param>
		/// <param name="objectsToSearch">objects in which to search for references, null for all objects</param>
		/// <param name="results">On output, a collection of TokenFindResult objects describing the objects in which references were found.</param>
		/// <param name="foundDTOs">On output, a collection of found objects, which come back in OID-checkout status</param>
		/// <param name="messages">status messages resulting from the operation</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void FindVariablesAndInlineFunctions(
			string sessionID,
			TokenSearchOptions options,
			[CanBeNull] DTOCollection<ADTObjectDTO> objectsToSearch,
			out ReadOnlyCollection<TokenFindResult> results,
			out DTOCollection<ADTObjectDTO> foundDTOs,
			out MessageCollection messages
			);

		/// <summary>
		/// Fetch a JobQueue object
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="name">queue name</param>
		/// <returns>Queue</returns>
		[OperationContract]
		[FaultContract(typeof (Shared.Message))]
		JobQueueDTO FetchJobQueue(
			string sessionID,
			string name);

		/// <summary>
		/// Fetch JobQueue objects
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <param name="includeStatistics">include queue execution statistics. Only available if the full controller has loaded the DTOs (to prevent chargebacks in inactive controllers) and not available for system queues</param>
		/// <returns>Queues</returns>
		[OperationContract]
		[FaultContract(typeof (Shared.Message))]
		DTOCollection<JobQueueDTO> FetchJobQueues(
			string sessionID,
			int options,
			int numberToFetch,
			ref uint cacheID,
			bool includeStatistics);

		/// <summary>
		/// Fetch Job records in a queue
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="queueOID">queue OID for which jobs should be fetched</param>
		/// <param name="options">DTO fetch options</param>
		/// <param name="numberToFetch">number of records to fetch. If 0, all matching rows are returned</param>
		/// <param name="cacheID">cache ID. On input, the server's cache ID. On output, the current cache ID for the client's query (or zero if the client's data is up to date)</param>
		/// <returns>Jobs in the queue. The collection is sorted by job name before return</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		DTOCollection<JobDTO> FetchJobsForQueue(
			string sessionID,
			OID queueOID,
			int options,
			int numberToFetch,
			ref uint cacheID);

		/// <summary>
		/// Update the order of one or more queued instances
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="updates">collection of updates to be executed - must be a sorted collection of all instances from a single queue</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void UpdateQueueOrder(
			string sessionID,
			QueueOrderUpdate[] updates);

		/// <summary>
		/// Resynchronize a remote agent
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="agentOID">remote agent OID</param>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		void ResyncRemoteAgent(
			string sessionID,
			Guid agentOID
			);

		/// <summary>
		/// Upgrade agent software
		/// </summary>
		/// <param name="sessionID">an existing session ID</param>
		/// <param name="agentsToUpdate">OIDs of remote agents to be updated. If an empty collection, all agents will be updated.</param>
		/// <param name="options">AgentUpdateOptions</param>
		/// <param name="messages">messages resulting from the operation</param>
		/// <returns>False if any updates encounter an error, true if all requests succeed. Some non-error messages are possible with a successful operation, so the Messages collection is always returned.</returns>
		[OperationContract]
		[FaultContract(typeof(Shared.Message))]
		bool UpdateAgents(
			string sessionID, 
			Guid[] agentsToUpdate, 
			AgentUpdateOptions options,
			out MessageCollection messages
			);
		
		#endregion Service Provider and Notification Objects
	}
}
