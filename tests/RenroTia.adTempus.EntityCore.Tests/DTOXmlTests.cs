/*
 * Writes a job with one step and one trigger through DTORoundTripTests' Write and Read. It then
 * checks every value that was set, the OIDs of the job and the trigger, and the exact trigger
 * type. It also checks that the read step links back to the read job.
 */
using RenroTia.adTempus.EntityCore;
using Xunit;

namespace EntityCoreTests
{
    public class DTOXmlTests
    {
        [Fact]
        public void JobWithStepAndTriggerReadsBackAsWritten()
        {
            var job = new JobDTO { Name = "Nightly copy", Priority = 3, RunElevated = true };
            // The step points back to its job, so the graph has a cycle; Assert.Same below needs
            // the read step to point to the read job itself.
            var step = new JobStepDTO { StepNumber = 1, Name = "Copy files", Enabled = true, Job = job };
            var trigger = new StartupTriggerDTO { Name = "At startup", Delay = 30, Enabled = false };
            job.Steps = new DTOCollection<JobStepDTO> { step };
            job.Triggers = new DTOCollection<TriggerDTO> { trigger };

            var read = (JobDTO)DTORoundTripTests.Read(DTORoundTripTests.Write(job));

            Assert.Equal(job.OID, read.OID);
            Assert.Equal("Nightly copy", read.Name);
            Assert.Equal(3, read.Priority);
            Assert.True(read.RunElevated);
            var readStep = Assert.Single(read.Steps);
            Assert.Equal(1, readStep.StepNumber);
            Assert.Equal("Copy files", readStep.Name);
            Assert.True(readStep.Enabled);
            Assert.Same(read, readStep.Job);
            // IsType checks the exact type, so reading through the TriggerDTO-typed collection
            // must keep the StartupTriggerDTO subclass.
            var readTrigger = Assert.IsType<StartupTriggerDTO>(Assert.Single(read.Triggers));
            Assert.Equal(trigger.OID, readTrigger.OID);
            Assert.Equal("At startup", readTrigger.Name);
            Assert.Equal(30, readTrigger.Delay);
            Assert.False(readTrigger.Enabled);
        }
    }
}
