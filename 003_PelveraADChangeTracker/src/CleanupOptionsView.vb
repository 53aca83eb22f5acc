' Wizard page where the user picks either a full cleanup or an uninstall-only run, then stores
' that choice in the shared CleanupSettings object passed to the constructor. The radio-button
' handler keeps the labels and the delete-database checkbox enabled to match the selected option,
' and marks the view dirty. Validate blocks moving on until one option is checked. Save then
' writes the flags, and whatever reads the same settings object later sees those values.
Imports System.Windows.Forms
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.Logging
Class CleanupOptionsView
    Inherits Pelvera.Windows.Application.UI.FormView
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition


#Region " Private Members "

    Private m_CleanupSettings As CleanupSettings

#End Region

#Region " Constructors "

    Friend Sub New(ByVal titleText As String, ByVal cleanupSettings As Pelvera.ADChangeTracker.CleanupSettings)
        MyBase.New(titleText)

        m_CleanupSettings = cleanupSettings

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region

#Region " IWizardViewTransition Members "

    Public ReadOnly Property SupportsCancel() As Boolean Implements _
            Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property SupportsFinish() As Boolean Implements _
            Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            ' Finish and Next are exclusive. Finish is offered only when the navigator has no next
            ' view name.
            Return Navigator.NextViewName = String.Empty
        End Get
    End Property
    Public ReadOnly Property SupportsBack() As Boolean Implements _
            Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return Not (Navigator.PreviousViewName = String.Empty)
        End Get
    End Property
    Public ReadOnly Property SupportsNext() As Boolean Implements _
            Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return Not (Navigator.NextViewName = String.Empty)
        End Get
    End Property
    Public ReadOnly Property ValidateOnBack() As Boolean _
            Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            ' Going Back skips Validate, so the user can leave this page without choosing an
            ' option.
            Return False
        End Get
    End Property

#End Region

#Region " IFormView Members "
    Public Overrides Function Validate() As Boolean
        ' Either radio button being checked is enough. Validate fails only while neither is
        ' selected.
        If (optCleanupAll.Checked = True) Or (optOnlyUninstall.Checked = True) Then
            Return True

        Else
            MessageBox.Show("Select atleast one cleanup option to proceed", "ADChangeTracker Uninstall Wizard", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

    End Function

    Public Overrides Sub Save()
        Try
            ' Scheduled tasks and worker files follow the full-cleanup option: both True for full
            ' cleanup, both False for uninstall-only.
            m_CleanupSettings.CleanupScheduleTasks = optCleanupAll.Checked
            ' Stored profiles are never flagged here, and UninstallProduct is set regardless of
            ' the option chosen.
            m_CleanupSettings.CleanupStoredProfiles = False
            m_CleanupSettings.CleanupWorkerFiles = optCleanupAll.Checked
            m_CleanupSettings.UninstallProduct = True
            ' The database flag takes the checkbox only in full-cleanup mode. For example, with
            ' uninstall-only selected and the box still ticked, False is stored.
            m_CleanupSettings.DeleteSQLDB = IIf(optCleanupAll.Checked = True, chkDeleteSQLDB.Checked, False)
        Catch ex As Exception
            ' The error is logged, not rethrown, and the Finally block still calls the base Save.
            ErrorLog.ActiveErrorLogWriter.WriteToLog("CleanupOptionsView", "Save", ex.Message)
        Finally
            MyBase.Save()
        End Try
    End Sub

#End Region

#Region " Event Handlers "
    Private Sub Properties_Changed(ByVal sender As Object, ByVal e As EventArgs) _
        Handles optCleanupAll.CheckedChanged, optOnlyUninstall.CheckedChanged

        ' CheckedChanged fires for both buttons when the selection switches. If neither is
        ' checked, no branch runs and the enabled states stay as they were.
        If optOnlyUninstall.Checked = True Then
            lblOnlyUninstall.Enabled = True
            lblCleanupAll.Enabled = False
            chkDeleteSQLDB.Enabled = False

        ElseIf optCleanupAll.Checked = True Then
            lblCleanupAll.Enabled = True
            lblOnlyUninstall.Enabled = False
            chkDeleteSQLDB.Enabled = True
        End If

        ' Every selection change marks the view dirty, even when the enabled states did not
        ' change.
        IsDirty = True

    End Sub
#End Region

End Class
