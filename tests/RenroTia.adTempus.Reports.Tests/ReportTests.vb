Imports System.IO
Imports System.Text.RegularExpressions
Imports RenroTia.adTempus.Client
Imports RenroTia.adTempus.EntityCore
Imports RenroTia.adTempus.Reports
Imports RenroTia.adTempus.Shared
Imports RenroTia.adTempus.UIShared
Imports SchedulerServer
Imports Xunit

''' <summary>
''' The stand-in server with two described jobs in a group and one in another, four runs on Day and
''' one later, a login in a role with a permission, and a scheduler connected to it.
''' </summary>
Public Class ServerFixture
    Implements IDisposable

    ''' <summary>
    ''' Each run is placed by its offset from Day: four runs start within the day after Day and one
    ''' starts five days later, so a range of Day to Day plus one day takes in exactly four runs.
    ''' </summary>
    Public Shared ReadOnly Day As New Date(2026, 3, 1)
    Public ReadOnly Server As New StandInServer
    Public ReadOnly Scheduler As Scheduler

    ''' <summary>
    ''' The server has to be started before the scheduler is built, because the scheduler reads its
    ''' port from it.
    ''' </summary>
    Public Sub New()
        Server.Start()
        Dim group As New JobGroupDTO With {.Name = "Nightly"}
        Dim backup As New JobDTO With {.Name = "Backup", .Group = group, .Description = "Copies the databases"}
        backup.Steps.Add(New JobStepDTO With {.StepNumber = 1, .Description = "Copy"})
        Dim report As New JobDTO With {.Name = "Report", .Group = group, .Description = "Mails the report"}
        Dim ops As New JobGroupDTO With {.Name = "Ops"}
        Dim cleanup As New JobDTO With {.Name = "Cleanup", .Group = ops}
        ' The condition points at Backup by its OID, which is how the inventory report comes to
        ' list Report as referring to Backup with this description.
        report.Conditions.Add(New JobConditionDTO With {.TargetJobOID = backup.OID, .Description = "Backup succeeded"})
        ' For the accounting totals, Backup's two runs add up to 75 + 40 = 115 seconds elapsed and
        ' 20 + 5 + 12 + 3 = 40 CPU. Report's in-range run gives 30 seconds and 4 + 1 = 5.
        ' Cleanup's run gives 20 and 4.
        Server.Store(group, backup, report, Run(backup, 1, 1, Day.AddHours(1), 75, 20, 5), Run(backup, 2, 2, Day.AddHours(2), 40, 12, 3),
                     Run(report, 1, 1, Day.AddHours(3), 30, 4, 1), Run(report, 2, 1, Day.AddDays(5), 10, 1, 1), ops, cleanup, Run(cleanup, 1, 1, Day.AddHours(4), 20, 2, 2))
        Dim operators As New SecurityRoleDTO With {.Name = "Operators"}
        Dim alice As New SecurityLoginDTO With {.Name = "alice"}
        alice.Roles.Add(operators)
        Dim entry As New AccessControlEntryDTO With {.SecurityEntity = alice, .SecuredObject = backup}
        ' The granted and denied rights come out in the security report as "Grant: 1" and "Deny:
        ' 8".
        entry.SetGrantedRights({SecurityPermission.Permission1})
        entry.SetDeniedRights({SecurityPermission.Permission8})
        Server.Store(operators, alice, entry)
        Scheduler = New Scheduler With {.HostName = "127.0.0.1", .Port = Server.Port}
        Scheduler.Connect()
    End Sub

    ''' <summary>
    ''' Each run gets one step spanning the whole run, with finish set to start plus seconds. For
    ''' example, a run at 01:00 lasting 75 seconds finishes at 01:01:15. The Date converts to
    ''' DateTimeOffset with the local offset. The function is shared so that tests building their
    ''' own server can reuse it.
    ''' </summary>
    Friend Shared Function Run(job As JobDTO, instance As Integer, status As Integer, start As Date, seconds As Integer, userTime As Integer, kernelTime As Integer) As ExecutionHistoryItemDTO
        Dim started As DateTimeOffset = start
        Dim item As New ExecutionHistoryItemDTO With {.Job = job, .InstanceID = instance, .Status = CType(status, JobState), .ExecutionStart = started,
            .ExecutionFinish = started.AddSeconds(seconds), .UserModeTime = userTime, .KernelModeTime = kernelTime}
        item.Steps.Add(New ExecutionHistoryStepDTO With {.StepNumber = 1, .ExecutionStart = started, .ExecutionFinish = started.AddSeconds(seconds)})
        Return item
    End Function

    ''' <summary>
    ''' The scheduler is disposed before the server it is connected to.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Scheduler.Dispose()
        Server.Dispose()
    End Sub
End Class

