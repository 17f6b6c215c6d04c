// Stands in for the scheduler server. It hosts the client contract (IClientServices) over net.tcp
// on 127.0.0.1, with the transport's reference-preserving serializer and resolver applied as the
// client applies them, and keeps the objects it is given in memory. Logon, storing
// (CommitUnitOfWork), CreateObject and the fetches the client makes (jobs, job history, job links,
// objects, security entities and their entries) work on that store; every other operation throws
// NotSupportedException (StandInServer.NotSupported.cs).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using System.ServiceModel.Description;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Transport;

namespace SchedulerServer
{
    /// <summary>
    /// An in-memory scheduler server: <see cref="Start"/> it, <see cref="Store"/> objects (or let a
    /// client commit them), and connect a client to 127.0.0.1 at <see cref="Port"/>.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, IncludeExceptionDetailInFaults = true)]
    public partial class StandInServer : IClientServices, IDisposable
    {
        private readonly Dictionary<Guid, ADTObjectDTO> store = new Dictionary<Guid, ADTObjectDTO>();
        private readonly HashSet<string> sessions = new HashSet<string>();
        private ServiceHost host;

        /// <summary>
        /// A server that reports this computer's name and the instance name "default".
        /// </summary>
        public StandInServer()
        {
            HostComputer = Environment.MachineName;
            InstanceName = "default";
        }

        /// <summary>
        /// The computer name the server reports at logon.
        /// </summary>
        public string HostComputer { get; set; }

        /// <summary>
        /// The instance name the server reports at logon.
        /// </summary>
        public string InstanceName { get; set; }

        /// <summary>
        /// The port the server listens on once started.
        /// </summary>
        public int Port { get; private set; }

        /// <summary>
        /// Opens the client services on 127.0.0.1 at a free port.
        /// </summary>
        public void Start()
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            Port = ((IPEndPoint) probe.LocalEndpoint).Port;
            probe.Stop();
            host = new ServiceHost(this);
            ServiceEndpoint endpoint = host.AddServiceEndpoint(typeof(IClientServices), TransportConfiguration.CreateBinding(),
                TransportConfiguration.GetClientServicesAddress("127.0.0.1", Port));
            TransportConfiguration.ApplySerialization(endpoint.Contract);
            host.Open();
        }

        /// <summary>
        /// Stops the server.
        /// </summary>
        public void Dispose()
        {
            if (host != null)
                host.Close();
            host = null;
        }

        /// <summary>
        /// Stores objects as <see cref="CommitUnitOfWork"/> does, for a caller in this process.
        /// </summary>
        public void Store(params ADTObjectDTO[] objects)
        {
            Commit(objects, null);
        }

        /// <summary>
        /// Opens a session and returns its properties.
        /// </summary>
        public SessionProperties LogonIntegrated(string clientVersion, string publicKey)
        {
            SessionProperties properties = new SessionProperties
            {
                InstanceID = Guid.NewGuid(),
                SessionID = Guid.NewGuid().ToString(),
                ClientName = Environment.UserName,
                HostComputer = HostComputer,
                InstanceName = InstanceName,
                ServerVersion = typeof(IClientServices).Assembly.GetName().Version.ToString(),
                EngineMode = EngineMode.Server
            };
            sessions.Add(properties.SessionID);
            return properties;
        }

        /// <summary>
        /// Ends the session.
        /// </summary>
        public void Logoff(string sessionID)
        {
            CheckSession(sessionID);
            sessions.Remove(sessionID);
        }

        /// <summary>
        /// Stores the objects (replacing those with the same OID), removes the OIDs to delete, and
        /// returns the stored objects.
        /// </summary>
        public DTOCollection<DTOBase> CommitUnitOfWork(string sessionID, DTOCollection<DTOBase> ObjectsToSave, List<OID> OIDSToDelete, List<ChangeLogParameters> auditRecords)
        {
            CheckSession(sessionID);
            return Commit(ObjectsToSave, OIDSToDelete);
        }

        /// <summary>
        /// A new, unsaved object of the class; a job gets the group named by the parent OID.
        /// </summary>
        public DTOCollection<DTOBase> CreateObject(string sessionID, int cid, OID parentOID)
        {
            CheckSession(sessionID);
            Type type = typeof(JobDTO).Assembly.GetType(typeof(JobDTO).Namespace + "." + (ClassID) cid + "DTO");
            if (type == null)
                throw Fault("Objects of class " + (ClassID) cid + " cannot be created");
            ADTObjectDTO created = (ADTObjectDTO) Activator.CreateInstance(type);
            if (parentOID != null && created is JobDTO)
                ((JobDTO) created).Group = (JobGroupDTO) Find(parentOID);
            return new DTOCollection<DTOBase> { created };
        }

        /// <summary>
        /// The stored object with the OID; an unknown OID is answered with a Message fault.
        /// </summary>
        public DTOCollection<DTOBase> FetchObject(string sessionID, OID OID, int options)
        {
            CheckSession(sessionID);
            return new DTOCollection<DTOBase> { Find(OID) };
        }

        /// <summary>
        /// The stored jobs (the first numberToFetch of them when it is positive).
        /// </summary>
        public DTOCollection<JobDTO> FetchJobsWithFilter(string sessionID, JobFetchFilter filter, int fetchOptions, int numberToFetch, ref uint cacheID)
        {
            CheckSession(sessionID);
            return Limit(store.Values.OfType<JobDTO>(), numberToFetch);
        }

