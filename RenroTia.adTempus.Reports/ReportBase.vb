' Provides the shared base for the reports: it binds rows, manages hidden parameters and a
' case-insensitive property bag, merges duplicate bookmark trees, and keeps header controls
' aligned when page settings change. Initialize is the entry point: it stores the scheduler
' connection, binds the data, builds the document, and then merges bookmarks. The page-settings
' and margins event handlers both go through PageLayoutChanged, which shifts controls, copies the
' new settings into the report, and rebuilds the document. Option Compare Text makes every "="
' string comparison here case-insensitive, including bookmark text matching and the "default"
' instance check.
Option Compare Text

Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI
Imports System.IO
Imports System.Reflection
Imports RenroTia.adTempus.Resources

Public Class ReportBase

    Private m_Scheduler As Client.Scheduler

    Public ReadOnly Property Scheduler As Client.Scheduler
        Get
            Return m_Scheduler
        End Get
    End Property

#Region " Designer Helper "

    <EditorBrowsable(EditorBrowsableState.Advanced)>
    Public Definition As ReportDefinition

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Dim assemblyLocation As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
        ' Points report scripts at the Client and Shared API assemblies in the executing
        ' assembly's folder; the bracketed token in each name is resolved by
        ' ProductProperties.ReplaceTokens.
        ScriptReferences = {ProductProperties.ReplaceTokens(Path.Combine(assemblyLocation, "[APIAssemblyBase].Client")), ProductProperties.ReplaceTokens(Path.Combine(assemblyLocation, "[APIAssemblyBase].Shared"))}
    End Sub

    ''' <summary>
    ''' The order matters: the scheduler must be set before CreateDocument because BeforePrint reads
    ''' it. FixDocumentMap must run last because bookmark nodes exist only after the document is
    ''' built.
    ''' </summary>
    Public Overridable Sub Initialize(connection As Client.Scheduler, source As Object)
        m_Scheduler = connection

        SetDataSource(source)
        CreateDocument()
        FixDocumentMap()
    End Sub

    ''' <summary>
    ''' Fills the designer's BindingSource when one is bound, so the existing binding is kept;
    ''' otherwise the source is assigned directly. It always returns Nothing.
    ''' </summary>
    Protected Overrides Function SetDataSource(newSource As Object) As Object
        ' The detail reports are bound to the designer's BindingSource, so the rows go into it.
        Dim bs As BindingSource = TryCast(DataSource, BindingSource)
        If bs Is Nothing Then
            DataSource = newSource
        Else
            bs.DataSource = newSource
        End If
        Return Nothing
    End Function

#Region " Custom Properties "

    ''' <summary>
    ''' Keys are matched ignoring case, so "Title" and "TITLE" share an entry.
    ''' </summary>
    Private m_CustomProperties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Property CustomProperties As Dictionary(Of String, Object)
        Get
            Return m_CustomProperties
        End Get
    End Property

    ''' <summary>
    ''' Matches names ignoring case, so AddParameterField never adds a second parameter that differs
    ''' only by case.
    ''' </summary>
    Public Function HasParameterField(ByVal paramName As String) As Boolean
        Return Me.Parameters.FirstOrDefault(Function(x) x.Name.Equals(paramName, StringComparison.OrdinalIgnoreCase)) IsNot Nothing
    End Function

    ''' <summary>
    ''' Added parameters are hidden, so no prompt appears for them; values come only through
    ''' SetParameterFieldValue.
    ''' </summary>
    Public Sub AddParameterField(ByVal paramName As String, ByVal paramType As Type)
        If (Not Me.HasParameterField(paramName)) Then
            Dim parameter As Parameter = New Parameter
            parameter.Name = paramName
            parameter.Type = paramType
            parameter.Visible = False
            Me.Parameters.Add(parameter)
        End If
    End Sub

    Public Sub SetParameterFieldValue(ByVal paramName As String, ByVal value As Object)
        ' A value is assigned only when the lookup yields a parameter.
        Dim parameter As Parameter = Me.Parameters(paramName)
        If (parameter IsNot Nothing) Then
            parameter.Value = value
        End If
    End Sub

