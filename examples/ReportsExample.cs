/*
 * Fills a StandInServer with two jobs in one group, three finished runs and a small set of logins,
 * roles and access entries, then connects a Scheduler to it and prints each of the four reports.
 * The data is stored after Start and before Connect. For each provider the report and the provider
 * instance are created separately, and then joined by PrepareReport. Instances that take a date
 * range get yesterday's midnight through now. The job history report is grouped by job before it
 * is prepared.
 */
using System;
using RenroTia.adTempus.Client;
using RenroTia.adTempus.EntityCore;
using RenroTia.adTempus.Reports;
using RenroTia.adTempus.Shared;
using RenroTia.adTempus.UIShared;
using SchedulerServer;

namespace Examples
{
    /// <summary>
    /// The reports part: the four reports, each prepared through its provider from the data of the
    /// stand-in scheduler server, and built by the stand-in report engine.
    /// </summary>
    public static class ReportsExample
    {
        /// <summary>
        /// Starts the stand-in server with jobs, runs (with steps and times) and logins, connects,
        /// prepares each report and writes its document's text.
        /// </summary>
        public static int Run()
        {
            using (StandInServer server = new StandInServer())
            {
                server.Start();
                // Three hours back puts all three runs before now: they start at this time, one
                // hour later and two hours later, and each lasts at most 75 seconds. That also
                // keeps them after yesterday's midnight, inside the range set below.
                Store(server, DateTime.Now.AddHours(-3));
                // The client connects over loopback to the port the server reports once Start has
                // run.
                using (Scheduler scheduler = new Scheduler { HostName = "127.0.0.1", Port = server.Port })
                {
                    scheduler.Connect();
                    ClientContext context = new ClientContext(scheduler.DataContext);
                    ReportDataProvider[] providers =
                    {
                        new JobHistoryReportDataProvider(), new JobAccountingReportDataProvider(),
                        new JobInventoryReportDataProvider(), new SecurityConfigurationReportDataProvider()
                    };
                    foreach (ReportDataProvider provider in providers)
                    {
                        ReportBase report = provider.CreateReport();
                        ReportDataProviderInstance instance = provider.CreateInstance(context);
                        // Only instances of ReportDataProviderInstanceWithDateRange take a range;
                        // the others are prepared with no dates set.
                        ReportDataProviderInstanceWithDateRange ranged = instance as ReportDataProviderInstanceWithDateRange;
                        if (ranged != null)
                        {
                            ranged.StartDateTime = DateTime.Today.AddDays(-1);
                            ranged.EndDateTime = DateTime.Now;
                        }
                        // Only the job history report is given a grouping, and here it groups runs
                        // by job.
                        JobHistoryReport history = report as JobHistoryReport;
                        if (history != null)
                        {
                            history.SetGrouping(JobHistoryReport.ReportGroupingCombination.GroupJob);
                        }
                        Console.WriteLine("=== " + provider.Name);
                        // When PrepareReport returns false, the document is not printed and "(no
                        // data)" is written instead.
                        Console.WriteLine(instance.PrepareReport(report) ? report.PrintingSystem.Document.ToString() : "(no data)");
                    }
                }
            }
            return 0;
        }

        private static void Store(StandInServer server, DateTime start)
        {
            JobGroupDTO group = new JobGroupDTO { Name = "Nightly" };
            JobQueueDTO queue = new JobQueueDTO { Name = "Default", RunOnController = true };
            JobDTO backup = new JobDTO { Name = "Backup", Group = group, JobQueue = queue, Description = "Copies the databases" };
            // Step 2 is added before step 1. Run derives each step's times from StepNumber and not
            // from list order, so the order of adding does not change the times.
            backup.Steps.Add(new JobStepDTO { StepNumber = 2, Description = "Verify the copy" });
            backup.Steps.Add(new JobStepDTO { StepNumber = 1, Description = "Copy the databases" });
            backup.Triggers.Add(new ScheduleTriggerDTO { Description = "Every day at 01:00" });
            JobDTO report = new JobDTO { Name = "Report", Group = group, JobQueue = queue };
            // Report's condition points at Backup through Backup's OID.
            report.Conditions.Add(new JobConditionDTO { TargetJobOID = backup.OID, Description = "Backup has succeeded" });
            report.Steps.Add(new JobStepDTO { StepNumber = 1, Description = "Mail the report" });
            server.Store(group, queue, backup, report);
            // Backup gets runs 1 and 2, an hour apart, and Report gets run 1 an hour after that.
            // Each call passes the duration in seconds, then the user and kernel mode times.
            server.Store(Run(backup, 1, start, 75, 20, 5), Run(backup, 2, start.AddHours(1), 40, 12, 3), Run(report, 1, start.AddHours(2), 30, 4, 1));

            SecurityRoleDTO operators = new SecurityRoleDTO { Name = "Operators" };
            SecurityLoginDTO alice = new SecurityLoginDTO { Name = "alice" };
            alice.Roles.Add(operators);
            AccessControlEntryDTO aliceOnBackup = new AccessControlEntryDTO { SecurityEntity = alice, SecuredObject = backup };
            // Alice is granted two permissions on Backup and denied one. The Operators role she is
            // in is granted one permission on the Nightly group, so the security report has
            // entries for both a login and a role.
            aliceOnBackup.SetGrantedRights(new[] { (int)SecurityPermission.Permission1, (int)SecurityPermission.Permission16 });
            aliceOnBackup.SetDeniedRights(new[] { (int)SecurityPermission.Permission8 });
            AccessControlEntryDTO operatorsOnGroup = new AccessControlEntryDTO { SecurityEntity = operators, SecuredObject = group };
            operatorsOnGroup.SetGrantedRights(new[] { (int)SecurityPermission.Permission1 });
            // Bob is stored as a login with no roles and no access entries.
            server.Store(operators, alice, new SecurityLoginDTO { Name = "bob" }, aliceOnBackup, operatorsOnGroup);
        }

        /// <summary>
        /// A finished run of the job with one step per job step, each taking an equal share of
        /// the time.
        /// </summary>
        private static ExecutionHistoryItemDTO Run(JobDTO job, int instance, DateTime start, int seconds, int userTime, int kernelTime)
        {
            DateTimeOffset started = start;
            ExecutionHistoryItemDTO run = new ExecutionHistoryItemDTO
            {
                Job = job, InstanceID = instance, ComputerName = "SERVER01", ExecutionStart = started,
                ExecutionFinish = started.AddSeconds(seconds), UserModeTime = userTime, KernelModeTime = kernelTime
            };
            // The share uses integer division. For Backup's first run, 75 seconds over 2 steps
            // gives 37, so step 1 runs from +0 to +37 and step 2 from +37 to +74, one second short
            // of the run's finish at +75. A job passed here needs at least one step, because the
            // step count is the divisor.
            int share = seconds / job.Steps.Count;
            foreach (JobStepDTO step in job.Steps)
            {
                // The offsets assume steps numbered from 1 with no gaps, since step n starts (n-1)
                // shares after the run's start.
                DateTimeOffset stepStart = started.AddSeconds(share * (step.StepNumber - 1));
                // User and kernel times are split evenly with integer division too. For Backup's
                // first run, 20 and 5 become 10 and 2 per step.
                run.Steps.Add(new ExecutionHistoryStepDTO
                {
                    StepNumber = step.StepNumber, ExecutionStart = stepStart, ExecutionFinish = stepStart.AddSeconds(share),
                    UserModeTime = userTime / job.Steps.Count, KernelModeTime = kernelTime / job.Steps.Count
                });
            }
            return run;
        }
    }
}