        /// <summary>
        /// The stored runs that started within the parameters' start and end times.
        /// </summary>
        public DTOCollection<ExecutionHistoryItemDTO> FetchJobHistory(string sessionID, InstanceQueryParameters parameters)
        {
            CheckSession(sessionID);
            return Limit(store.Values.OfType<ExecutionHistoryItemDTO>().Where(item => item.ExecutionStart.HasValue
                && (parameters.StartTime == null || item.ExecutionStart.Value >= new DateTimeOffset(parameters.StartTime.Value))
                && (parameters.EndTime == null || item.ExecutionStart.Value <= new DateTimeOffset(parameters.EndTime.Value))), 0);
        }

        /// <summary>
        /// The jobs named, the jobs that refer to them, and a link for each condition, trigger and
        /// job control action by which a stored job refers to one of the jobs named.
        /// </summary>
        public void FetchJobChain(string sessionID, OID[] jobOIDs, Guid? chainID, out DTOCollection<JobDTO> jobs, out List<ObjectLinkInfo> links)
        {
            CheckSession(sessionID);
            jobs = new DTOCollection<JobDTO>();
            links = new List<ObjectLinkInfo>();
            foreach (OID target in jobOIDs)
            {
                JobDTO targetJob = (JobDTO) Find(target);
                if (!jobs.Contains(targetJob))
                    jobs.Add(targetJob);
                foreach (JobDTO job in store.Values.OfType<JobDTO>())
                {
                    List<ObjectLinkInfo> found = References(job, target).ToList();
                    links.AddRange(found);
                    if (found.Count > 0 && !jobs.Contains(job))
                        jobs.Add(job);
                }
            }
        }

        /// <summary>
        /// The stored logins and roles; with includePermissions, each carries its entries.
        /// </summary>
        public DTOCollection<SecurityEntityDTO> FetchSecurityEntities(string sessionID, int options, bool includePermissions, int numberToFetch, ref uint cacheID)
        {
            CheckSession(sessionID);
            List<SecurityEntityDTO> entities = store.Values.OfType<SecurityEntityDTO>().ToList();
            if (includePermissions)
                entities.ForEach(entity => entity.PermissionsForEntity = EntriesFor(entity.OID));
            return Limit(entities, numberToFetch);
        }

        /// <summary>
        /// The stored access control entries that name the security entity.
        /// </summary>
        public DTOCollection<AccessControlEntryDTO> FetchSecurityEntityAces(string sessionID, OID securityEntityOID)
        {
            CheckSession(sessionID);
            return EntriesFor(securityEntityOID.ObjectID);
        }

        private DTOCollection<DTOBase> Commit(IEnumerable<DTOBase> objects, IEnumerable<OID> toDelete)
        {
            DTOCollection<DTOBase> saved = new DTOCollection<DTOBase>();
            foreach (ADTObjectDTO dto in objects.OfType<ADTObjectDTO>())
            {
                dto.State = DTOState.Fetched;
                store[dto.OID] = dto;
                saved.Add(dto);
            }
            foreach (OID oid in toDelete ?? Enumerable.Empty<OID>())
                store.Remove(oid.ObjectID);
            return saved;
        }

        private ADTObjectDTO Find(OID oid)
        {
            ADTObjectDTO found;
            if (!store.TryGetValue(oid.ObjectID, out found))
                throw Fault("No object " + oid + " is stored");
            return found;
        }

        private DTOCollection<AccessControlEntryDTO> EntriesFor(Guid securityEntity)
        {
            return Limit(store.Values.OfType<AccessControlEntryDTO>().Where(entry => entry.SecurityEntity != null && entry.SecurityEntity.OID == securityEntity), 0);
        }

        private static IEnumerable<ObjectLinkInfo> References(JobDTO job, OID target)
        {
            foreach (JobConditionDTO condition in job.Conditions.OfType<JobConditionDTO>().Where(c => c.TargetJobOID == target.ObjectID))
                yield return Link(ObjectLinkType.JobCondition, job, target, condition);
            foreach (JobTriggerDTO trigger in job.Triggers.OfType<JobTriggerDTO>().Where(t => t.Targets.Any(t2 => t2.TargetJobOID == target.ObjectID)))
                yield return Link(ObjectLinkType.JobTrigger, job, target, trigger);
            foreach (JobControlActionDTO action in job.Responses.SelectMany(r => r.Actions).OfType<JobControlActionDTO>().Where(a => a.TargetJobOID == target.ObjectID))
                yield return Link(ObjectLinkType.JobControlAction, job, target, action);
        }

        private static ObjectLinkInfo Link(ObjectLinkType type, JobDTO job, OID target, ADTObjectDTO via)
        {
            return new ObjectLinkInfo { LinkType = type, ObjectAOID = job.GetOID(), ObjectBOID = target, LinkDescription = via.Description };
        }

        private static DTOCollection<T> Limit<T>(IEnumerable<T> items, int numberToFetch) where T : DTOBase
        {
            return new DTOCollection<T>((numberToFetch > 0 ? items.Take(numberToFetch) : items).ToList());
        }

        private void CheckSession(string sessionID)
        {
            if (sessionID == null || !sessions.Contains(sessionID))
                throw Fault("No session " + sessionID + " is open");
        }

        private static FaultException<Message> Fault(string text)
        {
            return new FaultException<Message>(new Message { Text = text }, text);
        }
    }
}
