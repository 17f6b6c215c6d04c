using System;
using RenroTia.adTempus.Client;
using RenroTia.adTempus.EntityCore;
using SchedulerServer;

namespace Examples
{
    /// <summary>
    /// The transport part: a Scheduler session with the stand-in scheduler server.
    /// </summary>
    public static class TransportExample
    {
        /// <summary>
        /// Starts the stand-in on a free port, stores two jobs in a group and a run of one of
        /// them, connects a Scheduler and prints what comes back through the server.
        /// </summary>
        public static int Run()
        {
            using (StandInServer server = new StandInServer())
            {
                server.Start();
                JobGroupDTO group = new JobGroupDTO { Name = "Nightly" };
                JobDTO backup = new JobDTO { Name = "Backup", Group = group };
                DateTimeOffset started = DateTimeOffset.Now.AddMinutes(-10);
                ExecutionHistoryItemDTO run = new ExecutionHistoryItemDTO { Job = backup, InstanceID = 1, ComputerName = Environment.MachineName, ExecutionStart = started, ExecutionFinish = started.AddSeconds(75) };
                run.Steps.Add(new ExecutionHistoryStepDTO { StepNumber = 1, ExecutionStart = started, ExecutionFinish = started.AddSeconds(75) });
                server.Store(group, backup, new JobDTO { Name = "Report", Group = group }, run);

                using (Scheduler scheduler = new Scheduler { HostName = "127.0.0.1", Port = server.Port })
                {
                    scheduler.Connect();
                    Console.WriteLine("Connected to " + scheduler.ServerAddress + ": server " + scheduler.HostComputer + ", instance " + scheduler.InstanceName);
                    foreach (Job job in scheduler.FetchJobs())
                        Console.WriteLine("Job " + job.FullyQualifiedName);
                    foreach (ExecutionHistoryItem item in scheduler.FetchJobHistory(DateTime.Now.AddDays(-1), DateTime.Now))
                        Console.WriteLine("Run " + item.InstanceID + " of " + item.Job.FullyQualifiedName + " on " + item.ComputerName
                            + ": " + item.ElapsedTime + " s, " + item.Steps.Count + " step(s)");
                }
            }
            return 0;
        }
    }
}
