<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SecurityEntityReportBase
    Inherits RenroTia.adTempus.Reports.ReportBase

    'Overrides für XtraReport setzt die Komponentenliste unter Verwendung von Dispose() ein, um die Komponenten zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Designer erforderlich.
    'Das Bearbeiten ist mit dem Designer von Windows Forms möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        SecurityEntityBindingSource = New BindingSource(components)
        CType(SecurityEntityBindingSource, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, ComponentModel.ISupportInitialize).BeginInit()
        ' 
        ' Detail
        ' 
        Detail.HeightF = 56.25F
        ' 
        ' SecurityEntityBindingSource
        ' 
        SecurityEntityBindingSource.DataSource = GetType(Client.SecurityEntity)
        ' 
        ' SecurityEntityReportBase
        ' 
        Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail})
        DataSource = SecurityEntityBindingSource
        Version = "13.1"
        CType(SecurityEntityBindingSource, ComponentModel.ISupportInitialize).EndInit()
        CType(Me, ComponentModel.ISupportInitialize).EndInit()
    End Sub

    Public WithEvents SecurityEntityBindingSource As BindingSource

End Class
