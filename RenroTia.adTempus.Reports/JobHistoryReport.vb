' Builds grouping bands at runtime for a DevExpress job history report. SetGrouping maps a named
' combination to an ordered list of grouping types. AddGroups passes each type to AddGroup with a
' band level and an indent step. AddGroup adds a bold header caption and a footer row count at one
' level. It also moves the job name column right, so each group added shifts that column further.
Imports DevExpress.XtraReports.UI

Public Class JobHistoryReport
    Public Enum ReportGroupingType
        Job
        Group
        Status
        Queue
    End Enum

    Public Enum ReportGroupingCombination
        None
        Status
        StatusGroup
        StatusGroupJob
        StatusJob
        Group
        GroupJob
        GroupJobStatus
        GroupStatus
        Job
        JobStatus
    End Enum

    Private Const indentAmount As Integer = 25

    ''' <summary>
    ''' The order of the types passed runs from outermost to innermost group; None matches no case
    ''' and adds nothing.
    ''' </summary>
    Public Sub SetGrouping(ByVal groups As ReportGroupingCombination)
        Select Case groups
            Case ReportGroupingCombination.Group
                AddGroups(ReportGroupingType.Group)
            Case ReportGroupingCombination.GroupJob
                AddGroups(ReportGroupingType.Group, ReportGroupingType.Job)
            Case ReportGroupingCombination.GroupJobStatus
                AddGroups(ReportGroupingType.Group, ReportGroupingType.Job, ReportGroupingType.Status)
            Case ReportGroupingCombination.GroupStatus
                AddGroups(ReportGroupingType.Group, ReportGroupingType.Status)
            Case ReportGroupingCombination.Job
                AddGroups(ReportGroupingType.Job)
            Case ReportGroupingCombination.JobStatus
                AddGroups(ReportGroupingType.Job, ReportGroupingType.Status)
            Case ReportGroupingCombination.Status
                AddGroups(ReportGroupingType.Status)
            Case ReportGroupingCombination.StatusGroup
                AddGroups(ReportGroupingType.Status, ReportGroupingType.Group)
            Case ReportGroupingCombination.StatusGroupJob
                AddGroups(ReportGroupingType.Status, ReportGroupingType.Group, ReportGroupingType.Job)
            Case ReportGroupingCombination.StatusJob
                AddGroups(ReportGroupingType.Status, ReportGroupingType.Job)
        End Select
    End Sub

    ''' <summary>
    ''' The first type gets the highest Level, which DevExpress treats as the outermost group, and
    ''' indent 0. For example, Group, Job, Status gives Levels 2, 1, 0 with indents 0, 1, 2. An
    ''' empty call adds no bands.
    ''' </summary>
    Public Sub AddGroups(ByVal ParamArray grouptypes() As ReportGroupingType)
        For i As Integer = 0 To grouptypes.Count - 1
            AddGroup(grouptypes(i), grouptypes.Count - i - 1, i)
        Next
    End Sub

    Private Sub AddGroup(ByVal grouptype As ReportGroupingType, ByVal groupLevel As Integer, ByVal indentLevel As Integer)
        Dim band As New GroupHeaderBand
        band.Name = String.Format("Header{0}", groupLevel.ToString)
        band.Level = groupLevel
        Me.Bands.Add(band)
        band.RepeatEveryPage = True

        Dim BindingFieldName As String
        Dim DisplayExpression As String
        Dim GroupItemName As String

        ' BindingFieldName is the value rows are grouped and counted by, while DisplayExpression
        ' is what the caption shows. For Job, rows group on the fully qualified name but display
        ' the short name.
        Select Case grouptype
            Case ReportGroupingType.Job
                BindingFieldName = "Job.FullyQualifiedName"
                DisplayExpression = "Job.Name"
                GroupItemName = "Job"
            Case ReportGroupingType.Group
                BindingFieldName = "Job.Group.FullyQualifiedName"
                DisplayExpression = "Job.Group.FullyQualifiedName"
                GroupItemName = "Group"
            Case ReportGroupingType.Queue
                BindingFieldName = "Job.JobQueue.Name"
                DisplayExpression = "Job.JobQueue.Name"
                GroupItemName = "Queue"
            Case ReportGroupingType.Status
                BindingFieldName = "StatusDescription"
                DisplayExpression = "StatusDescription"
                GroupItemName = "Status"
            Case Else
                Exit Sub
        End Select

        ' Make The Grouping Field
        Dim GroupField As New GroupField(BindingFieldName)
        band.GroupFields.Add(GroupField)

        ' Group label
        Dim HeaderLabel As XRLabel = New XRLabel
        HeaderLabel.Name = String.Format("HeaderGroupName{0}", groupLevel.ToString)
        ' The format string prefixes the caption, e.g. "Status: " followed by the row's status
        ' description.
        HeaderLabel.DataBindings.Add("Text", Me.DataSource, DisplayExpression, GroupItemName + ": {0}")
        HeaderLabel.Font = New Drawing.Font(HeaderLabel.GetEffectiveFont, FontStyle.Bold)
        ' Each nesting step moves the caption 25 units right, so indent 2 starts at 50.
        HeaderLabel.LeftF = indentLevel * indentAmount
        HeaderLabel.AutoWidth = True
        HeaderLabel.WordWrap = False
        HeaderLabel.CanGrow = True
        HeaderLabel.CanShrink = True

        band.Controls.Add(HeaderLabel)

        ' Matching the band height to the label keeps the header one caption line tall.
        band.HeightF = HeaderLabel.HeightF

        band.Level = groupLevel

        Dim footerBand As New GroupFooterBand()
        footerBand.Name = String.Format("Footer{0}", groupLevel.ToString)
        Bands.Add(footerBand)
        footerBand.Level = band.Level

        Dim footerSummary As XRLabel = New XRLabel
        footerSummary.Name = String.Format("footerSummary{0}", groupLevel.ToString)
        ' Binding Text to OID gives the Count summary one value per row to count.
        footerSummary.DataBindings.Add(New XRBinding("Text", Nothing, "OID"))
        footerSummary.DataBindings.Add(New XRBinding("Tag", Nothing, BindingFieldName))
        footerSummary.AutoWidth = True
        footerSummary.WordWrap = False
        footerSummary.CanGrow = True
        footerSummary.CanShrink = True
        ' The count sits one indent step deeper than its header, e.g. 25 under a caption at 0.
        footerSummary.LeftF = (indentLevel + 1) * indentAmount

        footerBand.HeightF = footerSummary.HeightF

        Dim summary As XRSummary = New XRSummary
        summary.Func = SummaryFunc.Count
        ' Running per group resets the count at each group footer instead of totalling the whole
        ' report.
        summary.Running = SummaryRunning.Group

        footerSummary.Summary = summary
        footerSummary.Scripts.OnSummaryCalculated = "FooterSummary_SummaryCalculated"

        footerBand.Controls.Add(footerSummary)

        ' Each added group pushes the job name column and its heading 25 units right and narrows
        ' the column by the same amount. With three groups the column moves 75 units, clearing the
        ' deepest caption indent.
        Me.jobName.WidthF -= indentAmount
        Me.jobName.LeftF += indentAmount
        Me.jobNameHeader.LeftF += indentAmount
    End Sub
End Class
