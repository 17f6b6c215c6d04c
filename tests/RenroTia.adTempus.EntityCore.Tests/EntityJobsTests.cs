/*
 * Checks several entity behaviours: times kept as UTC plus an offset, job instance counts read
 * from XML and from a DataTable, renumbering of steps, and stub state and dirty marking. The round
 * trips reuse the Write and Read helpers of DTORoundTripTests.
 */
using System;
using System.Data;
using System.IO;
using System.Text;
using System.Xml;
using RenroTia.adTempus.EntityCore;
using Xunit;

namespace EntityCoreTests
{
    public class EntityJobsTests
    {
        [Fact]
        public void TimesTravelAsUtcPlusOffset()
        {
            // 10:00 at +02:00 is 08:00 UTC. NextStartDT is expected to hold that UTC clock time
            // and NextStartTZ the offset in minutes, 120, and reading must rebuild the original
            // offset.
            var start = new DateTimeOffset(2024, 3, 1, 10, 0, 0, TimeSpan.FromHours(2));
            var status = new JobStatusDTO { NextStart = start };
            var log = new LogMessageDTO { MessageTimestamp = start };

            var readStatus = (JobStatusDTO)DTORoundTripTests.Read(DTORoundTripTests.Write(status));
            var readLog = (LogMessageDTO)DTORoundTripTests.Read(DTORoundTripTests.Write(log));

            Assert.Equal(new DateTime(2024, 3, 1, 8, 0, 0), status.NextStartDT);
            Assert.Equal(120, status.NextStartTZ);
            Assert.Equal(start, readStatus.NextStart);
            // DateTimeOffset equality compares only the instant, so the offset is checked on its
            // own here and for the log message.
            Assert.Equal(TimeSpan.FromHours(2), readStatus.NextStart.Value.Offset);
            Assert.Equal(TimeSpan.FromHours(2), readLog.MessageTimestamp.Offset);
            Assert.Equal(start, readLog.MessageTimestamp);
        }

        [Fact]
        public void InstanceCountsReadFromXmlAndTable()
        {
            var xml = new StringBuilder();
            using (var writer = XmlWriter.Create(xml))
            {
                // Only ActiveJobs and FailedJobs are set; WarningJobs must read back as null and
                // not 0.
                new JobInstanceCounts { ActiveJobs = 3, FailedJobs = 1 }.ToXml(writer);
            }
            // Column a is long while ActiveJobs is int?, so FromDataTable must convert it. The row
            // 5, 2, 0 shows that a stored 0 stays 0 rather than becoming null.
            var table = new DataTable();
            table.Columns.Add("a", typeof(long));
            table.Columns.Add("w", typeof(int));
            table.Columns.Add("f", typeof(int));
            table.Rows.Add(5L, 2, 0);

            var fromXml = JobInstanceCounts.FromXml(XmlReader.Create(new StringReader(xml.ToString())));
            var fromTable = JobInstanceCounts.FromDataTable(table);

            Assert.Equal(new int?[] { 3, null, 1 }, new[] { fromXml.ActiveJobs, fromXml.WarningJobs, fromXml.FailedJobs });
            Assert.Equal(new int?[] { 5, 2, 0 }, new[] { fromTable.ActiveJobs, fromTable.WarningJobs, fromTable.FailedJobs });
        }

        [Fact]
        public void StepsAreRenumberedInListOrder()
        {
            // The numbers 7 and 3 must become 1 and 2 by position in the list, not by sorting the
            // old numbers.
            var steps = new DTOCollection<JobStepDTO> { new JobStepDTO { StepNumber = 7 }, new JobStepDTO { StepNumber = 3 } };

            ((IDTOList)steps).RenumberContents();

            Assert.Equal(new[] { 1, 2 }, new[] { steps[0].StepNumber, steps[1].StepNumber });
            // ReturnSingleItem is expected to hand back the first element of a list that holds
            // two.
            Assert.Same(steps[0], steps.ReturnSingleItem());
        }

        [Fact]
        public void StubAndStateSurviveTheRoundTrip()
        {
            var job = new JobDTO { Name = "partial", State = DTOState.Stub, StubDescription = "not fetched" };
            var fetched = new JobDTO { State = DTOState.Fetched };

            var read = (JobDTO)DTORoundTripTests.Read(DTORoundTripTests.Write(job));
            // SetDirty on a Fetched object must move it to Modified.
            fetched.SetDirty();

            // The Stub state and its description must survive writing and reading, and IsStub must
            // report the state.
            Assert.True(read.IsStub);
            Assert.Equal("not fetched", read.StubDescription);
            Assert.Equal(DTOState.Modified, fetched.State);
        }
    }
}
