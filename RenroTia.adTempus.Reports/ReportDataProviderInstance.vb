''' <summary>
''' One run of a provider for one client context. It fills in the parameter values and fetches the
''' data for one report.
''' </summary>
Public MustInherit Class ReportDataProviderInstance

    Public MustOverride Function FetchData() As Object
    Private m_Context As UIShared.ClientContext
    Private m_Provider As ReportDataProvider

    Protected Sub New(clientContext As UIShared.ClientContext, myProvider As ReportDataProvider)
        MyBase.New()
        m_Context = clientContext
        m_Provider = myProvider
    End Sub

    Public ReadOnly Property Provider() As ReportDataProvider
        Get
            Return m_Provider
        End Get
    End Property

    Public ReadOnly Property Context() As UIShared.ClientContext
        Get
            Return m_Context
        End Get
    End Property

    Public Overridable Function GatherParameters() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Prepare the data and set the datasource of the report.
    ''' </summary>
    ''' <param name="report"></param>
    ''' <returns>If the function returns False, it means there is no data to show</returns>
    Public Overridable Function PrepareReport(report As ReportBase) As Boolean
        ' Parameter values are set before the data is fetched and before the document is built, so
        ' they are in place when the report is rendered.
        Me.SetParameterFieldValues(report)

        Dim data As Object = Me.FetchData()
        ' Nothing means there is no data to show; the report is not initialized and no document is
        ' built. An empty collection still counts as data.
        If (data Is Nothing) Then
            Return False
        Else
            report.Initialize(Me.Context.DataContext.Scheduler, data)
            Return True
        End If
    End Function

    Private Sub SetParameterFieldValues(ByVal report As ReportBase)
        ' The provider's collection is filled first and then copied to the report by name.
        Me.SetParameterFieldValues(Me.Provider.Parameters)

        For Each param As ReportParameter In Me.Provider.Parameters.Values
            report.SetParameterFieldValue(param.Name, param.Value)
        Next
    End Sub

    ''' <summary>
    ''' Overrides should call the base method so that ConnectedServerName is still set.
    ''' </summary>
    Protected Overridable Sub SetParameterFieldValues(ByVal parms As ReportParameterCollection)
        ' Supply the instance with the values for the parameterfields
        parms.SetValue("ConnectedServerName", Me.Context.DataContext.Scheduler.ServerAddress)
    End Sub

End Class
