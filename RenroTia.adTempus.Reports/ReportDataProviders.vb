Imports RenroTia.adTempus.Client
Imports RenroTia.adTempus.UIShared

''' <summary>
''' Runs of jobs that started within the date range, with their steps, for the job history report.
''' </summary>
Public Class JobHistoryReportDataProvider
    Inherits ReportDataProviderWithDateRange

    Public Overrides ReadOnly Property ProviderID As String
        Get
            Return "JobHistory"
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Job History"
        End Get
    End Property

    Public Overrides ReadOnly Property DataType As Type
        Get
            Return GetType(ExecutionHistoryItem)
        End Get
    End Property

    Public Overrides Function CreateInstance(context As ClientContext) As ReportDataProviderInstance
        Return New ExecutionHistoryReportDataProviderInstance(context, Me)
    End Function

    Public Overrides Function CreateReport() As ReportBase
        Dim result As New JobHistoryReport
        Me.AddParameterFields(result)
        Return result
    End Function

End Class

''' <summary>
''' The same runs as the job history, for the job accounting report (elapsed and CPU time).
''' </summary>
Public Class JobAccountingReportDataProvider
    Inherits JobHistoryReportDataProvider

    Public Overrides ReadOnly Property ProviderID As String
        Get
            Return "JobAccounting"
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Job Accounting"
        End Get
    End Property

    Public Overrides Function CreateReport() As ReportBase
        Dim result As New JobAccountingReport
        Me.AddParameterFields(result)
        Return result
    End Function

End Class

''' <summary>
''' Fetches the runs of jobs that started within the range; an open bound takes in all runs on
''' that side.
''' </summary>
Public Class ExecutionHistoryReportDataProviderInstance
    Inherits ReportDataProviderInstanceWithDateRange

    Public Sub New(clientContext As ClientContext, provider As ReportDataProvider)
        MyBase.New(clientContext, provider)
    End Sub

    Public Overrides Function FetchData() As Object
        Dim items As List(Of ExecutionHistoryItem) = Context.DataContext.Scheduler.FetchJobHistory(StartDateTime, EndDateTime)
        Return If(items.Count = 0, Nothing, items)
    End Function

End Class

''' <summary>
''' Every job with its triggers, steps, conditions, responses, agents and the jobs that refer to
''' it, for the job inventory report.
''' </summary>
Public Class JobInventoryReportDataProvider
    Inherits ReportDataProvider

    Public Overrides ReadOnly Property ProviderID As String
        Get
            Return "JobInventory"
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Job Inventory"
        End Get
    End Property

    Public Overrides ReadOnly Property DataType As Type
        Get
            Return GetType(JobInventoryReportItem)
        End Get
    End Property

    Public Overrides Function CreateInstance(context As ClientContext) As ReportDataProviderInstance
        Return New JobInventoryReportDataProviderInstance(context, Me)
    End Function

    Public Overrides Function CreateReport() As ReportBase
        Dim result As New JobInventoryReport
        Me.AddParameterFields(result)
        Return result
    End Function

End Class

''' <summary>
''' Fetches the jobs and their links, one JobInventoryReportItem per job in name order.
''' </summary>
Public Class JobInventoryReportDataProviderInstance
    Inherits ReportDataProviderInstance

    Public Sub New(clientContext As ClientContext, provider As ReportDataProvider)
        MyBase.New(clientContext, provider)
    End Sub

    Public Overrides Function FetchData() As Object
        Dim scheduler As Scheduler = Context.DataContext.Scheduler
        Dim jobs As List(Of Job) = scheduler.FetchJobs()
        If jobs.Count = 0 Then
            Return Nothing
        End If
        Dim items As List(Of JobInventoryReportItem) = scheduler.FetchJobLinks(jobs).Select(Function(info) New JobInventoryReportItem(info)).ToList()
        items.Sort()
        Return items
    End Function

End Class

''' <summary>
''' Every login and role with its roles and permissions, for the security configuration report.
''' </summary>
Public Class SecurityConfigurationReportDataProvider
    Inherits ReportDataProvider

    Public Overrides ReadOnly Property ProviderID As String
        Get
            Return "SecurityConfiguration"
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Security Configuration"
        End Get
    End Property

    Public Overrides ReadOnly Property DataType As Type
        Get
            Return GetType(SecurityEntity)
        End Get
    End Property

    Public Overrides Function CreateInstance(context As ClientContext) As ReportDataProviderInstance
        Return New SecurityConfigurationReportDataProviderInstance(context, Me)
    End Function

    Public Overrides Function CreateReport() As ReportBase
        Dim result As New SecurityConfigurationReport
        Me.AddParameterFields(result)
        Return result
    End Function

End Class

''' <summary>
''' Fetches the logins and roles.
''' </summary>
Public Class SecurityConfigurationReportDataProviderInstance
    Inherits ReportDataProviderInstance

    Public Sub New(clientContext As ClientContext, provider As ReportDataProvider)
        MyBase.New(clientContext, provider)
    End Sub

    Public Overrides Function FetchData() As Object
        Dim entities As List(Of SecurityEntity) = Context.DataContext.Scheduler.FetchSecurityEntities()
        Return If(entities.Count = 0, Nothing, entities)
    End Function

End Class
