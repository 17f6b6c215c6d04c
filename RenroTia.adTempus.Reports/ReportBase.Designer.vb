<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportBase
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Designer
    'It can be modified using the Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportBase))
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand
        Me.titleLabel = New DevExpress.XtraReports.UI.XRLabel
        Me.XrPictureBox1 = New DevExpress.XtraReports.UI.XRPictureBox
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand
        Me.dataTime = New DevExpress.XtraReports.UI.XRLabel
        Me.serverName = New DevExpress.XtraReports.UI.XRLabel
        Me.pageNumber = New DevExpress.XtraReports.UI.XRPageInfo
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.HeightF = 29.16667!
        Me.Detail.Name = "Detail"
        Me.Detail.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        Me.Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'TopMargin
        '
        Me.TopMargin.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.titleLabel, Me.XrPictureBox1})
        Me.TopMargin.HeightF = 85.41666!
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        Me.TopMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'titleLabel
        '
        Me.titleLabel.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.titleLabel.LocationFloat = New DevExpress.Utils.PointFloat(209.5!, 20.79167!)
        Me.titleLabel.Name = "titleLabel"
        Me.titleLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.titleLabel.SizeF = New System.Drawing.SizeF(437.5!, 23.0!)
        Me.titleLabel.StylePriority.UseFont = False
        Me.titleLabel.StylePriority.UseTextAlignment = False
        Me.titleLabel.Text = "Report Title"
        Me.titleLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'XrPictureBox1
        '
        Me.XrPictureBox1.Image = CType(resources.GetObject("XrPictureBox1.Image"), System.Drawing.Image)
        Me.XrPictureBox1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 20.79167!)
        Me.XrPictureBox1.Name = "XrPictureBox1"
        Me.XrPictureBox1.SizeF = New System.Drawing.SizeF(191.6667!, 50.0!)
        Me.XrPictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.AutoSize
        '
        'BottomMargin
        '
        Me.BottomMargin.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.dataTime, Me.serverName, Me.pageNumber})
        Me.BottomMargin.HeightF = 47.91667!
        Me.BottomMargin.Name = "BottomMargin"
        Me.BottomMargin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        Me.BottomMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'dataTime
        '
        Me.dataTime.LocationFloat = New DevExpress.Utils.PointFloat(191.6667!, 10.00001!)
        Me.dataTime.Name = "dataTime"
        Me.dataTime.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.dataTime.SizeF = New System.Drawing.SizeF(319.7917!, 23.0!)
        Me.dataTime.StylePriority.UseTextAlignment = False
        Me.dataTime.Text = "dataTime"
        Me.dataTime.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'serverName
        '
        Me.serverName.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 10.00001!)
        Me.serverName.Name = "serverName"
        Me.serverName.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.serverName.SizeF = New System.Drawing.SizeF(191.6667!, 23.0!)
        Me.serverName.Text = "serverName"
        '
        'pageNumber
        '
        Me.pageNumber.Format = "{0} of {1}"
        Me.pageNumber.LocationFloat = New DevExpress.Utils.PointFloat(550.0!, 10.00001!)
        Me.pageNumber.Name = "pageNumber"
        Me.pageNumber.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.pageNumber.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.pageNumber.StylePriority.UseTextAlignment = False
        Me.pageNumber.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'ReportBase
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail, Me.TopMargin, Me.BottomMargin})
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margins = New System.Drawing.Printing.Margins(100, 100, 85, 48)
        Me.ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        Me.Version = "13.1"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents XrPictureBox1 As DevExpress.XtraReports.UI.XRPictureBox
    Public WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Public WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Public WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Public WithEvents titleLabel As DevExpress.XtraReports.UI.XRLabel
    Public WithEvents pageNumber As DevExpress.XtraReports.UI.XRPageInfo
    Public WithEvents dataTime As DevExpress.XtraReports.UI.XRLabel
    Public WithEvents serverName As DevExpress.XtraReports.UI.XRLabel

End Class
