Namespace Dialogs
    ''' <summary>
    ''' Asks whether to copy or move settings to a new folder. Read
    ''' SettingsCopierConfirmationDialogResult after ShowDialog to learn the choice.
    ''' </summary>
    Public Class SettingsCopierConfirmationDialog

        ''' <summary>
        ''' LeaveAsIs is the default, so closing the window from the title bar reports no action.
        ''' </summary>
        Private m_QueryResult As SettingsCopierConfirmationType = SettingsCopierConfirmationType.LeaveAsIs

        Public Sub New()
            MyBase.New()
            InitializeComponent()
            ' Shows the system question icon at 16x16.
            Using questionIcon As New Icon(SystemIcons.Question, 16, 16)
                Me.QueryTypePictureBox.Image = questionIcon.ToBitmap()
            End Using
        End Sub

        ''' <summary>
        ''' The three handlers are Overridable so a derived dialog can give the buttons other
        ''' meanings. The Handles clause stays here, and overrides run from the same Click events.
        ''' </summary>
        Protected Overridable Sub CopyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyButton.Click
            m_QueryResult = SettingsCopierConfirmationType.CopySettings
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End Sub

        Protected Overridable Sub MoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveButton.Click
            m_QueryResult = SettingsCopierConfirmationType.MoveSettings
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End Sub

        Protected Overridable Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
            m_QueryResult = SettingsCopierConfirmationType.LeaveAsIs
            ' Cancel sets this result apart from the OK returned by Copy and Move.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End Sub

        ''' <summary>
        ''' The aim of the class is to display the Message Dialog which should be able to hold Strings and return a particular Dialog result.
        ''' These Dialogs results are the possible Operations that can take place while copying or moving the Application Settings Folder.
        ''' The designed class is appropriate and we could be very specific in displaying required options for future.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property SettingsCopierConfirmationDialogResult() As SettingsCopierConfirmationType
            Get
                Return Me.m_QueryResult
            End Get
        End Property
    End Class
End Namespace
