Namespace Configuration
    ''' <summary>Read-only list of a domain entry's connection and tracking settings.</summary>
    Friend Class ServerPropertiesDialog
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' This is the only mode, and OnLoad fills the list just for this value.
        ''' </summary>
        Public Enum DialogShowMode
            DialogShowModeDomainProperties = 1
        End Enum

        ''' <summary>
        ''' Must be set before the form is shown, because OnLoad reads it.
        ''' </summary>
        Public DomainSelectionObject As ADChangeTracker.DomainSelectionInfo
        Private ReadOnly _mode As DialogShowMode
        ''' <summary>
        ''' The constructor adds two columns, Property and Value, and AddProperty supplies one row
        ''' holding both.
        ''' </summary>
        Private ReadOnly PropertyList As New ListView With {.View = View.Details, .FullRowSelect = True, .HeaderStyle = ColumnHeaderStyle.Nonclickable, .Location = New Point(12, 12), .Size = New Size(420, 220), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        ''' <summary>
        ''' DialogResult Cancel together with CancelButton makes both Close and Esc dismiss the
        ''' dialog.
        ''' </summary>
        Private ReadOnly CloseCommand As New Button With {.Text = "Close", .DialogResult = DialogResult.Cancel, .Location = New Point(357, 242), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}

        Public Sub New(ByVal mode As DialogShowMode)
            _mode = mode
            Me.Text = "Domain Properties"
            Me.MinimizeBox = False
            Me.ShowInTaskbar = False
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ClientSize = New Size(444, 276)
            Me.CancelButton = CloseCommand
            PropertyList.Columns.Add("Property", 150)
            PropertyList.Columns.Add("Value", 250)
            Me.Controls.Add(PropertyList)
            Me.Controls.Add(CloseCommand)
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ' Any other mode, or no entry, leaves the list empty and keeps the plain caption.
            If _mode <> DialogShowMode.DialogShowModeDomainProperties OrElse DomainSelectionObject Is Nothing Then Exit Sub
            With DomainSelectionObject
                Me.Text = "Domain Properties - " & .DomainName
                AddProperty("Domain name", .DomainName)
                AddProperty("Domain controller", .DCName)
                ' Empty values are shown as placeholder wording: no user name means the current
                ' user, and no scope means the whole domain.
                AddProperty("Connect as", If(String.IsNullOrEmpty(.UserName), "(current user)", .UserName))
                ' Scope entries are stored separated by '|'; for example 'OU=A|OU=B' is shown as
                ' 'OU=A; OU=B'.
                AddProperty("Tracking scope", If(String.IsNullOrEmpty(.AuditingScope), "(entire domain)", .AuditingScope.Replace("|", "; ")))
                AddProperty("Track GPO changes", If(.IncludeGPOAuditing, "Yes", "No"))
                AddProperty("Use security event log", If(.CollectEventLog, "Yes", "No"))
                ' Dates are shown in the current culture's default format.
                AddProperty("Created", .CreatedDate.ToString())
                AddProperty("Modified", .ModifiedDate.ToString())
            End With
        End Sub

        Private Sub AddProperty(ByVal name As String, ByVal value As String)
            PropertyList.Items.Add(New ListViewItem(New String() {name, value}))
        End Sub
    End Class
End Namespace
