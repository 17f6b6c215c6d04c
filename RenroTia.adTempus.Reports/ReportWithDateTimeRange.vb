Imports DevExpress.XtraReports.UI

''' <summary>
''' Base for reports over a date range. The range is shown in dateRangeLabel, below the title in
''' the top margin; set StartDateTime and EndDateTime before the document is built.
''' </summary>
Public Class ReportWithDateTimeRange
    Inherits ReportBase

    Public WithEvents dateRangeLabel As XRLabel

    Private m_StartDateTime As Date?
    Private m_EndDateTime As Date?

    Public Sub New()
        MyBase.New()
        dateRangeLabel = New XRLabel
        dateRangeLabel.Name = "dateRangeLabel"
        dateRangeLabel.LocationFloat = New DevExpress.Utils.PointFloat(209.5!, 47.79167!)
        dateRangeLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        dateRangeLabel.SizeF = New System.Drawing.SizeF(437.5!, 23.0!)
        dateRangeLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        TopMargin.Controls.Add(dateRangeLabel)
        ShowDateRange()
    End Sub

    Public Property StartDateTime As Date?
        Get
            Return m_StartDateTime
        End Get
        Set(value As Date?)
            m_StartDateTime = value
            ShowDateRange()
        End Set
    End Property

    Public Property EndDateTime As Date?
        Get
            Return m_EndDateTime
        End Get
        Set(value As Date?)
            m_EndDateTime = value
            ShowDateRange()
        End Set
    End Property

    ''' <summary>
    ''' An unset bound leaves that side of the range open.
    ''' </summary>
    Private Sub ShowDateRange()
        Const format As String = "yyyy-MM-dd HH:mm:ss"
        If m_StartDateTime.HasValue AndAlso m_EndDateTime.HasValue Then
            dateRangeLabel.Text = m_StartDateTime.Value.ToString(format) & " to " & m_EndDateTime.Value.ToString(format)
        ElseIf m_StartDateTime.HasValue Then
            dateRangeLabel.Text = "From " & m_StartDateTime.Value.ToString(format)
        ElseIf m_EndDateTime.HasValue Then
            dateRangeLabel.Text = "Until " & m_EndDateTime.Value.ToString(format)
        Else
            dateRangeLabel.Text = "All dates"
        End If
    End Sub

End Class
