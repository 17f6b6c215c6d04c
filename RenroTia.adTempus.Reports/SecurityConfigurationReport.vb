' Fills in a security configuration report. For each SecurityEntity row, it shows or hides the
' roles section and binds the SecuredObjectsDetail section to that entity's permission entries.
' For each entry row in that section, it writes the granted and denied permission text and
' describes the secured object. Detail2 reads its current row from SecuredObjectsDetail, so it
' depends on the DataSource set in Detail's handler.
Imports RenroTia.adTempus.Client
Imports RenroTia.adTempus.Client.Collections
Imports System.Text

Public Class SecurityConfigurationReport

    Private Sub Detail_BeforePrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles Detail.BeforePrint
        Dim row As SecurityEntity = TryCast(GetCurrentRow(), SecurityEntity)
        ' A row that is not a SecurityEntity hides the permissions section but leaves RoleDetails
        ' visible or hidden as it was for the previous row.
        If row Is Nothing Then
            Me.SecuredObjectsDetail.Visible = False
            Return
        Else
            If row.Roles.Count = 0 Then
                Me.RoleDetails.Visible = False
            Else
                Me.RoleDetails.Visible = True
            End If

            Dim grantedACECOllection As AccessControlEntryCollection = row.GetPermissions
            ' When the entity has no entries, the section is hidden and keeps its previous
            ' DataSource.
            If grantedACECOllection.Count = 0 Then
                Me.SecuredObjectsDetail.Visible = False
                Return
            Else
                Me.SecuredObjectsDetail.Visible = True
                Me.SecuredObjectsDetail.DataSource = grantedACECOllection
            End If

        End If

    End Sub

    Private Sub Detail2_BeforePrint(sender As Object, e As System.Drawing.Printing.PrintEventArgs) Handles Detail2.BeforePrint

        Dim ace As AccessControlEntry = TryCast(SecuredObjectsDetail.GetCurrentRow(), AccessControlEntry)

        If ace IsNot Nothing Then

            Dim grantedPermissions As String = ace.GrantedPermissionList
            Dim deniedPermissions As String = ace.DeniedPermissionList
            Dim permissions As New StringBuilder
            If Not String.IsNullOrEmpty(grantedPermissions) Then
                permissions.Append("Grant: " & grantedPermissions)

            End If
            If Not String.IsNullOrEmpty(deniedPermissions) Then
                ' A line break is added only after a Grant line, so an entry with only denials
                ' prints one line.
                If permissions.Length > 0 Then
                    permissions.Append(Environment.NewLine)
                End If
                permissions.Append("Deny:  " & deniedPermissions)
            End If
            Me.permissionList.Text = permissions.ToString

            ' Without a secured object, the entry's OID identifies it instead.
            If ace.SecuredObject Is Nothing Then
                Me.securedObjectDescription.Text = "No secured object for ACE " & ace.OID.ToString
            Else
                Me.securedObjectDescription.Text = ace.SecuredObject.ClassName & " " & ace.SecuredObject.GetDescription

            End If

        End If

    End Sub

End Class