''' <summary>
''' Each report prepared through its provider, as the console does, from the stand-in server.
''' </summary>
Public Class ReportTests
    Implements IClassFixture(Of ServerFixture)

    ''' <summary>
    ''' xUnit builds one ServerFixture for all tests in this class, so no test may change the stored
    ''' data.
    ''' </summary>
    Private ReadOnly fixture As ServerFixture

    Public Sub New(fixture As ServerFixture)
        Me.fixture = fixture
    End Sub

    ''' <summary>
    ''' Uses the given report or a new one from the provider, and the fixture's scheduler unless
    ''' another is passed. Ranged instances always get Day to Day plus one day, which leaves out the
    ''' later Report run. PrepareReport must return True, so the helper fails a test whose data is
    ''' empty.
    ''' </summary>
    Private Function Prepare(provider As ReportDataProvider, Optional report As ReportBase = Nothing, Optional scheduler As Scheduler = Nothing) As ReportBase
        report = If(report, provider.CreateReport())
        Dim instance As ReportDataProviderInstance = provider.CreateInstance(New ClientContext(If(scheduler, fixture.Scheduler).DataContext))
        Dim ranged = TryCast(instance, ReportDataProviderInstanceWithDateRange)
        If ranged IsNot Nothing Then
            ranged.StartDateTime = ServerFixture.Day
            ranged.EndDateTime = ServerFixture.Day.AddDays(1)
        End If
        Assert.True(instance.PrepareReport(report))
        Return report
    End Function

    ''' <summary>
    ''' Trimming each line of the document text lets the assertions match whole lines regardless of
    ''' indentation.
    ''' </summary>
    Private Shared Function Lines(report As ReportBase) As String()
        Return report.PrintingSystem.Document.ToString().Split({Environment.NewLine}, StringSplitOptions.None).Select(Function(l) l.Trim()).ToArray()
    End Function

    <Fact>
    Public Sub JobHistoryShowsTheRunsWithinTheRange()
        ' The four in-range runs are two of Backup, one of Report and one of Cleanup.
        Dim shown = Lines(Prepare(New JobHistoryReportDataProvider))
        Assert.Contains("2026-03-01 00:00:00 to 2026-03-02 00:00:00", shown)
        Assert.Equal(2, shown.Count(Function(l) l.StartsWith("Backup ")))
        Assert.Equal(1, shown.Count(Function(l) l.StartsWith("Report ")))
        Assert.Contains("Total instances: 4", shown)
    End Sub

    <Fact>
    Public Sub JobHistoryGroupsByGroupJobAndStatusWithCounts()
        Dim report As New JobHistoryReport
        report.SetGrouping(JobHistoryReport.ReportGroupingCombination.GroupJobStatus)
        ' Only header lines and bare counts are kept. Under Backup, statuses 1 and 2 each count 1,
        ' then the job count is 2. Report gives 1 and 1. The Nightly group total is 3. Ops then
        ' gives 1, 1 and 1 for its single Cleanup run.
        Dim shown = Lines(Prepare(New JobHistoryReportDataProvider, report)).Where(Function(l) Regex.IsMatch(l, "^((Group|Job|Status): .*|\d+)$"))
        Assert.Equal({"Group: Nightly", "Job: Backup", "Status: 1", "1", "Status: 2", "1", "2", "Job: Report", "Status: 1", "1", "1", "3", "Group: Ops", "Job: Cleanup", "Status: 1", "1", "1", "1"}, shown)
    End Sub

    <Fact>
    Public Sub JobAccountingSumsElapsedAndCpuTimePerJobUnderEachGroupAndShowsTheSteps()
        Dim shown = Lines(Prepare(New JobAccountingReportDataProvider))
        Assert.Equal({"Group Nightly", "Job Backup", "Job Report", "Group Ops", "Job Cleanup"}, shown.Where(Function(l) Regex.IsMatch(l, "^(Group|Job) \S+$")))
        ' Backup is the only job with two in-range runs, so exactly one line starts "Total
        ' instances: 2".
        Assert.Matches("^Total instances: 2\s+115\s+40$", shown.Single(Function(l) l.StartsWith("Total instances: 2")))
        Assert.Contains(shown, Function(l) Regex.IsMatch(l, "^Total instances: 1\s+30\s+5$"))
        ' The 01:00 start shows twice, once for Backup's first run and once for its single step,
        ' which starts at the same moment.
        Assert.Equal(2, shown.Count(Function(l) l.Contains("2026-03-01 01:00:00")))
    End Sub

    <Fact>
    Public Sub JobInventoryListsEachJobWithItsStepsAndTheJobsReferringToIt()
        Dim shown = Lines(Prepare(New JobInventoryReportDataProvider))
        Assert.Contains("Group Nightly", shown)
        ' Bare job names appear in name order. Cleanup also lies between them in name order but is
        ' not matched by this filter.
        Assert.Equal({"Backup", "Report"}, shown.Where(Function(l) l = "Backup" OrElse l = "Report"))
        Assert.Contains("Copy", shown)
        Assert.Contains(shown, Function(l) Regex.IsMatch(l, "^Report\s+Backup succeeded$"))
    End Sub

    <Fact>
    Public Sub SecurityConfigurationShowsEachLoginWithItsRolesAndPermissions()
        Dim shown = Lines(Prepare(New SecurityConfigurationReportDataProvider))
        Assert.Contains("alice", shown)
        Assert.Contains("Operators", shown)
        Assert.Contains("Job Backup", shown)
        Assert.Contains("Grant: 1", shown)
        Assert.Contains("Deny:  8", shown)
    End Sub

    <Fact>
    Public Sub PrepareReportReturnsFalseWhenThereIsNoData()
        Dim provider As New JobHistoryReportDataProvider
        Dim instance = CType(provider.CreateInstance(New ClientContext(fixture.Scheduler.DataContext)), ReportDataProviderInstanceWithDateRange)
        ' A range years before Day holds no runs, so FetchData returns Nothing and PrepareReport
        ' reports that there is nothing to show.
        instance.StartDateTime = New Date(1990, 1, 1)
        instance.EndDateTime = New Date(1990, 1, 2)
        Assert.False(instance.PrepareReport(provider.CreateReport()))
    End Sub

    <Fact>
    Public Sub ProviderParametersReachTheReport()
        Dim report = Prepare(New JobHistoryReportDataProvider)
        ' The connected server's address and the start bound set in Prepare reach the report as
        ' parameters.
        Assert.Equal(fixture.Scheduler.ServerAddress, report.Parameters("ConnectedServerName").Value)
        Assert.Equal(CObj(ServerFixture.Day), report.Parameters("StartDateTime").Value)
    End Sub

    <Fact>
    Public Sub SavedDefinitionInstantiatesItsReport()
        ' The last argument must match JobHistoryReportDataProvider's ProviderID. The provider
        ' itself is set again after loading, before the report is instantiated.
        Dim definition As New ReportDefinition("history", "History", "Runs of jobs", "JobHistory")
        definition.StoreLayout(New JobHistoryReport)
        ' The Finally block deletes the temporary file even when an assertion fails.
        Dim fileName = Path.GetTempFileName()
        Try
            definition.Save(fileName)
            Dim loaded = ReportDefinition.Load(fileName)
            loaded.Provider = New JobHistoryReportDataProvider
            Dim report = loaded.InstantiateReport()
            Assert.IsType(Of JobHistoryReport)(report)
            Assert.True(report.HasParameterField("EndDateTime"))
        Finally
            File.Delete(fileName)
        End Try
    End Sub

    <Fact>
    Public Sub PageLayoutChangeKeepsOneBookmarkPerGroupName()
        Using server As New StandInServer
            server.Start()
            Dim finance As New JobGroupDTO With {.Name = "Finance"}
            Dim sales As New JobGroupDTO With {.Name = "Sales"}
            ' Both groups are named Daily under different parents. The expected bookmark tree
            ' merges them into one Daily node holding both jobs.
            Dim ledger As New JobDTO With {.Name = "Ledger", .Group = New JobGroupDTO With {.Name = "Daily", .ParentGroup = finance}}
            Dim leads As New JobDTO With {.Name = "Leads", .Group = New JobGroupDTO With {.Name = "Daily", .ParentGroup = sales}}
            server.Store(finance, sales, ledger.Group, leads.Group, ledger, leads, ServerFixture.Run(ledger, 1, 1, ServerFixture.Day.AddHours(1), 10, 1, 1),
                         ServerFixture.Run(leads, 1, 1, ServerFixture.Day.AddHours(2), 10, 1, 1))
            Using scheduler As New Scheduler With {.HostName = "127.0.0.1", .Port = server.Port}
                scheduler.Connect()
                Dim report = Prepare(New JobAccountingReportDataProvider, Nothing, scheduler)
                Assert.Equal({"Daily"}, report.PrintingSystem.Document.BookmarkNodes.Select(Function(n) n.Text))
                ' Changing the margins and then calling PageLayoutChanged rebuilds the document,
                ' and the merged Daily bookmark must survive that rebuild.
                report.PrintingSystem.PageMargins = New Drawing.Printing.Margins(50, 50, 100, 100)
                report.PageLayoutChanged(report.PrintingSystem)
                Assert.Equal({"Daily"}, report.PrintingSystem.Document.BookmarkNodes.Select(Function(n) n.Text))
                Assert.Equal({"Ledger", "Leads"}, report.PrintingSystem.Document.BookmarkNodes(0).Nodes.Select(Function(n) n.Text))
            End Using
        End Using
    End Sub
End Class
