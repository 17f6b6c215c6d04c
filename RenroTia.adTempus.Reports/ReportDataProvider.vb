' Defines report data sources. Each one supplies an identifier, a display name, the type of its
' rows, and a per-context instance that fetches the data. Parameter definitions are built once, on
' first access, through an overridable chain in which each subclass calls its base first. The
' date-range variant adds start and end timestamps to that chain. CreateReport produces a generic
' report bound to the row type and copies every defined parameter onto it as a hidden parameter
' field.
Imports System.Linq

Imports DevExpress.Data
Imports DevExpress.XtraReports.Parameters
Imports System.ComponentModel

Public MustInherit Class ReportDataProviderWithDateRange
    Inherits ReportDataProvider

    Protected Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub DefineParameterFields(ByVal parms As ReportParameterCollection)
        ' Calling the base first keeps ConnectedServerName in the collection ahead of the date
        ' parameters.
        MyBase.DefineParameterFields(parms)

        ' Add your own parameters here
        parms.Add("StartDateTime", GetType(DateTime))
        parms.Add("EndDateTime", GetType(DateTime))
    End Sub

End Class

Public MustInherit Class ReportDataProvider

    Public MustOverride ReadOnly Property ProviderID As String
    Public MustOverride ReadOnly Property Name As String
    Public MustOverride ReadOnly Property DataType As Type

    Public MustOverride Function CreateInstance(context As UIShared.ClientContext) As ReportDataProviderInstance

    Protected Sub New()
        MyBase.New()
    End Sub

    Public Overridable Function IsReportAvailable(context As UIShared.ClientContext) As Boolean
        Return True
    End Function

    Public Overridable ReadOnly Property ShowInDataSourceList As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overridable Function CreateReport() As ReportBase
        Dim result As New GenericReport
        ' Binding to the Type gives the report the field schema without rows; SetDataSource
        ' supplies the rows later.
        result.MainBindingSource.DataSource = DataType
        Me.AddParameterFields(result)

        Return result
    End Function

#Region " Parameters "

    Private m_Parameters As ReportParameterCollection

    Public ReadOnly Property Parameters As ReportParameterCollection
        Get
            ' Parameters are defined only once per provider, and the same collection is shared by
            ' every report it creates.
            If (m_Parameters Is Nothing) Then
                m_Parameters = New ReportParameterCollection
                Me.DefineParameterFields(m_Parameters)
            End If
            Return m_Parameters
        End Get
    End Property

    Friend Sub AddParameterFields(ByVal report As ReportBase)
        ' Names already on the report are skipped by AddParameterField, ignoring case.
        For Each param As ReportParameter In Me.Parameters.Values
            report.AddParameterField(param.Name, param.Type)
        Next
    End Sub

    ''' <summary>
    ''' Every provider defines ConnectedServerName; the instance fills it from the scheduler's
    ''' server address.
    ''' </summary>
    Protected Overridable Sub DefineParameterFields(ByVal parms As ReportParameterCollection)
        ' override this in classes that inherit from Report:
        ' the Parameters for the parent are automatically defined before calling this method,
        ' so there is no need to add them again
        parms.Add("ConnectedServerName", GetType(String))
    End Sub

#End Region

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
