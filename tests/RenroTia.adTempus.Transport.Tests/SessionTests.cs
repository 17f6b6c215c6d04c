/*
 * Drives the client Scheduler against a local StandInServer. xUnit makes a new instance for each
 * test, so each test gets its own freshly started server, and Dispose shuts both sides down. Tests
 * seed objects with server.Store, connect, call one client operation and check what arrives.
 * RawSession bypasses Scheduler: it opens a WCF channel with TransportConfiguration's binding,
 * address and serialization settings, logs on, and passes the session ID to the callback.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using RenroTia.adTempus.Client;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.Transport;
using SchedulerServer;
using Xunit;

namespace TransportTests
{
    /// <summary>
    /// A Scheduler session against the stand-in server, one test per operation the client calls.
    /// </summary>
    public class SessionTests : IDisposable
    {
        /// <summary>
        /// The instance name is set before Start; the logon test expects the client to report it.
        /// </summary>
        private readonly StandInServer server = new StandInServer { InstanceName = "Night" };
        private readonly Scheduler scheduler;

        public SessionTests()
        {
            server.Start();
            // The port is read after Start and the client connects over loopback.
            scheduler = new Scheduler { HostName = "127.0.0.1", Port = server.Port };
        }

        public void Dispose()
        {
            // The client is disposed first, so it closes while the server is still listening.
            scheduler.Dispose();
            server.Dispose();
        }

        [Fact]
        public void LogonKeepsTheServersSessionProperties()
        {
            scheduler.Connect();
            Assert.Equal(server.HostComputer, scheduler.HostComputer);
            Assert.Equal("Night", scheduler.InstanceName);
            Assert.True(scheduler.IsController);
        }

        [Fact]
        public void FetchJobsReturnsStoredJobsWithTheirGroupPath()
        {
            JobGroupDTO ops = new JobGroupDTO { Name = "Ops" };
            // The job sits in Nightly, whose parent is Ops, so the full name joins the group path
            // and the job name with backslashes.
            server.Store(ops, new JobDTO { Name = "Backup", Group = new JobGroupDTO { Name = "Nightly", ParentGroup = ops } });
            scheduler.Connect();
            Assert.Equal(@"Ops\Nightly\Backup", scheduler.FetchJobs().Single().FullyQualifiedName);
        }

        [Fact]
        public void FetchJobHistoryReturnsRunsStartedInTheRangeWithSteps()
        {
            DateTimeOffset start = new DateTimeOffset(2026, 3, 1, 10, 0, 0, TimeSpan.Zero);
            ExecutionHistoryItemDTO run = new ExecutionHistoryItemDTO { InstanceID = 7, Job = new JobDTO { Name = "Backup" }, ExecutionStart = start, ExecutionFinish = start.AddSeconds(90) };
            run.Steps.Add(new ExecutionHistoryStepDTO { StepNumber = 1 });
            server.Store(run, new ExecutionHistoryItemDTO { InstanceID = 8, ExecutionStart = start.AddDays(3) });
            scheduler.Connect();
            // The range runs from one hour before run 7 to one day after it, so run 8, three days
            // later, is left out. The bounds are passed as local times converted from UTC. Elapsed
            // time is finish minus start, 90 seconds.
            ExecutionHistoryItem item = scheduler.FetchJobHistory(start.UtcDateTime.AddHours(-1).ToLocalTime(), start.UtcDateTime.AddDays(1).ToLocalTime()).Single();
            Assert.Equal(7, item.InstanceID);
            Assert.Equal("Backup", item.Job.Name);
            Assert.Equal(90, item.ElapsedTime);
            Assert.Equal(1, item.Steps.Single().StepNumber);
        }

        [Fact]
        public void SecurityEntitiesArriveWithRolesAndEntries()
        {
            SecurityRoleDTO role = new SecurityRoleDTO { Name = "Operators" };
            SecurityLoginDTO login = new SecurityLoginDTO { Name = "alice" };
            login.Roles.Add(role);
            // The entry ties the login to a job; GetPermissions on the entity returns it, and the
            // secured object describes itself by the job's name.
            server.Store(role, login, new AccessControlEntryDTO { SecurityEntity = login, SecuredObject = new JobDTO { Name = "Backup" }, GrantedRightsString = "1" });
            scheduler.Connect();
            SecurityEntity alice = scheduler.FetchSecurityEntities().Single(entity => entity.Name == "alice");
            Assert.Equal("Operators", alice.Roles.Single().Name);
            AccessControlEntry entry = alice.GetPermissions().Single();
            Assert.Equal("1", entry.GrantedPermissionList);
            Assert.Equal("Backup", entry.SecuredObject.GetDescription());
        }

        [Fact]
        public void FetchJobLinksListsTheJobsThatReferToAJob()
        {
            JobDTO target = new JobDTO { Name = "Load" };
            JobDTO waiting = new JobDTO { Name = "Report" };
            // Report's condition targets Load by OID, so Load's link info must list Report as a
            // referencing object of type JobCondition.
            waiting.Conditions.Add(new JobConditionDTO { TargetJobOID = target.OID });
            server.Store(target, waiting);
            scheduler.Connect();
            List<Job> jobs = scheduler.FetchJobs();
            RenroTia.adTempus.Client.Interfaces.ObjectLinkInfo link = scheduler.FetchJobLinks(jobs).Single(info => info.Job.Name == "Load").ReferencingObjects.Single();
            Assert.Equal(ObjectLinkType.JobCondition, link.LinkType);
            Assert.Equal("Report", link.ObjectA.BindingDescription);
        }

        [Fact]
        public void CreateJobStoresANamedJob()
        {
            scheduler.Connect();
            scheduler.CreateJob("Imported");
            Assert.Equal("Imported", scheduler.FetchJobs().Single().Name);
        }

        [Fact]
        public void FetchOfAnUnknownObjectArrivesAsAMessageFault()
        {
            scheduler.Connect();
            // The new Guid matches no stored object; the server's error must reach the client as
            // FaultException<Message> with its text in Detail.
            FaultException<Message> fault = Assert.Throws<FaultException<Message>>(() => scheduler.FetchObject(new OID(ClassID.Job, Guid.NewGuid())));
            Assert.Contains("No object", fault.Detail.Text);
        }

        [Fact]
        public void AnObjectReferencedTwiceArrivesOnce()
        {
            JobDTO target = new JobDTO { Name = "Load" };
            JobDTO first = new JobDTO(), second = new JobDTO();
            first.Conditions.Add(new JobConditionDTO { TargetJobOID = target.OID });
            second.Conditions.Add(new JobConditionDTO { TargetJobOID = target.OID });
            server.Store(target, first, second);
            DTOCollection<JobDTO> jobs;
            List<RenroTia.adTempus.Transport.ObjectLinkInfo> links = null;
            RawSession((services, session) => services.FetchJobChain(session, new[] { target.GetOID() }, null, out jobs, out links));
            Assert.Equal(2, links.Count);
            // Both conditions target the same job, and Assert.Same expects both links to share one
            // deserialized OID instance, so the reference survives the wire.
            Assert.Same(links[0].ObjectBOID, links[1].ObjectBOID);
        }

        [Fact]
        public void ADerivedDtoCrossesWhereTheContractNamesItsBase()
        {
            MessageCollection messages;
            FaultException<ExceptionDetail> fault = Assert.Throws<FaultException<ExceptionDetail>>(() =>
                RawSession((services, session) => services.CompareObjectToObject(session, new JobDTO { Name = "A" }, new JobDTO { Name = "B" }, out messages)));
            // FaultException<ExceptionDetail> carries the server-side exception type; expecting
            // NotSupportedException shows that the derived JobDTO arguments were read and the
            // operation itself raised it.
            Assert.Equal(typeof(NotSupportedException).FullName, fault.Detail.Type);
        }

        private void RawSession(Action<IClientServices, string> call)
        {
            ChannelFactory<IClientServices> factory = new ChannelFactory<IClientServices>(TransportConfiguration.CreateBinding(),
                new EndpointAddress(TransportConfiguration.GetClientServicesAddress("127.0.0.1", server.Port)));
            // Applies the transport's serialization settings to the contract, which must happen
            // before CreateChannel so that raw calls serialize DTOs the same way the client does.
            TransportConfiguration.ApplySerialization(factory.Endpoint.Contract);
            try
            {
                IClientServices services = factory.CreateChannel();
                // Logs on with empty strings and passes the returned session ID with the channel
                // to the callback.
                call(services, services.LogonIntegrated("", "").SessionID);
            }
            finally
            {
                // Abort tears the factory down without a graceful close; Close would throw if the
                // channel had faulted, for example after the expected fault above.
                factory.Abort();
            }
        }
    }
}
