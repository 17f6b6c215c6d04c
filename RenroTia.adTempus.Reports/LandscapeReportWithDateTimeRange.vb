''' <summary>
''' Lays out a landscape version of ReportWithDateTimeRange. InitializeComponent puts the date range
''' label 27 units below the title, at the same x, and registers the detail and margin bands.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class LandscapeReportWithDateTimeRange
    Inherits ReportWithDateTimeRange

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Same landscape page as LandscapeReportBase, but dataTime is moved left and widened beside
    ''' the date range label.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base disposal runs whether or not components was set.
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'dateRangeLabel
        '
        Me.dateRangeLabel.LocationFloat = New DevExpress.Utils.PointFloat(462.4999!, 47.79167!)
        Me.dateRangeLabel.StylePriority.UseTextAlignment = False
        '
        'titleLabel
        '
        Me.titleLabel.LocationFloat = New DevExpress.Utils.PointFloat(462.4999!, 20.79167!)
        Me.titleLabel.StylePriority.UseFont = False
        Me.titleLabel.StylePriority.UseTextAlignment = False
        '
        'pageNumber
        '
        Me.pageNumber.LocationFloat = New DevExpress.Utils.PointFloat(800.0!, 10.00001!)
        Me.pageNumber.StylePriority.UseTextAlignment = False
        '
        'dataTime
        '
        Me.dataTime.LocationFloat = New DevExpress.Utils.PointFloat(215.0!, 10.00001!)
        Me.dataTime.SizeF = New System.Drawing.SizeF(469.7917!, 23.0!)
        Me.dataTime.StylePriority.UseTextAlignment = False
        '
        'LandscapeReportWithDateTimeRange
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail, Me.TopMargin, Me.BottomMargin})
        Me.PageHeight = 850
        Me.PageWidth = 1100
        Me.PaperKind = System.Drawing.Printing.PaperKind.LetterRotated
        Me.Version = "13.1"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
