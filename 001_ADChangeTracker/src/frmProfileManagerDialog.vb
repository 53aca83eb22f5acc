' Shows a dialog that lists stored user profiles with optional descriptions, lets the user add a
' profile through a separate profile dialog, and lets the user remove selected profiles by
' deleting their Windows stored credentials. The constructor records which mode the window is
' shown for, and OnLoad uses that mode to size the window. LoadProfiles rebuilds the list from
' ProfileManagerBase.GetProfiles and matches each name against rows read from a description XML
' file. After an add, and after a failed removal, the list is fully reloaded, so it shows the
' stored profiles rather than the local edits.
Imports Pelvera.ADChangeTracker.Utility
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.Windows.Management
Imports ADChangeTracker.Configuration
Imports System.Windows.Forms
Imports System.Xml


Public Class frmProfileManagerDialog
    Const _MODULENAME As String = "frmProfileManagerDialog"

    ''' <summary>
    ''' Set once by the constructor and read only in OnLoad.
    ''' </summary>
    Private mShowWindowFor As ShowWindowForEnum

#Region "Constructor"
    Public Sub New(ByVal ShowWindowFor As ShowWindowForEnum)
        MyBase.New()
        InitializeComponent()
        mShowWindowFor = ShowWindowFor
    End Sub
#End Region

#Region "Events"

    ''' <summary>
    ''' Closes with OK, so a ShowDialog caller can tell this path apart from the Cancel that
    ''' CloseButton returns.
    ''' </summary>
    Private Sub CheckAll_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' MyBase.OnLoad raises the Load event, so frmProfileManagerDialog_Load has already filled
        ' the list before this branch runs. SetupListView clears the items first, so the second
        ' LoadProfiles call rebuilds the list rather than duplicating it.
        MyBase.OnLoad(e)
        If (mShowWindowFor = ShowWindowForEnum.ShowWindowForUserProfileManager) Then
            Me.Size = New Size(471, 323)
            LoadProfiles()

        ElseIf (mShowWindowFor = ShowWindowForEnum.ShowWindowForCustomize) Then
            ' Both modes get the same size. Unknown keeps the designer size.
            Me.Size = New Size(471, 323)
        End If
    End Sub

    ''' <summary>
    ''' Runs for every mode, including Customize and Unknown, so the list is filled whatever mode
    ''' was passed.
    ''' </summary>
    Private Sub frmProfileManagerDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadProfiles()
    End Sub
#End Region

#Region "Private Methods"

    Private Sub LoadProfiles()
        Try
            ' Suppresses repainting while the list is rebuilt. The Finally block releases it with
            ' IntPtr.Zero even when an exception is thrown.
            CommonFunctions.LockWindowUpdate(ProfilesListView.Handle)

            Dim Profiles() As String = ProfileManagerBase.GetProfiles()

            'Set up columns in listview.
            SetupListView()
            ' Is Nothing when the XML file is missing, has no matching table or rows, or fails to
            ' read. Items then get no description subitem.
            Dim rows As DataRowCollection = GetProfilesDescriptionFromXML()

            Dim Item As ListViewItem = Nothing
            Dim i As Integer

            For i = 0 To Profiles.Length - 1
                Item = ProfilesListView.Items.Add(Profiles(i), "user")

                'Add Description if Present
                If Not rows Is Nothing Then
                    Dim j As Integer
                    For j = 0 To rows.Count - 1
                        ' The compare ignores case, so a profile "Admin" matches a row "admin".
                        ' Only the first matching row is used.
                        If (String.Compare(Profiles(i), rows(j)("Profile Name").ToString, True) = 0) Then
                            Item.SubItems.Add(rows(j)("Description").ToString)
                            Exit For
                        End If
                    Next
                End If
                Item = Nothing
            Next

        Catch ex As Exception
            ' On an exception, the profiles added before the failure stay in the list.
            Utilities.WriteToLog(_MODULENAME, "ProfileManagerDialog - LoadProfiles", ex.Message, 0L, "")
        Finally
            CommonFunctions.LockWindowUpdate(IntPtr.Zero)
            ProfilesListView.Refresh()
        End Try
    End Sub


    ''' <summary>
    ''' Returns False if any deletion fails. A failure on one item is logged and the loop moves on
    ''' to the next, and any failure ends in a full reload, so the list matches the credentials that
    ''' are still stored.
    ''' </summary>
    Private Function RemoveProfiles() As Boolean
        Dim bResult As Boolean = True
        Dim items() As ListViewItem = Nothing

        Try

            Dim i As Integer

            i = 0
            Dim lvwCount As Integer = ProfilesListView.SelectedItems.Count

            ' The selection is copied into an array first, because removing items from the
            ' ListView changes SelectedItems during the loop. With no selection, ReDim items(-1)
            ' gives an empty array.
            ReDim items(lvwCount - 1)
            ProfilesListView.SelectedItems.CopyTo(items, 0)

            Dim item As ListViewItem

            For Each item In items
                Try
                    'Delete the Stored Credential
                    StoredCredential.Delete(item.Text, StoredCredentialType.Windows)
                    ' The row is removed only after Delete returns without throwing.
                    ProfilesListView.Items.Remove(item)
                Catch ex As Exception
                    Utilities.WriteToLog(_MODULENAME, "ProfileManagerDialog -RemoveProfiles loop", ex.Message, 0L, "")
                    bResult = False
                End Try

            Next
        Catch ex As Exception
            Utilities.WriteToLog(_MODULENAME, "ProfileManagerDialog -Remove", ex.Message, 0L, "")
            bResult = False
        Finally
            If bResult = False Then
                LoadProfiles()
            End If
            items = Nothing
        End Try

        Return bResult
    End Function

    Private Sub ClearList()
        Try
            ProfilesListView.Items.Clear()
        Catch ex As Exception
            Utilities.WriteToLog(_MODULENAME, "ProfileManagerDialog - ClearList", ex.Message, 0L, "")
        End Try
    End Sub


    ''' <summary>
    ''' This method sets up the listview.
    ''' The properties for the listview are set.
    ''' Columns are added.
    ''' </summary>
    ''' <remarks>The listview is used to display the profiles.</remarks>
    Private Sub SetupListView()

        Dim listview As ListView = ProfilesListView

        ' Clearing both the items and the columns lets LoadProfiles call this again without
        ' stacking columns.
        listview.Items.Clear()
        listview.Columns.Clear()
        listview.View = View.Details
        listview.LabelEdit = False
        listview.HideSelection = False
        listview.FullRowSelect = True
        listview.MultiSelect = True
        ' The "user" key that LoadProfiles and AddProfileButton_Click pass to Items.Add selects an
        ' image from this list.
        listview.SmallImageList = mdiADCTracker.ImageList16x16
        ' The name column is 175 pixels wide and the description column is 100.
        listview.Columns.Add("", "Profile Name", 175)
        listview.Columns.Add("", "Description", 100)
        listview = Nothing

    End Sub

    ''' <summary>
    ''' This method gets the description of all profiles present in xml file
    ''' </summary>
    Private Function GetProfilesDescriptionFromXML() As DataRowCollection

        '--- Declaring variables
        Dim dsProfiles As New DataSet
        Dim dtProfiles As New DataTable("tblProfileDescription")
        ' Starts empty, so the branch below always resolves the file under the application
        ' settings path.
        Dim strProfileDescriptionFile As String = ""

        Try
            '--- Set the profile description xml file path
            If String.IsNullOrEmpty(strProfileDescriptionFile) Then
                Dim strXMLFileName As String = "ProfileDescription.XML"
                strProfileDescriptionFile = Product.ApplicationSettingsPath(strXMLFileName)
            End If

            With dtProfiles
                .Columns.Clear()
                .Columns.Add("Profile Name", System.Type.GetType("System.String"))
                .Columns.Add("Description", System.Type.GetType("System.String"))
            End With

            If IO.File.Exists(strProfileDescriptionFile) = True Then
                Dim settings As New XmlReaderSettings()
                ' With DTDs prohibited and no resolver, the reader rejects documents that contain
                ' a DTD and loads no external resources.
                settings.DtdProcessing = DtdProcessing.Prohibit
                settings.XmlResolver = Nothing
                Using reader As XmlReader = XmlReader.Create(strProfileDescriptionFile, settings)
                    dsProfiles.ReadXml(reader)
                End Using

                ' ReadXml names tables after the XML elements, so only a table called
                ' tblProfileDescription in the file is used. The locally built table with its
                ' columns is replaced here.
                dtProfiles = dsProfiles.Tables("tblProfileDescription")

                If Not dtProfiles Is Nothing AndAlso dtProfiles.Rows.Count > 0 Then
                    ' When the file or the table is missing, or the table has no rows, execution
                    ' falls past this line and the function returns Nothing.
                    Return dtProfiles.Rows
                End If
            End If

        Catch ex As Exception
            Utilities.WriteToLog(_MODULENAME, "GetProfilesDescriptionFromXML", ex.Message, 0L, "")
            Return Nothing
        Finally
            If Not dtProfiles Is Nothing Then
                dtProfiles.Dispose()
                dsProfiles.Dispose()
            End If
        End Try
    End Function

    Private Sub AddProfileButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddProfileButton.Click
        Dim objProfileDialog As New ADChangeTracker.Dialogs.ProfileDialog

        Dim bResult As Boolean = True
        If objProfileDialog.ShowDialog(Me) = DialogResult.OK Then
            Try
                ' The row is added directly, but LoadProfiles below rebuilds the whole list from
                ' GetProfiles. The new entry therefore stays only if ProfileDialog stored it.
                Dim item As ListViewItem = ProfilesListView.Items.Add(objProfileDialog.UserName, "user")
                item.SubItems.Add(objProfileDialog.Description)
                RemoveProfileButton.Enabled = (ProfilesListView.Items.Count > 0)
                item = Nothing

            Catch ex As Exception
                MessageBox.Show("Unable to load stored user profiles.", "Add profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
                bResult = False
            End Try
            Me.Refresh()
            LoadProfiles()
            Me.Invalidate()
        End If
        objProfileDialog.Dispose()
    End Sub

    Private Sub RemoveProfileButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveProfileButton.Click

        ' The confirmation prompt appears only when at least one row is selected.
        If ProfilesListView.SelectedItems.Count > 0 Then
            If MessageBox.Show("Are you sure you want to remove the selected user profile(s)?", "Remove profile", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = _
                Windows.Forms.DialogResult.Yes Then
                RemoveProfiles()
                Me.Invalidate()
                ' Disables the button once the list is empty, including after a failed removal has
                ' reloaded the list.
                RemoveProfileButton.Enabled = (ProfilesListView.Items.Count > 0)
            End If
        Else
            MessageBox.Show("Select a user profile to remove.", "Remove profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

#End Region


#Region " Custom Enumerations "

    ''' <summary>
    ''' Enumerator for Show Window For.
    ''' This enumerator tells which type of window has to be shown to the user.
    ''' </summary>
    Public Enum ShowWindowForEnum
        ''' <summary>
        ''' OnLoad checks only the two named modes, so Unknown neither resizes the window nor
        ''' triggers the extra reload.
        ''' </summary>
        Unknown = -1
        ShowWindowForUserProfileManager = 1
        ShowWindowForCustomize = 2
    End Enum

#End Region

End Class
