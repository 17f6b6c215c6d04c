' Carries an optional start and end date-time into reports that take a date range, both by copying
' them onto the report object and by passing them as report parameters. Either bound may be
' Nothing.
Imports RenroTia.adTempus.UIShared
Public MustInherit Class ReportDataProviderInstanceWithDateRange
    Inherits ReportDataProviderInstance

    Public StartDateTime As Date?
    Public EndDateTime As Date?

    Protected Sub New(clientContext As ClientContext, provider As ReportDataProvider)
        MyBase.New(clientContext, provider)
    End Sub


    Public Overrides Function PrepareReport(report As ReportBase) As Boolean
        ' TryCast yields Nothing instead of throwing, so other report types are prepared without
        ' the range.
        Dim reportWithDatetimeRange = TryCast(report, ReportWithDateTimeRange)
        If reportWithDatetimeRange IsNot Nothing Then
            reportWithDatetimeRange.StartDateTime = StartDateTime
            reportWithDatetimeRange.EndDateTime = EndDateTime
        End If

        ' The range is copied first, so the document the base preparation builds shows it.
        If Not MyBase.PrepareReport(report) Then
            Return False

        End If

        Return True
    End Function

    Protected Overrides Sub SetParameterFieldValues(parms As ReportParameterCollection)
        MyBase.SetParameterFieldValues(parms)

        ' Runs after the base parameters are set.
        parms.SetValue("StartDateTime", StartDateTime)
        parms.SetValue("EndDateTime", EndDateTime)

    End Sub

End Class
