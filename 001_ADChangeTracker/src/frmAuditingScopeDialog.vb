' Lets the user limit auditing to chosen directory containers by editing the AuditingScope string
' of a DomainSelectionInfo. The caller passes that object in through DomainSelectionObject, and it
' must be set before the form is first activated because loading reads from it. On first
' activation the form builds the grid, parses the stored scope into rows and sets the remove
' button's state. Browsing creates a late-bound COM container picker, using the domain's DC,
' credentials and default naming context, and appends the chosen distinguished name as a new row.
' OK writes the rows back into the scope string, or clears it when the all-containers option is
' chosen.
Imports Pelvera.ADChangeTracker.Common
Imports ADChangeTracker.Configuration

Public Class frmAuditingScopeDialog
    Const THIS_FORM = "frmAuditingScopeDialog"
    '[Declarations]
    Private CFIRST As Boolean
    Dim objDomainSelectionInfo As DomainSelectionInfo
    Private objContainerPickerSample As ContainerInfoRegistry
    ''' <summary>
    ''' Cached after the first successful lookup so later browses skip the directory query.
    ''' </summary>
    Private defaultNamingContext As String

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public WriteOnly Property DomainSelectionObject() As Object
        Set(ByVal value As Object)
            ' CType throws if the value is not a DomainSelectionInfo.
            objDomainSelectionInfo = CType(value, DomainSelectionInfo)
        End Set
    End Property

    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        MyBase.OnActivated(e)
        If CFIRST = False Then
            CFIRST = True
            InitGridView()
            LoadSubContainersSelection()
            LoadContainer()
            objContainerPickerSample = New ContainerInfoRegistry
        End If
    End Sub

#Region "Event Handlers"
    ''' <summary>
    ''' Both option buttons share this handler. The grid and its toolbar are usable only while the
    ''' selected-containers option is on. LoadSubContainersSelection checks that option, which also
    ''' triggers this handler.
    ''' </summary>
    Private Sub ContainersSelected(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSelectedContainers.CheckedChanged, optAllContainers.CheckedChanged
        If optAllContainers.Checked = True Then
            ContainerToolStrip.Enabled = False
            ContainersGrid.Enabled = False
        Else
            ContainerToolStrip.Enabled = True
            ContainersGrid.Enabled = True
        End If
    End Sub

    Private Sub cmdBrowseContainer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseContainerButton.Click
        Dim objContainerSelInfo As Object = Nothing
        Dim strLogonName As String, strPassword As String, strDomainName As String, strDCName As String
        strLogonName = objDomainSelectionInfo.UserName
        strPassword = objDomainSelectionInfo.AuthInfo
        strDomainName = objDomainSelectionInfo.DomainName
        strDCName = objDomainSelectionInfo.DCName

        Try
            Try
                'Tries to create a  object
                objContainerSelInfo = CreateObject("VSSAD6xOBJSEL.ContainerSelectionInfo")
            Catch err As Exception
                'VSSAD6x.DLL is not found/not registered.The Create object will fail and throws an exception. 
                MessageBox.Show("The component - 'VSSAD6xObjSel.DLL' is not found/not registered properly.", "Container Picker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            If Not objContainerSelInfo Is Nothing Then
                ' The picker is offered only when both the DC and the domain name are known;
                ' otherwise the click does nothing beyond refreshing the button state.
                If Not String.IsNullOrEmpty(strDCName) And Not String.IsNullOrEmpty(strDomainName) Then
                    ' The naming context is fetched once per form. If the lookup leaves it empty,
                    ' the picker is skipped and the lookup is retried on the next click.
                    If String.IsNullOrEmpty(defaultNamingContext) Then
                        Utilities.GetDefaultNamingContext(strDCName, strLogonName, strPassword, defaultNamingContext)
                    End If

                    If (Not String.IsNullOrEmpty(defaultNamingContext)) Then
                        ' The domain name is passed as the dialog caption with an empty title, and
                        ' this form's window handle is the owner.
                        Dim bRetVal As Boolean = ShowContainerPicker(defaultNamingContext, strLogonName, strPassword, Me.Handle.ToInt32, strDomainName, "", objContainerSelInfo)

                        If bRetVal = True Then
                            Dim strSelDN As String = objContainerSelInfo.DistinguishedName
                            Dim strSelClass As String = objContainerSelInfo.ObjectClass
                            ' Duplicates are found by exact match on the distinguished name. A new
                            ' row starts with sub containers included.
                            If IsItemPresentinGrid(ContainersGrid, strSelDN) = False Then
                                With ContainersGrid
                                    .RowCount += 1
                                    .Rows(.RowCount - 1).Cells(0).Value = strSelDN
                                    .Rows(.RowCount - 1).Cells(1).Value = True
                                End With
                            Else
                                MessageBox.Show("The selected container is already added to the list.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End If
                    End If
                End If
            End If
            LoadContainer()
            objContainerSelInfo = Nothing
        Catch ex As Exception
            ' Errors here are only logged; the user sees no message.
            Utilities.WriteToLog(THIS_FORM, "ContainerSelectonView - cmdBrowseContainer_Click", ex.Message, 0, "")
        End Try
    End Sub

    Private Sub cmdRemoveContainer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveContainerButton.Click
        'Delete whatever row is selected
        If ContainersGrid.CurrentRow IsNot Nothing Then
           ' Only the current row is removed, even if several rows are highlighted.
           ContainersGrid.Rows.Remove(ContainersGrid.CurrentRow)
        End If
        LoadContainer()
    End Sub

    Private Sub LoadSubContainersSelection()
        'Displaying the grid with containers information
        Dim CRESULT As String = objDomainSelectionInfo.AuditingScope
        Dim arrvalues() As String = Nothing
        Dim BINCLUDESUBCONTAINERS As Integer
        Dim CCONTAINERNAME As String
        Dim introw As Integer
        If String.IsNullOrEmpty(CRESULT) = False Then
            ' The scope holds entries split by "|", each in the form name;flag. For example,
            ' "OU=A;1|OU=B;0" gives two rows, with only the first checked.
            arrvalues = CRESULT.Split(Chr(124))
            optSelectedContainers.Checked = True
            For introw = 0 To arrvalues.Length - 1
                With ContainersGrid
                    ' Empty segments, such as those written for rows with no name, are skipped.
                    If String.IsNullOrEmpty(arrvalues(introw)) = False Then
                        .RowCount += 1
                        CCONTAINERNAME = arrvalues(introw).Split(Chr(59))(0)
                        ' The text after ";" is converted to an integer, and any nonzero value
                        ' shows as a checked box.
                        BINCLUDESUBCONTAINERS = CInt(arrvalues(introw).Split(Chr(59))(1))
                        .Rows(.RowCount - 1).Cells(0).Value = CCONTAINERNAME
                        .Rows(.RowCount - 1).Cells(1).Value = CBool(BINCLUDESUBCONTAINERS)
                    End If
                End With
            Next
        End If
        LoadContainer()
    End Sub

    Private Sub LoadContainer()
        'Disable the delete button if the grid is empty
        With ContainersGrid
            If .RowCount > 0 Then
                RemoveContainerButton.Enabled = True
            Else
                RemoveContainerButton.Enabled = False
            End If
        End With
    End Sub

    Private Sub InitGridView()
        'Initializing the grid for containers
        With Me.ContainersGrid
            .Columns.Clear()
            .Columns.Add("ContainerName", "Container Name")
            ' The checkbox column is added without a name, and its header is set below.
            .Columns.Add(New DataGridViewCheckBoxColumn)
            ' This third, unnamed column is kept 2 pixels wide as a narrow filler.
            .Columns.Add("", "")
            .Columns.Item(0).ReadOnly = True
            ' The name column takes three quarters of the grid less 25 pixels. For example, a
            ' 600-pixel grid gives 425.
            .Columns.Item(0).Width = (.Width * 3 / 4) - 25
            .Columns.Item(1).HeaderText = "Include Sub Containers"
            .Columns.Item(1).Width = 123
            .Columns.Item(2).MinimumWidth = 2
            .Columns.Item(2).Width = 2
        End With
    End Sub
    Public Function IsItemPresentinGrid(ByRef objGridView As DataGridView, ByVal strItemName As String) As Boolean 'To check exclude/include containers
        ' Any runtime error, such as comparing against an empty cell, is passed over. The result
        ' stays False unless a match was already found.
        On Error Resume Next
        If String.IsNullOrEmpty(strItemName) = False Then
            Dim i As Integer
            ' The rows of ContainersGrid are scanned directly, and the loop stops at the first row
            ' whose name cell equals the item.
            For i = 0 To ContainersGrid.RowCount - 1
                If ContainersGrid.Rows(i).Cells(0).Value = strItemName Then
                    IsItemPresentinGrid = True
                    Exit For
                End If
            Next
        End If
    End Function

    Public Function ShowContainerPicker( _
    strRootADsPath As String, _
    strUserName As String, _
    strPassword As String, _
    lnghwndOwner As Integer, _
    strDialogCaption As String, _
    strDialogTitle As String, _
    ByRef objContainerSelectionInfo As Object _
    ) As Boolean
        ' Any failure, including an unregistered COM class, jumps to the handler, which logs the
        ' error, tells the user and returns False.
        On Error GoTo SHOWCONTAINERPICKER_ERR

        Dim objCP As Object = CreateObject("VSSAD6xObjSel.ContainerPicker")

        ' The picker's return value is compared with DialogResult.OK. On success the picker fills
        ' objContainerSelectionInfo, which is passed by reference.
        Dim bRC As DialogResult = objCP.ShowContainerPicker( _
            strRootADsPath, _
            strUserName, _
            strPassword, _
            lnghwndOwner, _
            strDialogCaption, _
            strDialogTitle, _
            objContainerSelectionInfo _
            )

        If bRC = DialogResult.OK Then
            ShowContainerPicker = True
        Else
            ShowContainerPicker = False
        End If

SHOWCONTAINERPICKER_END:
        objCP = Nothing
        Exit Function

SHOWCONTAINERPICKER_ERR:

        Dim lErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Utilities.WriteToLog(THIS_FORM, "ShowContainerPicker", strErrDescription, lErrNum, "")

        ShowContainerPicker = False
        MessageBox.Show("The following error occurred invoking the dialog:" & vbCrLf & strErrDescription, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        ' Resume clears the error state and returns to the cleanup label, which releases the
        ' picker and exits.
        Resume SHOWCONTAINERPICKER_END

    End Function

    Private Sub ResizeEndHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        With ContainersGrid
            ' Resize can fire before InitGridView has created the columns, so widths are set only
            ' once the columns exist.
            If .Columns.Count > 0 Then
                .Columns.Item(0).Width = (.Width * 3 / 4) - 25
                .Columns.Item(1).Width = 123
                .Columns.Item(2).Width = 2
            End If
        End With
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim strTotalContainer As String
        Dim bincludesubContainer As Integer

        If (optSelectedContainers.Checked = True) Then
            ' With the selected-containers option on, at least one row is required before the
            ' dialog can close.
            If ContainersGrid.Rows.Count = 0 Then
                MessageBox.Show("Select a container.", "ADChangeTracker", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            For intcheck As Integer = 0 To ContainersGrid.RowCount - 1
                ' A row with an empty name adds a bare "|" placeholder instead of an entry.
                If (String.IsNullOrEmpty(ContainersGrid.Rows(intcheck).Cells(0).Value.ToString()) = False) Then
                    ' The checkbox value becomes 1 or 0, matching the numeric flag that
                    ' LoadSubContainersSelection reads back.
                    bincludesubContainer = IIf(ContainersGrid.Rows(intcheck).Cells(1).Value, 1, 0)
                    strTotalContainer = strTotalContainer & (ContainersGrid.Rows(intcheck).Cells(0).Value & ";" & bincludesubContainer.ToString & "|")
                    bincludesubContainer = Nothing
                Else
                    strTotalContainer = strTotalContainer & "|"
                End If
            Next
            ' The trailing separator is dropped. For example, rows A (checked) and B (unchecked)
            ' build "A;1|B;0|", which becomes "A;1|B;0".
            If (String.IsNullOrEmpty(strTotalContainer) = False) Then strTotalContainer = strTotalContainer.Remove(strTotalContainer.Length - 1)
            objDomainSelectionInfo.AuditingScope = strTotalContainer
        Else
            ' An empty scope means all containers. On the next load, the parsing step is skipped
            ' and the grid starts empty.
            objDomainSelectionInfo.AuditingScope = ""
        End If
        ' Setting DialogResult lets the caller know the scope was updated; closing in any other
        ' way leaves AuditingScope unchanged.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
#End Region

End Class