#End Region

#Region " Report Title "

    Public Property ReportTitle() As String
        Get
            Return titleLabel.Text
        End Get
        Set(ByVal Value As String)
            titleLabel.Text = Value
        End Set
    End Property

#End Region

#Region " Dynamic Layout "

    ''' <summary>
    ''' Records, for one bookmark text, the node chosen to keep together with its page index and
    ''' text.
    ''' </summary>
    Protected Class BookMarkList
        Private m_Node As BookmarkNode
        Private m_Page As Integer
        Private m_Name As String

        Public Property Node() As BookmarkNode
            Get
                Return m_Node
            End Get
            Set(ByVal value As BookmarkNode)
                m_Node = value
            End Set
        End Property
        Public Property Page() As Integer
            Get
                Return m_Page
            End Get
            Set(ByVal value As Integer)
                m_Page = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property
        Public Sub New(ByVal node As BookmarkNode, ByVal page As Integer, ByVal name As String)
            Me.m_Node = node
            Me.m_Page = page
            Me.m_Name = name
        End Sub
    End Class

    ' Required to display the tree correctly
    Protected Sub FixDocumentMap()
        ' Grouping is by bookmark text, compared case-insensitively. For each text, the node on
        ' the lowest page index is kept; on equal pages the first one found stays.
        Dim bookmarks As ArrayList = New ArrayList
        Dim i As Integer = 0
        ' Collect the nodes from all pages. Remove the nodes from their original parent nodes.
        Do While i < Me.PrintingSystem.Document.BookmarkNodes.Count
            Dim n As Integer = Me.IsNodeIncluded(bookmarks, Me.PrintingSystem.Document.BookmarkNodes(i))
            If n = -1 Then
                ' This is the first node seen with this text, so it becomes the keeper for now.
                bookmarks.Add(New ReportBase.BookMarkList(Me.PrintingSystem.Document.BookmarkNodes(i), Me.PrintingSystem.Document.BookmarkNodes(i).PageIndex, Me.PrintingSystem.Document.BookmarkNodes(i).Text))
            ElseIf CType(bookmarks(n), ReportBase.BookMarkList).Page > Me.PrintingSystem.Document.BookmarkNodes(i).PageIndex Then
                CType(bookmarks(n), BookMarkList).Node = Me.PrintingSystem.Document.BookmarkNodes(i)
                CType(bookmarks(n), BookMarkList).Page = Me.PrintingSystem.Document.BookmarkNodes(i).PageIndex
                CType(bookmarks(n), BookMarkList).Name = Me.PrintingSystem.Document.BookmarkNodes(i).Text
            End If

            i += 1
        Loop
        i = 0
        ' Every top-level text was recorded by the first loop, so n is never -1 here.
        Do While i < Me.PrintingSystem.Document.BookmarkNodes.Count
            Dim n As Integer = Me.IsNodeIncluded(bookmarks, Me.PrintingSystem.Document.BookmarkNodes(i))
            ' For a duplicate, its children move under the keeper and the node itself is removed.
            ' For example, top-level "Jobs" on pages 0 and 2 become a single "Jobs" node holding
            ' both sets of children.
            If Not CType(bookmarks(n), BookMarkList).Node Is Me.PrintingSystem.Document.BookmarkNodes(i) Then
                Dim k As Integer = 0
                Do While k < Me.PrintingSystem.Document.BookmarkNodes(i).Nodes.Count
                    CType(bookmarks(n), BookMarkList).Node.Nodes.Add(Me.PrintingSystem.Document.BookmarkNodes(i).Nodes(k))
                    k += 1
                Loop
                Me.PrintingSystem.Document.BookmarkNodes(i).Nodes.Clear()
                Me.PrintingSystem.Document.BookmarkNodes.RemoveAt(i)
                ' Stepping back offsets the removal, so the node that slid into position i is not
                ' skipped.
                i -= 1
            End If

            i += 1
        Loop
    End Sub

    Private Function IsNodeIncluded(ByVal bookmarklist As ArrayList, ByVal bookmarkNode As BookmarkNode) As Integer
        For Each item As BookMarkList In bookmarklist
            If item.Name = bookmarkNode.Text Then
                Return bookmarklist.IndexOf(item)
            End If
        Next
        Return -1
    End Function

    Public Sub PrintingSystem_PageSettingsChanged(sender As Object, e As System.EventArgs)
        PageLayoutChanged(CType(sender, PrintingSystem))
    End Sub 'PrintingSystem_PageSettingsChanged

    Public Sub PrintingSystem_AfterMarginsChange(sender As Object, e As MarginsChangeEventArgs)
        PageLayoutChanged(CType(sender, PrintingSystem))
    End Sub

    Public Sub PageLayoutChanged(ByVal ps As PrintingSystem)
        ' Example: old area 850-100-100=650 and new area 1100-100-100=900 give a shift of -250.
        ' Right-docked controls then move 250 right and the centered one moves 125.
        Dim pageAreaWidth As Integer = ps.PageBounds.Width - ps.PageMargins.Left - ps.PageMargins.Right

        Dim oldPageAreaWidth As Integer = MyBase.PageWidth - MyBase.Margins.Left - MyBase.Margins.Right

        Dim pageWidthShift As Integer = oldPageAreaWidth - pageAreaWidth

        If (pageWidthShift <> 0) Then
            Me.DockControlRight(titleLabel, pageWidthShift)
            Me.DockControlCenter(dataTime, pageWidthShift)
            Me.DockControlRight(pageNumber, pageWidthShift)

            Me.OnPageLayoutChanged(pageWidthShift)

            ' Copying the new settings into the report makes the next call compute a shift of 0,
            ' so controls are not shifted again for the same layout.
            MyBase.Margins.Top = ps.PageMargins.Top
            MyBase.Margins.Bottom = ps.PageMargins.Bottom
            MyBase.Margins.Left = ps.PageMargins.Left
            MyBase.Margins.Right = ps.PageMargins.Right
            MyBase.PaperKind = ps.PageSettings.PaperKind
            MyBase.PaperName = ps.PageSettings.PaperName
            MyBase.Landscape = ps.PageSettings.Landscape

            ' Rebuilding recreates the bookmark nodes, so the map must be merged again.
            MyBase.CreateDocument()
            FixDocumentMap()
        End If
    End Sub

    Public Overrides Sub CreateDocument(ByVal buildPagesInBackground As Boolean)
        MyBase.CreateDocument(buildPagesInBackground)
    End Sub

    ''' <summary>
    ''' This hook lets derived reports move their own controls. It runs after the header controls
    ''' move and before the document is rebuilt.
    ''' </summary>
    Protected Overridable Sub OnPageLayoutChanged(ByVal pageWidthShift As Integer)
    End Sub

    Protected Sub DockControlRight(ByVal control As XRControl, ByVal pageWidthShift As Integer)
        control.Location = New System.Drawing.Point(control.Location.X - pageWidthShift, control.Location.Y)
    End Sub

    Protected Sub DockControlCenter(ByVal control As XRControl, ByVal pageWidthShift As Integer)
        ' CInt rounds halves to even, so an odd shift of 5 moves the control by 2.
        control.Location = New System.Drawing.Point(control.Location.X - CInt((pageWidthShift / 2)), control.Location.Y)
    End Sub

    Private Sub ReportBase_BeforePrint(sender As Object, e As Drawing.Printing.PrintEventArgs) Handles MyBase.BeforePrint
        If Scheduler IsNot Nothing Then
            ' An empty instance name or "default", in any case, shows just the host; otherwise the
            ' format is "host\instance", for example "SRV1\Prod". Nothing is set when no scheduler
            ' was supplied.
            If String.IsNullOrEmpty(Scheduler.InstanceName) OrElse Scheduler.InstanceName = "default" Then
                serverName.Text = Scheduler.HostComputer
            Else
                serverName.Text = Scheduler.HostComputer & "\" & Scheduler.InstanceName
            End If
            dataTime.Text = "Report Produced: " & Date.Now.ToString
        End If
    End Sub

#End Region

End Class
