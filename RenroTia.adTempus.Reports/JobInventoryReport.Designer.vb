<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JobInventoryReport
    Inherits RenroTia.adTempus.Reports.ReportBase

    'Required by the Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Designer
    'It can be modified using the Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Designer
    'It can be modified using the Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(JobInventoryReport))
        GroupHeader1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        BindingSource1 = New Windows.Forms.BindingSource(components)
        DetailReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Detail1 = New DevExpress.XtraReports.UI.DetailBand()
        XrLabel6 = New DevExpress.XtraReports.UI.XRLabel()
        ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        XrLabel5 = New DevExpress.XtraReports.UI.XRLabel()
        DetailReport1 = New DevExpress.XtraReports.UI.DetailReportBand()
        Detail2 = New DevExpress.XtraReports.UI.DetailBand()
        XrLabel8 = New DevExpress.XtraReports.UI.XRLabel()
        ReportHeader1 = New DevExpress.XtraReports.UI.ReportHeaderBand()
        XrLabel7 = New DevExpress.XtraReports.UI.XRLabel()
        DetailReport2 = New DevExpress.XtraReports.UI.DetailReportBand()
        Detail3 = New DevExpress.XtraReports.UI.DetailBand()
        XrLabel10 = New DevExpress.XtraReports.UI.XRLabel()
        ReportHeader2 = New DevExpress.XtraReports.UI.ReportHeaderBand()
        XrLabel9 = New DevExpress.XtraReports.UI.XRLabel()
        DetailReport3 = New DevExpress.XtraReports.UI.DetailReportBand()
        Detail4 = New DevExpress.XtraReports.UI.DetailBand()
        XrLabel12 = New DevExpress.XtraReports.UI.XRLabel()
        stepDescription = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        ReportHeader3 = New DevExpress.XtraReports.UI.ReportHeaderBand()
        XrLabel11 = New DevExpress.XtraReports.UI.XRLabel()
        ShowDescription = New DevExpress.XtraReports.Parameters.Parameter()
        DetailReport4 = New DevExpress.XtraReports.UI.DetailReportBand()
        Detail6 = New DevExpress.XtraReports.UI.DetailBand()
        XrLabel17 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel18 = New DevExpress.XtraReports.UI.XRLabel()
        ReportHeader5 = New DevExpress.XtraReports.UI.ReportHeaderBand()
        XrLabel16 = New DevExpress.XtraReports.UI.XRLabel()
        DetailReport5 = New DevExpress.XtraReports.UI.DetailReportBand()
        Detail7 = New DevExpress.XtraReports.UI.DetailBand()
        XrLabel15 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel14 = New DevExpress.XtraReports.UI.XRLabel()
        ReportHeader4 = New DevExpress.XtraReports.UI.ReportHeaderBand()
        XrLabel13 = New DevExpress.XtraReports.UI.XRLabel()
        DetailReport6 = New DevExpress.XtraReports.UI.DetailReportBand()
        Detail8 = New DevExpress.XtraReports.UI.DetailBand()
        XrLabel21 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel20 = New DevExpress.XtraReports.UI.XRLabel()
        ReportHeader6 = New DevExpress.XtraReports.UI.ReportHeaderBand()
        XrLabel19 = New DevExpress.XtraReports.UI.XRLabel()
        DetailReport7 = New DevExpress.XtraReports.UI.DetailReportBand()
        Detail9 = New DevExpress.XtraReports.UI.DetailBand()
        XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        ReportHeader7 = New DevExpress.XtraReports.UI.ReportHeaderBand()
        XrLabel24 = New DevExpress.XtraReports.UI.XRLabel()
        HideIfNotRunOnController = New DevExpress.XtraReports.UI.FormattingRule()
        XrLabel23 = New DevExpress.XtraReports.UI.XRLabel()
        HideIfNotControllerServer = New DevExpress.XtraReports.UI.FormattingRule()
        XrLabel26 = New DevExpress.XtraReports.UI.XRLabel()
        CType(BindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel2, XrLabel26})
        Detail.HeightF = 46.00001F
        Detail.Scripts.OnBeforePrint = "Detail_BeforePrint"
        '
        'titleLabel
        '
        titleLabel.StylePriority.UseFont = False
        titleLabel.StylePriority.UseTextAlignment = False
        titleLabel.Text = "Job Inventory"
        '
        'pageNumber
        '
        pageNumber.StylePriority.UseTextAlignment = False
        '
        'dataTime
        '
        dataTime.StylePriority.UseTextAlignment = False
        '
        'GroupHeader1
        '
        GroupHeader1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel1})
        GroupHeader1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("Job.Group.FullyQualifiedName", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        GroupHeader1.HeightF = 23.0!
        GroupHeader1.Name = "GroupHeader1"
        GroupHeader1.RepeatEveryPage = True
        '
        'XrLabel1
        '
        XrLabel1.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Job.Group.FullyQualifiedName", "Group {0}"), New DevExpress.XtraReports.UI.XRBinding("Bookmark", Nothing, "Job.Group.Name", "Group {0}")})
        XrLabel1.Font = New Drawing.Font("Verdana", 12.0!, Drawing.FontStyle.Bold, Drawing.GraphicsUnit.Point, CType(0, Byte))
        XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        XrLabel1.Name = "XrLabel1"
        XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel1.SizeF = New Drawing.SizeF(639.9999!, 23.0!)
        XrLabel1.StylePriority.UseFont = False
        XrLabel1.Text = "XrLabel1"
        '
        'XrLabel2
        '
        XrLabel2.BookmarkParent = XrLabel1
        XrLabel2.CanShrink = True
        XrLabel2.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "JobName"), New DevExpress.XtraReports.UI.XRBinding("Bookmark", Nothing, "Job.Name")})
        XrLabel2.Font = New Drawing.Font("Verdana", 9.75!, Drawing.FontStyle.Bold, Drawing.GraphicsUnit.Point, CType(0, Byte))
        XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(28.74998!, 0.0!)
        XrLabel2.Name = "XrLabel2"
        XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel2.SizeF = New Drawing.SizeF(598.9583!, 23.0!)
        XrLabel2.StylePriority.UseFont = False
        XrLabel2.Text = "XrLabel2"
        '
        'BindingSource1
        '
        BindingSource1.DataSource = GetType(JobInventoryReportItem)
        '
        'DetailReport
        '
        DetailReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail1, ReportHeader})
        DetailReport.DataMember = "Triggers"
        DetailReport.DataSource = BindingSource1
        DetailReport.Level = 0
        DetailReport.Name = "DetailReport"
        DetailReport.ReportPrintOptions.PrintOnEmptyDataSource = False
        '
        'Detail1
        '
        Detail1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel6})
        Detail1.HeightF = 23.0!
        Detail1.Name = "Detail1"
        '
        'XrLabel6
        '
        XrLabel6.CanShrink = True
        XrLabel6.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Triggers.BindingDescription")})
        XrLabel6.LocationFloat = New DevExpress.Utils.PointFloat(75.0!, 0.0!)
        XrLabel6.Name = "XrLabel6"
        XrLabel6.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel6.SizeF = New Drawing.SizeF(571.9999!, 23.0!)
        XrLabel6.Text = "XrLabel6"
        '
        'ReportHeader
        '
        ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel5})
        ReportHeader.HeightF = 23.0!
        ReportHeader.Name = "ReportHeader"
        '
        'XrLabel5
        '
        XrLabel5.CanShrink = True
        XrLabel5.Font = New Drawing.Font("Verdana", 8.25!, Drawing.FontStyle.Bold)
        XrLabel5.LocationFloat = New DevExpress.Utils.PointFloat(51.04173!, 0.0!)
        XrLabel5.Name = "XrLabel5"
        XrLabel5.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel5.SizeF = New Drawing.SizeF(152.0833!, 23.0!)
        XrLabel5.StylePriority.UseFont = False
        XrLabel5.Text = "Triggers"
        '
        'DetailReport1
        '
        DetailReport1.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail2, ReportHeader1})
        DetailReport1.DataMember = "Conditions"
        DetailReport1.DataSource = BindingSource1
        DetailReport1.Level = 2
        DetailReport1.Name = "DetailReport1"
        DetailReport1.ReportPrintOptions.PrintOnEmptyDataSource = False
        '
        'Detail2
        '
        Detail2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel8})
        Detail2.HeightF = 23.0!
        Detail2.Name = "Detail2"
        '
        'XrLabel8
        '
        XrLabel8.CanShrink = True
        XrLabel8.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Conditions.BindingDescription")})
        XrLabel8.LocationFloat = New DevExpress.Utils.PointFloat(74.99994!, 0.0!)
        XrLabel8.Name = "XrLabel8"
        XrLabel8.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel8.SizeF = New Drawing.SizeF(572.0!, 23.0!)
        XrLabel8.Text = "XrLabel8"
        '
        'ReportHeader1
        '
        ReportHeader1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel7})
        ReportHeader1.HeightF = 23.0!
        ReportHeader1.Name = "ReportHeader1"
        '
        'XrLabel7
        '
        XrLabel7.CanShrink = True
        XrLabel7.Font = New Drawing.Font("Verdana", 8.25!, Drawing.FontStyle.Bold)
        XrLabel7.LocationFloat = New DevExpress.Utils.PointFloat(51.04173!, 0.0!)
        XrLabel7.Name = "XrLabel7"
        XrLabel7.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel7.SizeF = New Drawing.SizeF(152.0833!, 23.0!)
        XrLabel7.StylePriority.UseFont = False
        XrLabel7.Text = "Conditions"
        '
        'DetailReport2
        '
        DetailReport2.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail3, ReportHeader2})
        DetailReport2.DataMember = "Responses"
        DetailReport2.DataSource = BindingSource1
        DetailReport2.Level = 3
        DetailReport2.Name = "DetailReport2"
        DetailReport2.ReportPrintOptions.PrintOnEmptyDataSource = False
        '
        'Detail3
        '
        Detail3.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel10})
        Detail3.HeightF = 23.0!
        Detail3.Name = "Detail3"
        '
        'XrLabel10
        '
        XrLabel10.CanShrink = True
        XrLabel10.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Responses.BindingDescription")})
        XrLabel10.LocationFloat = New DevExpress.Utils.PointFloat(75.0!, 0.0!)
        XrLabel10.Name = "XrLabel10"
        XrLabel10.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel10.SizeF = New Drawing.SizeF(565.0!, 23.0!)
        XrLabel10.Text = "XrLabel10"
        '
        'ReportHeader2
        '
        ReportHeader2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel9})
        ReportHeader2.HeightF = 23.0!
        ReportHeader2.Name = "ReportHeader2"
        '
        'XrLabel9
        '
        XrLabel9.CanShrink = True
        XrLabel9.Font = New Drawing.Font("Verdana", 8.25!, Drawing.FontStyle.Bold)
        XrLabel9.LocationFloat = New DevExpress.Utils.PointFloat(51.04173!, 0.0!)
        XrLabel9.Name = "XrLabel9"
        XrLabel9.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel9.SizeF = New Drawing.SizeF(152.0833!, 23.0!)
        XrLabel9.StylePriority.UseFont = False
        XrLabel9.Text = "Responses"
        '
        'DetailReport3
        '
        DetailReport3.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail4, ReportHeader3})
        DetailReport3.DataMember = "Steps"
        DetailReport3.DataSource = BindingSource1
        DetailReport3.Level = 4
        DetailReport3.Name = "DetailReport3"
        DetailReport3.ReportPrintOptions.PrintOnEmptyDataSource = False
        '
        'Detail4
        '
        Detail4.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel12, stepDescription, XrLabel4})
        Detail4.HeightF = 45.99997!
        Detail4.Name = "Detail4"
        Detail4.Scripts.OnBeforePrint = "Detail4_BeforePrint"
        Detail4.SortFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("StepNumber", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        '
        'XrLabel12
        '
        XrLabel12.CanShrink = True
        XrLabel12.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Steps.StepNumber")})
        XrLabel12.LocationFloat = New DevExpress.Utils.PointFloat(75.0!, 0.0!)
        XrLabel12.Name = "XrLabel12"
        XrLabel12.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel12.SizeF = New Drawing.SizeF(37.5!, 23.0!)
        XrLabel12.Text = "XrLabel12"
        '
        'stepDescription
        '
        stepDescription.CanShrink = True
        stepDescription.LocationFloat = New DevExpress.Utils.PointFloat(121.875!, 0.0!)
        stepDescription.Name = "stepDescription"
        stepDescription.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        stepDescription.SizeF = New Drawing.SizeF(518.1249!, 23.0!)
        stepDescription.Text = "stepDescription"
        '
        'XrLabel4
        '
        XrLabel4.CanShrink = True
        XrLabel4.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Steps.Description")})
        XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(121.875!, 22.99995!)
        XrLabel4.Multiline = True
        XrLabel4.Name = "XrLabel4"
        XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel4.ProcessNullValues = DevExpress.XtraReports.UI.ValueSuppressType.SuppressAndShrink
        XrLabel4.Scripts.OnEvaluateBinding = "ExtendedDescription_EvaluateBinding"
        XrLabel4.SizeF = New Drawing.SizeF(520.2083!, 23.00002!)
        XrLabel4.Text = "XrLabel4"
        '
        'ReportHeader3
        '
        ReportHeader3.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel11})
        ReportHeader3.HeightF = 23.0!
        ReportHeader3.Name = "ReportHeader3"
        '
        'XrLabel11
        '
        XrLabel11.CanShrink = True
        XrLabel11.Font = New Drawing.Font("Verdana", 8.25!, Drawing.FontStyle.Bold)
        XrLabel11.LocationFloat = New DevExpress.Utils.PointFloat(51.04173!, 0.0!)
        XrLabel11.Name = "XrLabel11"
        XrLabel11.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel11.SizeF = New Drawing.SizeF(152.0833!, 23.0!)
        XrLabel11.StylePriority.UseFont = False
        XrLabel11.Text = "Steps"
        '
        'ShowDescription
        '
        ShowDescription.Description = "Show job description/notes"
        ShowDescription.Name = "ShowDescription"
        ShowDescription.Type = GetType(Boolean)
        ShowDescription.ValueInfo = "True"
        ShowDescription.Visible = False
        '
        'DetailReport4
        '
        DetailReport4.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail6, ReportHeader5})
        DetailReport4.DataMember = "ReferencingJobConditions"
        DetailReport4.DataSource = BindingSource1
        DetailReport4.Level = 5
        DetailReport4.Name = "DetailReport4"
        DetailReport4.ReportPrintOptions.PrintOnEmptyDataSource = False
        '
        'Detail6
        '
        Detail6.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel17, XrLabel18})
        Detail6.HeightF = 23.0!
        Detail6.Name = "Detail6"
        '
        'XrLabel17
        '
        XrLabel17.CanShrink = True
        XrLabel17.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "ReferencingJobConditions.ObjectA.BindingDescription")})
        XrLabel17.LocationFloat = New DevExpress.Utils.PointFloat(74.99994!, 0.0!)
        XrLabel17.Name = "XrLabel17"
        XrLabel17.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel17.SizeF = New Drawing.SizeF(212.5!, 23.0!)
        XrLabel17.Text = "XrLabel17"
        '
        'XrLabel18
        '
        XrLabel18.CanShrink = True
        XrLabel18.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "ReferencingJobConditions.LinkDescription")})
        XrLabel18.LocationFloat = New DevExpress.Utils.PointFloat(298.9583!, 0.0!)
        XrLabel18.Name = "XrLabel18"
        XrLabel18.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel18.SizeF = New Drawing.SizeF(341.0417!, 23.0!)
        XrLabel18.Text = "XrLabel18"
        '
        'ReportHeader5
        '
        ReportHeader5.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel16})
        ReportHeader5.HeightF = 23.0!
        ReportHeader5.Name = "ReportHeader5"
        '
        'XrLabel16
        '
        XrLabel16.CanShrink = True
        XrLabel16.Font = New Drawing.Font("Verdana", 8.25!, Drawing.FontStyle.Bold)
        XrLabel16.LocationFloat = New DevExpress.Utils.PointFloat(51.04173!, 0.0!)
        XrLabel16.Name = "XrLabel16"
        XrLabel16.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel16.SizeF = New Drawing.SizeF(500.0!, 23.0!)
        XrLabel16.StylePriority.UseFont = False
        XrLabel16.Text = "Jobs that have Conditions on this job"
        '
        'DetailReport5
        '
        DetailReport5.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail7, ReportHeader4})
        DetailReport5.DataMember = "ReferencingJobControlActions"
        DetailReport5.DataSource = BindingSource1
        DetailReport5.Level = 1
        DetailReport5.Name = "DetailReport5"
        DetailReport5.ReportPrintOptions.PrintOnEmptyDataSource = False
        '
        'Detail7
        '
        Detail7.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel15, XrLabel14})
        Detail7.HeightF = 23.0!
        Detail7.Name = "Detail7"
        '
        'XrLabel15
        '
        XrLabel15.CanShrink = True
        XrLabel15.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "ReferencingJobControlActions.LinkDescription")})
        XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(298.9583!, 0.0!)
        XrLabel15.Name = "XrLabel15"
        XrLabel15.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel15.SizeF = New Drawing.SizeF(348.0417!, 23.0!)
        XrLabel15.Text = "XrLabel15"
        '
        'XrLabel14
        '
        XrLabel14.CanShrink = True
        XrLabel14.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "ReferencingJobControlActions.ObjectA.BindingDescription")})
        XrLabel14.LocationFloat = New DevExpress.Utils.PointFloat(74.99994!, 0.0!)
        XrLabel14.Name = "XrLabel14"
        XrLabel14.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel14.SizeF = New Drawing.SizeF(212.5!, 23.0!)
        XrLabel14.Text = "XrLabel14"
        '
        'ReportHeader4
        '
        ReportHeader4.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel13})
        ReportHeader4.HeightF = 23.0!
        ReportHeader4.Name = "ReportHeader4"
        '
        'XrLabel13
        '
        XrLabel13.CanShrink = True
        XrLabel13.Font = New Drawing.Font("Verdana", 8.25!, Drawing.FontStyle.Bold)
        XrLabel13.LocationFloat = New DevExpress.Utils.PointFloat(51.04173!, 0.0!)
        XrLabel13.Name = "XrLabel13"
        XrLabel13.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel13.SizeF = New Drawing.SizeF(500.0!, 23.0!)
        XrLabel13.StylePriority.UseFont = False
        XrLabel13.Text = "Jobs that run this job using Responses"
        '
        'DetailReport6
        '
        DetailReport6.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail8, ReportHeader6})
        DetailReport6.DataMember = "ReferencingJobTriggers"
        DetailReport6.DataSource = BindingSource1
        DetailReport6.Level = 6
        DetailReport6.Name = "DetailReport6"
        DetailReport6.ReportPrintOptions.PrintOnEmptyDataSource = False
        '
        'Detail8
        '
        Detail8.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel21, XrLabel20})
        Detail8.HeightF = 23.0!
        Detail8.Name = "Detail8"
        '
        'XrLabel21
        '
        XrLabel21.CanShrink = True
        XrLabel21.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "ReferencingJobTriggers.LinkDescription")})
        XrLabel21.LocationFloat = New DevExpress.Utils.PointFloat(298.9583!, 0.0!)
        XrLabel21.Name = "XrLabel21"
        XrLabel21.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel21.SizeF = New Drawing.SizeF(341.0415!, 23.0!)
        XrLabel21.Text = "XrLabel21"
        '
        'XrLabel20
        '
        XrLabel20.CanShrink = True
        XrLabel20.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "ReferencingJobTriggers.ObjectA.BindingDescription")})
        XrLabel20.LocationFloat = New DevExpress.Utils.PointFloat(74.99994!, 0.0!)
        XrLabel20.Name = "XrLabel20"
        XrLabel20.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel20.SizeF = New Drawing.SizeF(212.5!, 23.0!)
        XrLabel20.Text = "XrLabel20"
        '
        'ReportHeader6
        '
        ReportHeader6.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel19})
        ReportHeader6.HeightF = 23.0!
        ReportHeader6.Name = "ReportHeader6"
        '
        'XrLabel19
        '
        XrLabel19.CanShrink = True
        XrLabel19.Font = New Drawing.Font("Verdana", 8.25!, Drawing.FontStyle.Bold)
        XrLabel19.LocationFloat = New DevExpress.Utils.PointFloat(51.04173!, 0.0!)
        XrLabel19.Name = "XrLabel19"
        XrLabel19.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel19.SizeF = New Drawing.SizeF(500.0!, 23.0!)
        XrLabel19.StylePriority.UseFont = False
        XrLabel19.Text = "Jobs that have Triggers linked to this job"
        '
        'DetailReport7
        '
        DetailReport7.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail9, ReportHeader7})
        DetailReport7.DataMember = "Agents"
        DetailReport7.DataSource = BindingSource1
        DetailReport7.FormattingRules.Add(HideIfNotControllerServer)
        DetailReport7.Level = 7
        DetailReport7.Name = "DetailReport7"
        '
        'Detail9
        '
        Detail9.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel22})
        Detail9.HeightF = 23.0!
        Detail9.Name = "Detail9"
        '
        'XrLabel22
        '
        XrLabel22.CanShrink = True
        XrLabel22.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Agents.Agent.BindingDescription")})
        XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(74.99994!, 0.0!)
        XrLabel22.Name = "XrLabel22"
        XrLabel22.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel22.SizeF = New Drawing.SizeF(436.4584!, 23.0!)
        XrLabel22.Text = "XrLabel22"
        '
        'ReportHeader7
        '
        ReportHeader7.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabel24, XrLabel23})
        ReportHeader7.HeightF = 46.00002!
        ReportHeader7.Name = "ReportHeader7"
        '
        'XrLabel24
        '
        XrLabel24.CanShrink = True
        XrLabel24.FormattingRules.Add(HideIfNotRunOnController)
        XrLabel24.LocationFloat = New DevExpress.Utils.PointFloat(75.0!, 23.00002!)
        XrLabel24.Name = "XrLabel24"
        XrLabel24.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel24.SizeF = New Drawing.SizeF(100.0!, 23.0!)
        XrLabel24.Text = "Controller"
        '
        'HideIfNotRunOnController
        '
        HideIfNotRunOnController.Condition = "[Job.JobQueue.RunOnController]=false"
        HideIfNotRunOnController.Formatting.Visible = DevExpress.Utils.DefaultBoolean.[False]
        HideIfNotRunOnController.Name = "HideIfNotRunOnController"
        '
        'XrLabel23
        '
        XrLabel23.CanShrink = True
        XrLabel23.Font = New Drawing.Font("Verdana", 8.25!, Drawing.FontStyle.Bold)
        XrLabel23.LocationFloat = New DevExpress.Utils.PointFloat(51.04173!, 0.0!)
        XrLabel23.Name = "XrLabel23"
        XrLabel23.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel23.SizeF = New Drawing.SizeF(500.0!, 23.0!)
        XrLabel23.StylePriority.UseFont = False
        XrLabel23.Text = "Execution Targets"
        '
        'HideIfNotControllerServer
        '
        HideIfNotControllerServer.Condition = "[Job.DataContext.Scheduler.IsController]=false"
        HideIfNotControllerServer.Formatting.Visible = DevExpress.Utils.DefaultBoolean.[False]
        HideIfNotControllerServer.Name = "HideIfNotControllerServer"
        '
        'XrLabel26
        '
        XrLabel26.CanShrink = True
        XrLabel26.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Job.Description")})
        XrLabel26.LocationFloat = New DevExpress.Utils.PointFloat(60.62495!, 23.0!)
        XrLabel26.Multiline = True
        XrLabel26.Name = "XrLabel26"
        XrLabel26.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        XrLabel26.ProcessNullValues = DevExpress.XtraReports.UI.ValueSuppressType.SuppressAndShrink
        XrLabel26.Scripts.OnEvaluateBinding = "ExtendedDescription_EvaluateBinding"
        XrLabel26.SizeF = New Drawing.SizeF(567.0834!, 23.0!)
        XrLabel26.Text = "XrLabel4"
        '
        'JobInventoryReport
        '
        Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail, TopMargin, BottomMargin, GroupHeader1, DetailReport, DetailReport1, DetailReport2, DetailReport3, DetailReport4, DetailReport5, DetailReport6, DetailReport7})
        DataSource = BindingSource1
        FormattingRuleSheet.AddRange(New DevExpress.XtraReports.UI.FormattingRule() {HideIfNotRunOnController, HideIfNotControllerServer})
        Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {ShowDescription})
        ReportTitle = "Job Inventory"
        ScriptsSource = resources.GetString("$this.ScriptsSource")
        Version = "13.1"
        Controls.SetChildIndex(DetailReport7, 0)
        Controls.SetChildIndex(DetailReport6, 0)
        Controls.SetChildIndex(DetailReport5, 0)
        Controls.SetChildIndex(DetailReport4, 0)
        Controls.SetChildIndex(DetailReport3, 0)
        Controls.SetChildIndex(DetailReport2, 0)
        Controls.SetChildIndex(DetailReport1, 0)
        Controls.SetChildIndex(DetailReport, 0)
        Controls.SetChildIndex(GroupHeader1, 0)
        Controls.SetChildIndex(BottomMargin, 0)
        Controls.SetChildIndex(TopMargin, 0)
        Controls.SetChildIndex(Detail, 0)
        CType(BindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents BindingSource1 As Windows.Forms.BindingSource
    Friend WithEvents GroupHeader1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail1 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents XrLabel5 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel6 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport1 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail2 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrLabel8 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel7 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportHeader1 As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents DetailReport2 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail3 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrLabel10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportHeader2 As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents XrLabel9 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport3 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail4 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrLabel12 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents stepDescription As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportHeader3 As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents XrLabel11 As DevExpress.XtraReports.UI.XRLabel
    Public WithEvents ShowDescription As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents DetailReport4 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail6 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrLabel17 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel18 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportHeader5 As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents XrLabel16 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport5 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail7 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrLabel15 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel14 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportHeader4 As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents XrLabel13 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport6 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail8 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrLabel21 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel20 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportHeader6 As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents XrLabel19 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailReport7 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail9 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrLabel22 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportHeader7 As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents XrLabel24 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents HideIfNotRunOnController As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents XrLabel23 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents HideIfNotControllerServer As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents XrLabel26 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
End Class
