' A DevExpress report that adds script imports and, when given new data, copies any object
' sequence into a list. It then either assigns that data directly or routes it through the
' existing BindingSource, which dynamic-list parameter lookups also use.
Imports DevExpress.XtraReports.Parameters
Imports RenroTia.adTempus.Resources

Public Class GenericReport
    Inherits ReportBase

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Report scripts receive these Imports, with the bracketed namespace token replaced first.
        ScriptsSource = ProductProperties.ReplaceTokens(
"Imports [APINamespaceBase].Client
Imports [APINamespaceBase].Shared
Imports [APINamespaceBase].Reports

")
    End Sub

    Protected Overrides Function SetDataSource(newSource As Object) As Object

        ' Enumerating once into a list gives the report a fixed snapshot, not a sequence that
        ' would be re-evaluated.
        Dim ie as IEnumerable(Of Object) = TryCast(newSource, IEnumerable(Of Object))
        If ie IsNot Nothing Then
            Dim l As New List(Of Object)
            l.AddRange(ie)
            newSource = l
        End If

        Dim bs As BindingSource = TryCast(DataSource, BindingSource)

        If bs Is Nothing Then
            DataSource = newSource

        Else
            bs.DataSource = newSource
            ' Dynamic-list lookups are repointed at the shared BindingSource so their choices
            ' follow the new data.
            For Each param As Parameter In Me.Parameters
                Dim dll = TryCast(param.LookUpSettings, DynamicListLookUpSettings)
                If dll IsNot Nothing Then
                    dll.DataSource = bs
                End If
            Next
        End If

        Return Nothing

    End Function

End Class
