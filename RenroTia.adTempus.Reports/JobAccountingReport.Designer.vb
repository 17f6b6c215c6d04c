Imports RenroTia.adTempus.Client

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JobAccountingReport
    Inherits LandscapeReportWithDateTimeRange

    'Требуется для конструктора отчетов (платформы Windows Forms)
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора отчетов (платформы Windows Forms)
    'Для ее изменения используйте конструктор отчетов (платформы Windows Forms).  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора отчетов (платформы Windows Forms)
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim XrSummary1 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary2 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary3 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(JobAccountingReport))
        Me.GroupHeader1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.jobName = New DevExpress.XtraReports.UI.XRLabel()
        Me.groupName = New DevExpress.XtraReports.UI.XRLabel()
        Me.GroupFooter1 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.cpuTimeSummary = New DevExpress.XtraReports.UI.XRLabel()
        Me.elapsedTimeSummary = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel17 = New DevExpress.XtraReports.UI.XRLabel()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.XrPanel1 = New DevExpress.XtraReports.UI.XRPanel()
        Me.XrLabel7 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel6 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel8 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel9 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel10 = New DevExpress.XtraReports.UI.XRLabel()
        Me.instanceIDLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.instanceStatus = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel5 = New DevExpress.XtraReports.UI.XRLabel()
        Me.BindingSource1 = New System.Windows.Forms.BindingSource(Me.components)
        Me.elapsedTimeLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.CPUTime = New DevExpress.XtraReports.UI.CalculatedField()
        Me.cpuTimeLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.StepsDetail = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail1 = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrLabel16 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel15 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel14 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel13 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel12 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel11 = New DevExpress.XtraReports.UI.XRLabel()
        Me.StepCPUTime = New DevExpress.XtraReports.UI.CalculatedField()
        Me.GroupHeader2 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'dateRangeLabel
        '
        Me.dateRangeLabel.StylePriority.UseTextAlignment = False
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.cpuTimeLabel, Me.elapsedTimeLabel, Me.instanceIDLabel, Me.instanceStatus, Me.XrLabel4, Me.XrLabel5})
        Me.Detail.HeightF = 23.0!
        Me.Detail.Scripts.OnBeforePrint = "Detail_BeforePrint"
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 106.25!
        '
        'titleLabel
        '
        Me.titleLabel.StylePriority.UseFont = False
        Me.titleLabel.StylePriority.UseTextAlignment = False
        Me.titleLabel.Text = "Job Accounting Report"
        '
        'pageNumber
        '
        Me.pageNumber.StylePriority.UseTextAlignment = False
        '
        'dataTime
        '
        Me.dataTime.StylePriority.UseTextAlignment = False
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.jobName})
        Me.GroupHeader1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("Job.FullyQualifiedName", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeader1.HeightF = 23.0!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatEveryPage = True
        '
        'jobName
        '
        Me.jobName.BookmarkParent = Me.groupName
        Me.jobName.CanShrink = True
        Me.jobName.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Bookmark", Nothing, "Job.Name"), New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Job.Name", "Job {0}")})
        Me.jobName.LocationFloat = New DevExpress.Utils.PointFloat(29.16667!, 0.0!)
        Me.jobName.Name = "jobName"
        Me.jobName.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.jobName.SizeF = New System.Drawing.SizeF(870.8333!, 23.0!)
        Me.jobName.Text = "jobName"
        '
        'groupName
        '
        Me.groupName.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Job.Group.FullyQualifiedName", "Group {0}"), New DevExpress.XtraReports.UI.XRBinding("Bookmark", Nothing, "Job.Group.Name")})
        Me.groupName.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.groupName.Name = "groupName"
        Me.groupName.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.groupName.SizeF = New System.Drawing.SizeF(655.2083!, 23.0!)
        Me.groupName.Text = "groupName"
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.cpuTimeSummary, Me.elapsedTimeSummary, Me.XrLabel17})
        Me.GroupFooter1.HeightF = 27.16665!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'cpuTimeSummary
        '
        Me.cpuTimeSummary.CanShrink = True
        Me.cpuTimeSummary.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "CPUTime")})
        Me.cpuTimeSummary.LocationFloat = New DevExpress.Utils.PointFloat(700.0!, 0.0!)
        Me.cpuTimeSummary.Name = "cpuTimeSummary"
        Me.cpuTimeSummary.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.cpuTimeSummary.Scripts.OnSummaryCalculated = "cpuTimeSummary_SummaryCalculated"
        Me.cpuTimeSummary.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        XrSummary1.IgnoreNullValues = True
        XrSummary1.Running = DevExpress.XtraReports.UI.SummaryRunning.[Group]
        Me.cpuTimeSummary.Summary = XrSummary1
        Me.cpuTimeSummary.Text = "cpuTimeSummary"
        '
        'elapsedTimeSummary
        '
        Me.elapsedTimeSummary.CanShrink = True
        Me.elapsedTimeSummary.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "ElapsedTime")})
        Me.elapsedTimeSummary.LocationFloat = New DevExpress.Utils.PointFloat(555.2083!, 0.0!)
        Me.elapsedTimeSummary.Name = "elapsedTimeSummary"
        Me.elapsedTimeSummary.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.elapsedTimeSummary.Scripts.OnSummaryCalculated = "elapsedTimeSummary_SummaryCalculated"
        Me.elapsedTimeSummary.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        XrSummary2.IgnoreNullValues = True
        XrSummary2.Running = DevExpress.XtraReports.UI.SummaryRunning.[Group]
        Me.elapsedTimeSummary.Summary = XrSummary2
        Me.elapsedTimeSummary.Text = "elapsedTimeSummary"
        '
        'XrLabel17
        '
        Me.XrLabel17.CanShrink = True
        Me.XrLabel17.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "InstanceID")})
        Me.XrLabel17.LocationFloat = New DevExpress.Utils.PointFloat(48.95833!, 0.0!)
        Me.XrLabel17.Name = "XrLabel17"
        Me.XrLabel17.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel17.SizeF = New System.Drawing.SizeF(142.7084!, 23.0!)
        XrSummary3.FormatString = "Total instances: {0}"
        XrSummary3.Func = DevExpress.XtraReports.UI.SummaryFunc.Count
        XrSummary3.Running = DevExpress.XtraReports.UI.SummaryRunning.[Group]
        Me.XrLabel17.Summary = XrSummary3
        Me.XrLabel17.Text = "XrLabel17"
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPanel1})
        Me.PageHeader.HeightF = 23.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'XrPanel1
        '
        Me.XrPanel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.XrPanel1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel7, Me.XrLabel2, Me.XrLabel6, Me.XrLabel8, Me.XrLabel9, Me.XrLabel10})
        Me.XrPanel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrPanel1.Name = "XrPanel1"
        Me.XrPanel1.SizeF = New System.Drawing.SizeF(900.0!, 23.0!)
        Me.XrPanel1.StylePriority.UseBackColor = False
        '
        'XrLabel7
        '
        Me.XrLabel7.CanShrink = True
        Me.XrLabel7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
        Me.XrLabel7.LocationFloat = New DevExpress.Utils.PointFloat(555.2083!, 0.0!)
        Me.XrLabel7.Name = "XrLabel7"
        Me.XrLabel7.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel7.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.XrLabel7.StylePriority.UseFont = False
        Me.XrLabel7.Text = "Elapsed"
        '
        'XrLabel2
        '
        Me.XrLabel2.CanShrink = True
        Me.XrLabel2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(48.95833!, 0.0!)
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(67.70834!, 23.0!)
        Me.XrLabel2.StylePriority.UseFont = False
        Me.XrLabel2.Text = "Instance"
        '
        'XrLabel6
        '
        Me.XrLabel6.CanShrink = True
        Me.XrLabel6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
        Me.XrLabel6.LocationFloat = New DevExpress.Utils.PointFloat(128.125!, 0.0!)
        Me.XrLabel6.Name = "XrLabel6"
        Me.XrLabel6.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel6.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.XrLabel6.StylePriority.UseFont = False
        Me.XrLabel6.Text = "Status"
        '
        'XrLabel8
        '
        Me.XrLabel8.CanShrink = True
        Me.XrLabel8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
        Me.XrLabel8.LocationFloat = New DevExpress.Utils.PointFloat(266.6667!, 0.0!)
        Me.XrLabel8.Name = "XrLabel8"
        Me.XrLabel8.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel8.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.XrLabel8.StylePriority.UseFont = False
        Me.XrLabel8.Text = "Start"
        '
        'XrLabel9
        '
        Me.XrLabel9.CanShrink = True
        Me.XrLabel9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
        Me.XrLabel9.LocationFloat = New DevExpress.Utils.PointFloat(404.6667!, 0.0!)
        Me.XrLabel9.Name = "XrLabel9"
        Me.XrLabel9.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel9.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.XrLabel9.StylePriority.UseFont = False
        Me.XrLabel9.Text = "Finish"
        '
        'XrLabel10
        '
        Me.XrLabel10.CanShrink = True
        Me.XrLabel10.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
        Me.XrLabel10.LocationFloat = New DevExpress.Utils.PointFloat(700.0!, 0.0!)
        Me.XrLabel10.Name = "XrLabel10"
        Me.XrLabel10.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel10.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.XrLabel10.StylePriority.UseFont = False
        Me.XrLabel10.Text = "CPU"
        '
        'instanceIDLabel
        '
        Me.instanceIDLabel.CanShrink = True
        Me.instanceIDLabel.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "InstanceID"), New DevExpress.XtraReports.UI.XRBinding("Tag", Nothing, "OID.ObjectID", "{0:N}")})
        Me.instanceIDLabel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.instanceIDLabel.ForeColor = System.Drawing.Color.Blue
        Me.instanceIDLabel.LocationFloat = New DevExpress.Utils.PointFloat(48.95833!, 0.0!)
        Me.instanceIDLabel.Name = "instanceIDLabel"
        Me.instanceIDLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.instanceIDLabel.Scripts.OnPreviewClick = "instanceIDLabel_PreviewClick"
        Me.instanceIDLabel.Scripts.OnPreviewMouseMove = "instanceIDLabel_PreviewMouseMove"
        Me.instanceIDLabel.SizeF = New System.Drawing.SizeF(79.16669!, 23.0!)
        Me.instanceIDLabel.StylePriority.UseFont = False
        Me.instanceIDLabel.StylePriority.UseForeColor = False
        Me.instanceIDLabel.Text = "instanceIDLabel"
        '
        'instanceStatus
        '
        Me.instanceStatus.CanShrink = True
        Me.instanceStatus.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "StatusDescription")})
        Me.instanceStatus.LocationFloat = New DevExpress.Utils.PointFloat(128.125!, 0.0!)
        Me.instanceStatus.Name = "instanceStatus"
        Me.instanceStatus.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.instanceStatus.SizeF = New System.Drawing.SizeF(138.5417!, 23.0!)
        Me.instanceStatus.Text = "instanceStatus"
        '
        'XrLabel4
        '
        Me.XrLabel4.CanShrink = True
        Me.XrLabel4.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "ExecutionStart", "{0:yyyy-MM-dd HH:mm:ss}")})
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(266.6667!, 0.0!)
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(138.0!, 23.0!)
        Me.XrLabel4.Text = "XrLabel3"
        '
        'XrLabel5
        '
        Me.XrLabel5.CanShrink = True
        Me.XrLabel5.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "ExecutionFinish", "{0:yyyy-MM-dd HH:mm:ss}")})
        Me.XrLabel5.LocationFloat = New DevExpress.Utils.PointFloat(404.6667!, 0.0!)
        Me.XrLabel5.Name = "XrLabel5"
        Me.XrLabel5.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel5.SizeF = New System.Drawing.SizeF(138.5416!, 23.0!)
        Me.XrLabel5.Text = "XrLabel4"
        '
        'BindingSource1
        '
        Me.BindingSource1.DataSource = GetType(ExecutionHistoryItem)
        '
        'elapsedTimeLabel
        '
        Me.elapsedTimeLabel.CanShrink = True
        Me.elapsedTimeLabel.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "ElapsedTime")})
        Me.elapsedTimeLabel.LocationFloat = New DevExpress.Utils.PointFloat(555.2083!, 0.0!)
        Me.elapsedTimeLabel.Name = "elapsedTimeLabel"
        Me.elapsedTimeLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.elapsedTimeLabel.Scripts.OnBeforePrint = "elapsedTimeLabel_BeforePrint"
        Me.elapsedTimeLabel.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.elapsedTimeLabel.Text = "elapsedTimeLabel"
        '
        'CPUTime
        '
        Me.CPUTime.Expression = "[UserModeTime] + [KernelModeTime]"
        Me.CPUTime.FieldType = DevExpress.XtraReports.UI.FieldType.Int32
        Me.CPUTime.Name = "CPUTime"
        '
        'cpuTimeLabel
        '
        Me.cpuTimeLabel.CanShrink = True
        Me.cpuTimeLabel.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "CPUTime")})
        Me.cpuTimeLabel.LocationFloat = New DevExpress.Utils.PointFloat(700.0!, 0.0!)
        Me.cpuTimeLabel.Name = "cpuTimeLabel"
        Me.cpuTimeLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.cpuTimeLabel.Scripts.OnBeforePrint = "cpuTimeLabel_BeforePrint"
        Me.cpuTimeLabel.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.cpuTimeLabel.Text = "cpuTimeLabel"
        '
        'StepsDetail
        '
        Me.StepsDetail.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail1})
        Me.StepsDetail.DataMember = "Steps"
        Me.StepsDetail.DataSource = Me.BindingSource1
        Me.StepsDetail.Level = 0
        Me.StepsDetail.Name = "StepsDetail"
        Me.StepsDetail.Scripts.OnBeforePrint = "StepsDetail_BeforePrint"
        '
        'Detail1
        '
        Me.Detail1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel16, Me.XrLabel15, Me.XrLabel14, Me.XrLabel13, Me.XrLabel12, Me.XrLabel11})
        Me.Detail1.HeightF = 23.0!
        Me.Detail1.Name = "Detail1"
        Me.Detail1.SortFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("StepNumber", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        '
        'XrLabel16
        '
        Me.XrLabel16.CanShrink = True
        Me.XrLabel16.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Steps.StepCPUTime")})
        Me.XrLabel16.LocationFloat = New DevExpress.Utils.PointFloat(700.0!, 0.0!)
        Me.XrLabel16.Name = "XrLabel16"
        Me.XrLabel16.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel16.Scripts.OnBeforePrint = "XrLabel16_BeforePrint"
        Me.XrLabel16.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.XrLabel16.Text = "XrLabel16"
        '
        'XrLabel15
        '
        Me.XrLabel15.CanShrink = True
        Me.XrLabel15.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Steps.ElapsedTime")})
        Me.XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(555.2083!, 0.0!)
        Me.XrLabel15.Name = "XrLabel15"
        Me.XrLabel15.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel15.Scripts.OnBeforePrint = "XrLabel15_BeforePrint"
        Me.XrLabel15.SizeF = New System.Drawing.SizeF(100.0!, 23.0!)
        Me.XrLabel15.Text = "XrLabel15"
        '
        'XrLabel14
        '
        Me.XrLabel14.CanShrink = True
        Me.XrLabel14.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Steps.ExecutionFinish", "{0:yyyy-MM-dd HH:mm:ss}")})
        Me.XrLabel14.LocationFloat = New DevExpress.Utils.PointFloat(404.6667!, 0.0!)
        Me.XrLabel14.Name = "XrLabel14"
        Me.XrLabel14.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel14.SizeF = New System.Drawing.SizeF(138.5416!, 23.0!)
        Me.XrLabel14.Text = "XrLabel14"
        '
        'XrLabel13
        '
        Me.XrLabel13.CanShrink = True
        Me.XrLabel13.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Steps.ExecutionStart", "{0:yyyy-MM-dd HH:mm:ss}")})
        Me.XrLabel13.LocationFloat = New DevExpress.Utils.PointFloat(266.6667!, 0.0!)
        Me.XrLabel13.Name = "XrLabel13"
        Me.XrLabel13.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel13.SizeF = New System.Drawing.SizeF(138.0!, 23.0!)
        Me.XrLabel13.Text = "XrLabel13"
        '
        'XrLabel12
        '
        Me.XrLabel12.CanShrink = True
        Me.XrLabel12.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Steps.StatusDescription")})
        Me.XrLabel12.LocationFloat = New DevExpress.Utils.PointFloat(128.125!, 0.0!)
        Me.XrLabel12.Name = "XrLabel12"
        Me.XrLabel12.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel12.SizeF = New System.Drawing.SizeF(138.5417!, 23.0!)
        Me.XrLabel12.Text = "XrLabel12"
        '
        'XrLabel11
        '
        Me.XrLabel11.CanShrink = True
        Me.XrLabel11.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Steps.StepNumber")})
        Me.XrLabel11.LocationFloat = New DevExpress.Utils.PointFloat(79.16666!, 0.0!)
        Me.XrLabel11.Name = "XrLabel11"
        Me.XrLabel11.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel11.SizeF = New System.Drawing.SizeF(37.5!, 23.0!)
        Me.XrLabel11.Text = "XrLabel11"
        '
        'StepCPUTime
        '
        Me.StepCPUTime.DataMember = "Steps"
        Me.StepCPUTime.Expression = "[KernelModeTime] + [UserModeTime]"
        Me.StepCPUTime.FieldType = DevExpress.XtraReports.UI.FieldType.Int32
        Me.StepCPUTime.Name = "StepCPUTime"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.groupName})
        Me.GroupHeader2.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("Job.Group.FullyQualifiedName", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeader2.HeightF = 23.0!
        Me.GroupHeader2.Level = 1
        Me.GroupHeader2.Name = "GroupHeader2"
        Me.GroupHeader2.RepeatEveryPage = True
        '
        'JobAccountingReport
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail, Me.TopMargin, Me.BottomMargin, Me.GroupHeader1, Me.GroupFooter1, Me.PageHeader, Me.StepsDetail, Me.GroupHeader2})
        Me.CalculatedFields.AddRange(New DevExpress.XtraReports.UI.CalculatedField() {Me.CPUTime, Me.StepCPUTime})
        Me.DataSource = Me.BindingSource1
        Me.Margins = New System.Drawing.Printing.Margins(100, 100, 106, 48)
        Me.ReportTitle = "Job Accounting Report"
        Me.ScriptsSource = resources.GetString("$this.ScriptsSource")
        Me.Version = "13.1"
        Me.Controls.SetChildIndex(Me.GroupHeader2, 0)
        Me.Controls.SetChildIndex(Me.StepsDetail, 0)
        Me.Controls.SetChildIndex(Me.PageHeader, 0)
        Me.Controls.SetChildIndex(Me.GroupFooter1, 0)
        Me.Controls.SetChildIndex(Me.GroupHeader1, 0)
        Me.Controls.SetChildIndex(Me.BottomMargin, 0)
        Me.Controls.SetChildIndex(Me.TopMargin, 0)
        Me.Controls.SetChildIndex(Me.Detail, 0)
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents BindingSource1 As System.Windows.Forms.BindingSource
    Friend WithEvents GroupHeader1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents jobName As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents GroupFooter1 As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents XrPanel1 As DevExpress.XtraReports.UI.XRPanel
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel6 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel8 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel9 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents instanceIDLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents instanceStatus As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel5 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents cpuTimeLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents elapsedTimeLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents CPUTime As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents XrLabel7 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents StepsDetail As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail1 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrLabel15 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel14 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel13 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel12 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel11 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents StepCPUTime As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents XrLabel16 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents cpuTimeSummary As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents elapsedTimeSummary As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel17 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents GroupHeader2 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents groupName As DevExpress.XtraReports.UI.XRLabel
End Class
