Imports Pelvera.ADChangeTracker.Common
Imports ADChangeTracker.Configuration

''' <summary>
''' Search change history: the criteria (dates, change type, object class, one field filter,
''' domains), optionally taken from a saved template of SearchTemplates.xml, or saved there under the
''' name typed in its box. OK leaves them in SearchSettingsObject.
''' </summary>
Friend Class SearchDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set only by ReadCriteria. After OK it holds the validated criteria, and Save also fills it
    ''' before the template row is written.
    ''' </summary>
    Public SearchSettingsObject As ReportFilter

    ''' <summary>
    ''' Editable list: item 0 is the '(new search)' placeholder, the other items are saved template
    ''' names, and any typed text is the name Save uses.
    ''' </summary>
    Private WithEvents TemplateCombo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDown, .Location = New Point(130, 12), .Width = 300}
    Private ReadOnly FromDate As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Location = New Point(130, 44), .Width = 120}
    Private ReadOnly ToDate As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Location = New Point(310, 44), .Width = 120}
    ''' <summary>
    ''' The item index is stored as ReportFilter.ChangeType: 0 is All and 1 to 3 are the change
    ''' types, so the item order must not change.
    ''' </summary>
    Private ReadOnly ChangeTypeCombo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(130, 76), .Width = 120}
    ''' <summary>
    ''' Object-class filter, stored as ShowOnly; empty means all classes.
    ''' </summary>
    Private ReadOnly ShowOnlyText As New TextBox With {.Location = New Point(310, 76), .Width = 120}
    ''' <summary>
    ''' The texts of the field and operator lists are saved with templates and restored only by
    ''' exact match, so renaming an item makes older templates fall back to the current selection.
    ''' </summary>
    Private ReadOnly FieldCombo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(130, 108), .Width = 120}
    Private ReadOnly OperatorCombo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(256, 108), .Width = 120}
    Private ReadOnly ValueText As New TextBox With {.Location = New Point(130, 140), .Width = 300}
    ''' <summary>
    ''' Each item is 'domain;controller'. The checked items, joined by '|', become DomainNames.
    ''' </summary>
    Private ReadOnly DomainList As New CheckedListBox With {.Location = New Point(130, 172), .Size = New Size(300, 100), .CheckOnClick = True}
    Private WithEvents SaveButton As New Button With {.Text = "Sa&ve", .Location = New Point(192, 286)}
    Private WithEvents SearchButton As New Button With {.Text = "&Search", .Location = New Point(274, 286)}
    Private ReadOnly CancelCommand As New Button With {.Text = "Cancel", .Location = New Point(356, 286), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Name = "frmSearch"
        Me.Text = "Search Change History"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(446, 322)
        Me.AcceptButton = SearchButton
        Me.CancelButton = CancelCommand
        ChangeTypeCombo.Items.AddRange(New Object() {"All", Utilities.ChangeAuditingTypeEnum.Added.ToString, Utilities.ChangeAuditingTypeEnum.Modified.ToString, Utilities.ChangeAuditingTypeEnum.Deleted.ToString})
        FieldCombo.Items.AddRange(New Object() {"Object Name", "Object Path", "Property Name", "Old Value", "New Value", "Change made by"})
        OperatorCombo.Items.AddRange(New Object() {"like", "not like", "starts with", "does not start with", "ends with", "does not end with", "=", "<>"})
        ChangeTypeCombo.SelectedIndex = 0
        FieldCombo.SelectedIndex = 0
        OperatorCombo.SelectedIndex = 0
        ' The default range covers the last seven days up to today; ToDate keeps the picker's
        ' default.
        FromDate.Value = Today.AddDays(-7)
        Me.Controls.AddRange(New Control() {New Label With {.Text = "Saved search:", .Location = New Point(12, 16), .AutoSize = True}, TemplateCombo,
            New Label With {.Text = "From:", .Location = New Point(12, 48), .AutoSize = True}, FromDate, New Label With {.Text = "To:", .Location = New Point(270, 48), .AutoSize = True}, ToDate,
            New Label With {.Text = "Change type:", .Location = New Point(12, 80), .AutoSize = True}, ChangeTypeCombo, New Label With {.Text = "Class:", .Location = New Point(262, 80), .AutoSize = True}, ShowOnlyText,
            New Label With {.Text = "Filter:", .Location = New Point(12, 112), .AutoSize = True}, FieldCombo, OperatorCombo,
            New Label With {.Text = "Value:", .Location = New Point(12, 144), .AutoSize = True}, ValueText,
            New Label With {.Text = "Domains:", .Location = New Point(12, 176), .AutoSize = True}, DomainList, SaveButton, SearchButton, CancelCommand})
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim domains As DataTable = Utilities.GetDomainServerSettingsFromXML()
        If domains IsNot Nothing Then
            For Each row As DataRow In domains.Rows
                ' Every configured domain starts checked.
                DomainList.Items.Add(row("Domain Name").ToString & ";" & row("Domain COntroller Name").ToString, True)
            Next
        End If
        LoadSearchTemplates()
        ' Selecting the placeholder raises SelectedIndexChanged, which ignores index 0, so the
        ' form keeps its defaults.
        TemplateCombo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Rebuilds the list with the placeholder at index 0. When the reader returns Nothing, only the
    ''' placeholder is listed.
    ''' </summary>
    Private Sub LoadSearchTemplates()
        TemplateCombo.Items.Clear()
        TemplateCombo.Items.Add("(new search)")
        Dim templates As DataTable = CommonFunctions.GetSearchTemplatesFromXML()
        If templates IsNot Nothing Then
            For Each row As DataRow In templates.Rows
                TemplateCombo.Items.Add(row("Report Name").ToString)
            Next
        End If
    End Sub

    Private Sub TemplateCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TemplateCombo.SelectedIndexChanged
        ' Index 0 (the placeholder) and -1 (typed text) leave the controls as they are.
        If TemplateCombo.SelectedIndex <= 0 Then Exit Sub
        Dim template As ReportFilter = Nothing
        ' Looked up by the selected name. If template is still Nothing afterwards, the controls
        ' are left unchanged.
        CommonFunctions.GetSearchTemplateDetails(TemplateCombo.Text, template)
        If template Is Nothing Then Exit Sub
        FromDate.Value = template.StartDate
        ToDate.Value = template.ToDate
        ' Clamped to the four items: for example, 5 selects index 3 and -2 selects index 0.
        ChangeTypeCombo.SelectedIndex = Math.Max(0, Math.Min(3, template.ChangeType))
        ShowOnlyText.Text = template.ShowOnly
        ' If the saved text is not in the list, the field and operator keep their current
        ' selection.
        If FieldCombo.Items.Contains(template.FilterFields) Then FieldCombo.SelectedItem = template.FilterFields
        If OperatorCombo.Items.Contains(template.FilterOperator) Then OperatorCombo.SelectedItem = template.FilterOperator
        ValueText.Text = template.FilterValue
        ' A Nothing DomainNames becomes an empty string, whose split gives one empty entry that
        ' matches no item. All domains then end up unchecked, and Search asks for one.
        Dim selected As New List(Of String)(If(template.DomainNames, "").Split("|"c))
        For i As Integer = 0 To DomainList.Items.Count - 1
            DomainList.SetItemChecked(i, selected.Contains(DomainList.Items(i).ToString))
        Next
    End Sub

    Private Sub SearchButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SearchButton.Click
        ' The report name is the template's only when a saved template is selected; typed or
        ' placeholder text gives an empty name.
        If Not ReadCriteria(If(TemplateCombo.SelectedIndex > 0, TemplateCombo.Text, "")) Then Exit Sub
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>Checks the criteria and leaves them, under the given name, in SearchSettingsObject.</summary>
    Private Function ReadCriteria(ByVal reportName As String) As Boolean
        ' No search runs without a domain, because CollectData loops over the checked domains.
        If DomainList.CheckedItems.Count = 0 Then
            MessageBox.Show("Select at least one domain.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        ' Dates are compared without their time: From 10 May with To 9 May is refused, while equal
        ' days are allowed.
        If ToDate.Value.Date < FromDate.Value.Date Then
            MessageBox.Show("The To date must not be earlier than the From date.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Dim domains As New List(Of String)
        For Each item As Object In DomainList.CheckedItems
            domains.Add(item.ToString)
        Next
        ' ChangeType holds the combo index, not its text. The dates are stored at midnight, and
        ' the search later widens the To date by one day.
        SearchSettingsObject = New ReportFilter With {.StartDate = FromDate.Value.Date, .ToDate = ToDate.Value.Date, .ChangeType = ChangeTypeCombo.SelectedIndex,
            .ShowOnly = ShowOnlyText.Text.Trim, .FilterFields = FieldCombo.Text, .FilterOperator = OperatorCombo.Text, .FilterValue = ValueText.Text.Trim,
            .DomainNames = String.Join("|", domains.ToArray()), .ReportName = reportName}
        Return True
    End Function

    ''' <summary>
    ''' Saves the criteria under the typed name into SearchTemplates.xml, in the columns that
    ''' GetSearchTemplateDetails reads, as SearchEventsForm saves the events searches; a saved name
    ''' is replaced when the user agrees.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click
        Dim name As String = TemplateCombo.Text.Trim
        ' The criteria are validated first, so an invalid search is refused before the name is
        ' checked.
        If Not ReadCriteria(name) Then Exit Sub
        ' An empty or placeholder name is refused, but ReadCriteria has already replaced
        ' SearchSettingsObject by then.
        If name = "" OrElse name = CStr(TemplateCombo.Items(0)) Then
            MessageBox.Show("To save this search template, you must change the default text.", "Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            Dim path As String = Product.ApplicationSettingsPath("SearchTemplates.xml")
            Dim ds As New DataSet
            ' A missing file starts an empty set. If the table is absent, it is created through
            ' SetReportHeader.
            If IO.File.Exists(path) Then ds.ReadXml(path)
            If Not ds.Tables.Contains("tblSearchSettings") Then
                Dim table As New DataTable("tblSearchSettings")
                CommonFunctions.SetReportHeader("Search Templates", table)
                ds.Tables.Add(table)
            End If
            Dim templates As DataTable = ds.Tables("tblSearchSettings")
            ' Every row with this name is found, so all duplicates are replaced by a single new
            ' row.
            Dim saved() As DataRow = templates.Select("[Report Name]=" & Utilities.Quotes(name))
            If saved.Length > 0 Then
                ' Declining leaves the file unchanged and skips the success message.
                If MessageBox.Show("The given search template already exists. Do you want to replace the existing one?", "ADChangeTracker", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then Exit Sub
                For Each row As DataRow In saved
                    templates.Rows.Remove(row)
                Next
            End If
            Dim dr As DataRow = templates.NewRow
            With SearchSettingsObject
                dr("From Date") = .StartDate
                dr("To Date") = .ToDate
                dr("Change Type") = .ChangeType
                dr("Show Only") = .ShowOnly
                dr("Filter Field") = .FilterFields
                dr("Filter Operator") = .FilterOperator
                dr("Filter Value") = .FilterValue
                dr("Domain Names") = .DomainNames
                dr("Report Name") = .ReportName
                ' The description is always saved empty.
                dr("Report Description") = ""
            End With
            templates.Rows.Add(dr)
            ds.WriteXml(path)
        Catch ex As Exception
            ' A failure only goes to the log: the user gets no message, and the template list is
            ' not reloaded.
            Utilities.WriteToLog("frmSearch", "SaveButton_Click", ex.Message, 0, "")
            Exit Sub
        End Try
        MessageBox.Show("Saved successfully.", "Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Reloading and reselecting the name raises SelectedIndexChanged, which reads the saved
        ' template back into the controls.
        LoadSearchTemplates()
        TemplateCombo.SelectedItem = name
    End Sub
End Class
