' Stand-in for the COM server VSSAD6xObjSel (ContainerPicker, ContainerSelectionInfo): the tracking-scope browser of
' 001 frmAuditingScopeDialog. A plain dialog listing the containers under the given root from the directory.
Imports System.DirectoryServices
Imports System.Windows.Forms

Namespace VSSAD6xObjSel

    Public Class ContainerSelectionInfo
        Public Property DistinguishedName As String
        Public Property ObjectClass As String
    End Class

    Public Class ContainerPicker

        ''' <summary>Lists the containers under strRootADsPath (an LDAP path) read with the given credentials; on OK
        ''' the chosen one's DN and most specific class go into objContainerSelectionInfo.</summary>
        Public Function ShowContainerPicker(ByVal strRootADsPath As String, ByVal strUserName As String, ByVal strPassword As String,
                                            ByVal lnghwndOwner As Integer, ByVal strDialogCaption As String, ByVal strDialogTitle As String,
                                            ByRef objContainerSelectionInfo As Object) As DialogResult
            Dim containers As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "DistinguishedName"}
            Using root As New DirectoryEntry(strRootADsPath, strUserName, strPassword),
                  searcher As New DirectorySearcher(root, "(|(objectClass=domainDNS)(objectClass=organizationalUnit)(objectClass=container)(objectClass=builtinDomain))", {"distinguishedName", "objectClass"}, SearchScope.Subtree)
                ' In tree order: each DN is sorted by its components from the root down.
                For Each result In searcher.FindAll().Cast(Of SearchResult)().OrderBy(Function(r) String.Join(",", CStr(r.Properties("distinguishedName")(0)).Split(","c).Reverse()), StringComparer.OrdinalIgnoreCase)
                    Dim classes = result.Properties("objectClass")
                    containers.Items.Add(New ContainerSelectionInfo With {.DistinguishedName = CStr(result.Properties("distinguishedName")(0)), .ObjectClass = CStr(classes(classes.Count - 1))})
                Next
            End Using
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
            Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
            buttons.Controls.AddRange({ok, cancel})
            Using dialog As New Form With {.Text = strDialogCaption, .Width = 480, .Height = 400, .AcceptButton = ok, .CancelButton = cancel, .StartPosition = FormStartPosition.CenterParent, .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False}
                dialog.Controls.AddRange({containers, buttons, New Label With {.Text = strDialogTitle, .Dock = DockStyle.Top, .Visible = strDialogTitle <> ""}})
                Dim result = dialog.ShowDialog(Control.FromHandle(New IntPtr(lnghwndOwner)))
                If result <> DialogResult.OK OrElse containers.SelectedItem Is Nothing Then Return DialogResult.Cancel
                Dim chosen As ContainerSelectionInfo = containers.SelectedItem
                objContainerSelectionInfo.DistinguishedName = chosen.DistinguishedName
                objContainerSelectionInfo.ObjectClass = chosen.ObjectClass
                Return DialogResult.OK
            End Using
        End Function
    End Class

End Namespace
