using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using RenroTia.adTempus.Client.Collections;
using RenroTia.adTempus.Client.Interfaces;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Transport;

namespace RenroTia.adTempus.Client
{
    /// <summary>
    /// A session with a scheduler server: connects over net.tcp to the host name and port of its
    /// settings, logs on, and fetches and stores the objects of the client model.
    /// </summary>
    public class Scheduler : IDisposable
    {
        private ChannelFactory<IClientServices> factory;
        private IClientServices services;

        /// <summary>
        /// A scheduler for the server on this computer at the default port; set
        /// <see cref="HostName"/> and <see cref="Port"/> before <see cref="Connect"/> for another.
        /// </summary>
        public Scheduler()
        {
            HostName = "localhost";
            Port = TransportConfiguration.DefaultPort;
            DataContext = new DataContext(this);
        }

        /// <summary>
        /// The name of the computer the server runs on.
        /// </summary>
        public string HostName { get; set; }

        /// <summary>
        /// The port the server listens on.
        /// </summary>
        public int Port { get; set; }

        /// <summary>
        /// The host name and port connected to.
        /// </summary>
        public string ServerAddress
        {
            get { return HostName + ":" + Port; }
        }

        /// <summary>
        /// What the server returned at logon; null before <see cref="Connect"/>.
        /// </summary>
        public SessionProperties SessionProperties { get; private set; }

        /// <summary>
        /// The computer the server reports it runs on.
        /// </summary>
        public string HostComputer
        {
            get { return SessionProperties == null ? null : SessionProperties.HostComputer; }
        }

        /// <summary>
        /// The name of the server instance.
        /// </summary>
        public string InstanceName
        {
            get { return SessionProperties == null ? null : SessionProperties.InstanceName; }
        }

        /// <summary>
        /// Whether the server runs as the controller (engine mode Server).
        /// </summary>
        public bool IsController
        {
            get { return SessionProperties != null && SessionProperties.EngineMode == EngineMode.Server; }
        }

        /// <summary>
        /// The data context of the objects fetched through this scheduler.
        /// </summary>
        public DataContext DataContext { get; private set; }

        /// <summary>
        /// Opens the channel to the server and logs on with the caller's identity.
        /// </summary>
        public void Connect()
        {
            factory = new ChannelFactory<IClientServices>(TransportConfiguration.CreateBinding(),
                new EndpointAddress(TransportConfiguration.GetClientServicesAddress(HostName, Port)));
            TransportConfiguration.ApplySerialization(factory.Endpoint.Contract);
            services = factory.CreateChannel();
            SessionProperties = services.LogonIntegrated(typeof(IClientServices).Assembly.GetName().Version.ToString(), "");
        }

        /// <summary>
        /// Logs off and closes the channel.
        /// </summary>
        public void Dispose()
        {
            if (factory == null)
                return;
            try
            {
                if (SessionProperties != null)
                    services.Logoff(SessionID);
                factory.Close();
            }
            catch (CommunicationException)
            {
                factory.Abort();
            }
            factory = null;
            services = null;
        }

        private string SessionID
        {
            get { return SessionProperties.SessionID; }
        }

        /// <summary>
        /// All jobs the session may see.
        /// </summary>
        public List<Job> FetchJobs()
        {
            uint cacheID = 0;
            return services.FetchJobsWithFilter(SessionID, null, 0, 0, ref cacheID).Select(dto => new Job(DataContext, dto)).ToList();
        }

        /// <summary>
        /// The runs of jobs that started between the two times, with their steps; a null time
        /// leaves that side of the range open.
        /// </summary>
        public List<ExecutionHistoryItem> FetchJobHistory(DateTime? startTime, DateTime? endTime)
        {
            InstanceQueryParameters parameters = new InstanceQueryParameters { StartTime = startTime, EndTime = endTime };
            return services.FetchJobHistory(SessionID, parameters).Select(dto => new ExecutionHistoryItem(DataContext, dto)).ToList();
        }

        /// <summary>
        /// All logins and roles, with the roles each is a member of.
        /// </summary>
        public List<SecurityEntity> FetchSecurityEntities()
        {
            uint cacheID = 0;
            return services.FetchSecurityEntities(SessionID, 0, false, 0, ref cacheID).Select(dto => new SecurityEntity(DataContext, dto)).ToList();
        }

        internal AccessControlEntryCollection FetchSecurityEntityAces(OID securityEntityOID)
        {
            AccessControlEntryCollection entries = new AccessControlEntryCollection();
            entries.AddRange(services.FetchSecurityEntityAces(SessionID, securityEntityOID).Select(dto => new AccessControlEntry(DataContext, dto)));
            return entries;
        }

        /// <summary>
        /// For each of the jobs, the links by which other objects refer to it.
        /// </summary>
        public List<JobLinkInfo> FetchJobLinks(IEnumerable<Job> jobs)
        {
            List<Job> jobList = jobs.ToList();
            DTOCollection<JobDTO> chainJobs;
            List<Transport.ObjectLinkInfo> links;
            services.FetchJobChain(SessionID, jobList.Select(job => job.OID).ToArray(), null, out chainJobs, out links);
            Dictionary<Guid, ADTObject> fetched = new Dictionary<Guid, ADTObject>();
            foreach (JobDTO dto in chainJobs)
                fetched[dto.OID] = new Job(DataContext, dto);
            return jobList.Select(job => new JobLinkInfo(job, links.Where(link => Equals(link.ObjectBOID, job.OID))
                .Select(link => new Interfaces.ObjectLinkInfo(link, fetched.ContainsKey(link.ObjectAOID.ObjectID) ? fetched[link.ObjectAOID.ObjectID] : FetchObject(link.ObjectAOID)))
                .ToList())).ToList();
        }

        /// <summary>
        /// The object with the given identifier; the server answers an unknown one with a
        /// <see cref="FaultException{Message}"/>.
        /// </summary>
        public ADTObject FetchObject(OID oid)
        {
            return ADTObject.Wrap(DataContext, services.FetchObject(SessionID, oid, 0).ReturnSingleItem() as ADTObjectDTO);
        }

        /// <summary>
        /// Creates a job with the given name on the server and returns it as stored.
        /// </summary>
        public Job CreateJob(string name)
        {
            JobDTO dto = (JobDTO) services.CreateObject(SessionID, (int) ClassID.Job, null).ReturnSingleItem();
            dto.Name = name;
            DTOCollection<DTOBase> saved = services.CommitUnitOfWork(SessionID, new DTOCollection<DTOBase> { dto }, null, null);
            return new Job(DataContext, (JobDTO) saved.ReturnSingleItem());
        }
    }
}
