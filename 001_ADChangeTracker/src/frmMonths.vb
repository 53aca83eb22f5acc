' Lets the user pick months by ticking twelve check boxes and hands the choice back as one string
' of upper-cased month names joined by " | ". The caller may set SelectedMonths before showing the
' form; OnLoad reads it to tick the matching boxes, or ticks every box when it is empty. On OK the
' boxes are read back in index order into SelectedMonths and the dialog closes with OK. Cancel
' closes with Cancel and leaves SelectedMonths as it was. Month names come from
' CommonFunctions.GetMonthNames, and index i is paired with check box chkmonths{i}.
Imports ADChangeTracker.Configuration
Imports Pelvera.ADChangeTracker.Common

Public Class frmMonths

    ''' <summary>
    ''' Month names fetched on demand. Indexes 0 to 11 are read without a bounds check in
    ''' cmdOk_Click, so the array must hold at least twelve entries.
    ''' </summary>
    Private monthNames() As String
    ''' <summary>
    ''' Holds the selection in the " | "-joined form that OnLoad parses and cmdOk_Click writes.
    ''' </summary>
    Private _selectedMonths As String


#Region " Properties "
    ''' <summary>
    ''' Typed Object but stored in a String field, so a value assigned here is converted to String
    ''' when it is stored.
    ''' </summary>
    Public Property SelectedMonths() As Object
        Get
            Return _selectedMonths
        End Get
        Set(ByVal Value As Object)
            _selectedMonths = Value
        End Set
    End Property

#End Region

#Region "Form Events"

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim months As String = ""

        ' Fetches the names only if OnLoad did not already load them, which happens when the form
        ' opened with an empty selection.
        If IsNothing(monthNames) Then monthNames = CommonFunctions.GetMonthNames

        ' Each ticked box appends its upper-cased name and a separator. For example, if only boxes
        ' 0 and 2 are ticked and their names are X and Y, months becomes "X | Y | ".
        If chkmonths0.CheckState = CheckState.Checked Then
            months = months & UCase(monthNames(0)) & " | "
        End If

        If chkmonths1.CheckState = CheckState.Checked Then
            months = months & UCase(monthNames(1)) & " | "
        End If

        If chkmonths2.CheckState = CheckState.Checked Then
            months = months & UCase(monthNames(2)) & " | "
        End If

        If chkmonths3.CheckState = CheckState.Checked Then
            months = months & UCase(monthNames(3)) & " | "
        End If

        If chkmonths4.CheckState = CheckState.Checked Then
            months = months & UCase(monthNames(4)) & " | "
        End If

        If chkmonths5.CheckState = CheckState.Checked Then
            months = months & UCase(monthNames(5)) & " | "
        End If

        If chkmonths6.CheckState = CheckState.Checked Then
            months = months & UCase(monthNames(6)) & " | "
        End If

        If chkmonths7.CheckState = CheckState.Checked Then
            months = months & UCase(monthNames(7)) & " | "
        End If

        If chkmonths8.CheckState = CheckState.Checked Then
            months = months & UCase(monthNames(8)) & " | "
        End If

        If chkmonths9.CheckState = CheckState.Checked Then
            months = months & UCase(monthNames(9)) & " | "
        End If

        If chkmonths10.CheckState = CheckState.Checked Then
            months = months & UCase(monthNames(10)) & " | "
        End If

        If chkmonths11.CheckState = CheckState.Checked Then
            months = months & UCase(monthNames(11)) & " | "
        End If


        ' An empty string means no box is ticked. Exiting before DialogResult is set keeps the
        ' dialog open so the user can correct the choice.
        If Len(months) = 0 Then
            MessageBox.Show("Invalid monthly task. Ensure one or more months are checked.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Drops the trailing " | " (three characters), so "X | Y | " is stored as "X | Y". The
        ' length check above guarantees at least one name, so the Substring length cannot go
        ' negative.
        _selectedMonths = months.Substring(0, months.Length - 3)

        If Not IsNothing(monthNames) Then monthNames = Nothing

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Leaves _selectedMonths untouched, so the caller still sees the value it supplied.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads SelectedMonths, so the caller must set it before the form loads for the boxes to
    ''' reflect an earlier choice.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)
        Dim i, indx As Short
        Try
            ' A null or empty selection falls through to CheckAllMonths, so a new choice starts
            ' with all twelve months ticked.
            If Not String.IsNullOrEmpty(_selectedMonths) Then
                monthNames = CommonFunctions.GetMonthNames
                If Not IsNothing(monthNames) Then
                    For i = 0 To UBound(monthNames)
                        ' Uses a substring search of the upper-cased name within the stored string
                        ' rather than splitting on " | ". A positive position ticks the box and
                        ' zero unticks it.
                        indx = InStr(_selectedMonths, monthNames(i).ToUpper)
                        If indx > 0 Then
                            ' Indexes above 11 match no branch and are ignored.
                            If i = 0 Then
                                chkmonths0.CheckState = CheckState.Checked
                            ElseIf i = 1 Then
                                chkmonths1.CheckState = CheckState.Checked
                            ElseIf i = 2 Then
                                chkmonths2.CheckState = CheckState.Checked
                            ElseIf i = 3 Then
                                chkmonths3.CheckState = CheckState.Checked
                            ElseIf i = 4 Then
                                chkmonths4.CheckState = CheckState.Checked
                            ElseIf i = 5 Then
                                chkmonths5.CheckState = CheckState.Checked
                            ElseIf i = 6 Then
                                chkmonths6.CheckState = CheckState.Checked
                            ElseIf i = 7 Then
                                chkmonths7.CheckState = CheckState.Checked
                            ElseIf i = 8 Then
                                chkmonths8.CheckState = CheckState.Checked
                            ElseIf i = 9 Then
                                chkmonths9.CheckState = CheckState.Checked
                            ElseIf i = 10 Then
                                chkmonths10.CheckState = CheckState.Checked
                            ElseIf i = 11 Then
                                chkmonths11.CheckState = CheckState.Checked
                            End If
                        Else
                            If i = 0 Then
                                chkmonths0.CheckState = CheckState.Unchecked
                            ElseIf i = 1 Then
                                chkmonths1.CheckState = CheckState.Unchecked
                            ElseIf i = 2 Then
                                chkmonths2.CheckState = CheckState.Unchecked
                            ElseIf i = 3 Then
                                chkmonths3.CheckState = CheckState.Unchecked
                            ElseIf i = 4 Then
                                chkmonths4.CheckState = CheckState.Unchecked
                            ElseIf i = 5 Then
                                chkmonths5.CheckState = CheckState.Unchecked
                            ElseIf i = 6 Then
                                chkmonths6.CheckState = CheckState.Unchecked
                            ElseIf i = 7 Then
                                chkmonths7.CheckState = CheckState.Unchecked
                            ElseIf i = 8 Then
                                chkmonths8.CheckState = CheckState.Unchecked
                            ElseIf i = 9 Then
                                chkmonths9.CheckState = CheckState.Unchecked
                            ElseIf i = 10 Then
                                chkmonths10.CheckState = CheckState.Unchecked
                            ElseIf i = 11 Then
                                chkmonths11.CheckState = CheckState.Unchecked
                            End If
                        End If
                    Next
                End If
            Else
                CheckAllMonths()
            End If

        Catch ex As Exception
            ' Logs through the legacy Err object rather than ex. Any boxes set before the failure
            ' keep their state, and the form still opens.
            Utilities.WriteToLog("frmMonths", "Form_Load", Err.Description, Err.Number, "")
        End Try
    End Sub

    ''' <summary>
    ''' Default used when no prior selection exists.
    ''' </summary>
    Private Sub CheckAllMonths()
        chkmonths0.CheckState = CheckState.Checked
        chkmonths1.CheckState = CheckState.Checked
        chkmonths2.CheckState = CheckState.Checked
        chkmonths3.CheckState = CheckState.Checked
        chkmonths4.CheckState = CheckState.Checked
        chkmonths5.CheckState = CheckState.Checked
        chkmonths6.CheckState = CheckState.Checked
        chkmonths7.CheckState = CheckState.Checked
        chkmonths8.CheckState = CheckState.Checked
        chkmonths9.CheckState = CheckState.Checked
        chkmonths10.CheckState = CheckState.Checked
        chkmonths11.CheckState = CheckState.Checked
    End Sub
#End Region

End Class
