''' <summary>
''' Report base that binds to the Job type through a binding source, so reports built on it work on
''' Job records.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class JobReportBase
    Inherits ReportBase

    Private components As System.ComponentModel.IContainer
    Friend BindingSource1 As System.Windows.Forms.BindingSource

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The binding source was created inside components, so disposing that container also
        ' disposes the binding source.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BindingSource1 = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'BindingSource1
        '
        Me.BindingSource1.DataSource = GetType(RenroTia.adTempus.Client.Job)
        '
        'JobReportBase
        '
        Me.DataSource = Me.BindingSource1
        Me.Version = "13.1"
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
