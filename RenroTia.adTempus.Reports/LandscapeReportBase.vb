''' <summary>
''' Lays out a landscape version of ReportBase. The constructor runs InitializeComponent, which
''' moves the title, page number and dataTime labels for the wider page and registers the detail and
''' margin bands.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class LandscapeReportBase
    Inherits ReportBase

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Switches the page to rotated letter, 1100 by 850; the label positions below assume that
    ''' width.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only on managed disposal and only if it was ever assigned.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'titleLabel
        '
        Me.titleLabel.LocationFloat = New DevExpress.Utils.PointFloat(462.5!, 20.79167!)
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
        Me.dataTime.LocationFloat = New DevExpress.Utils.PointFloat(290.0!, 10.00001!)
        Me.dataTime.StylePriority.UseTextAlignment = False
        '
        'LandscapeReportBase
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail, Me.TopMargin, Me.BottomMargin})
        Me.PageHeight = 850
        Me.PageWidth = 1100
        Me.PaperKind = System.Drawing.Printing.PaperKind.LetterRotated
        Me.Version = "13.1"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
