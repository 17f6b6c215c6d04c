<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class GenericReport
    Inherits ReportBase

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    'NOTA: La procedura che segue è richiesta da Progettazione report
    'Può essere modificata in Progettazione report.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public WithEvents MainBindingSource As BindingSource

    'NOTA: Per richiamare Progettazione report è richiesta la procedura che segue
    'Può essere modificata tramite Progettazione report.  
    'Non modificarla tramite l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MainBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.MainBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.titleLabel.StylePriority.UseFont = False
        Me.titleLabel.StylePriority.UseTextAlignment = False
        Me.titleLabel.Text = "[Title]"
        Me.pageNumber.StylePriority.UseTextAlignment = False
        Me.dataTime.StylePriority.UseTextAlignment = False
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail, Me.TopMargin, Me.BottomMargin})
        Me.DataSource = Me.MainBindingSource
        Me.ReportTitle = "[Title]"
        Me.Version = "13.1"
        CType(Me.MainBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
