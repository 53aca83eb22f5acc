' Limits a WinForms text box to digits, Backspace and comma by hooking its key events.
' RestrictNonNumberedInput must be called to attach the handlers. KeyDown then classifies each key
' into IsNotNumControl, and the KeyPress that follows reads that flag to reject the character.
Imports ADChangeTracker
Imports Pelvera.ADChangeTracker.Common

Namespace Global.TextInputs
Friend Class NumericTextBoxFilter
    Implements NumericInputRestrictor

    Const ClassName As String = "ADChangeTracker.UserInterface.EventHandlers.GenericTextBoxBase"
    Private GenericTextBoxBase As TextBoxBase
    ''' <summary>
    ''' Set through IsRestrictZero. When True, a leading 0 is rejected, and so is any comma once
    ''' text exists.
    ''' </summary>
    Private AllowZero As Boolean = False
    Private IsNotNumControl As Boolean = False

    Friend Sub New(ByVal CurrentTextBox As TextBoxBase)
        If Not CurrentTextBox Is Nothing Then
            GenericTextBoxBase = CurrentTextBox
        End If
    End Sub

    Public WriteOnly Property IsRestrictZero() As Boolean Implements NumericInputRestrictor.IsRestrictZero
        Set(ByVal value As Boolean)
            AllowZero = value
        End Set
    End Property

    Sub RestrictNonNumberedInput() Implements NumericInputRestrictor.RestrictNonNumberedInput
        Try
            If Not GenericTextBoxBase Is Nothing Then
                AddHandler GenericTextBoxBase.KeyDown, AddressOf GenericTextBoxBaseKeyDownHandle
                AddHandler GenericTextBoxBase.KeyPress, AddressOf GenericTextBoxBaseKeyPressHandle
            End If
        Catch ex As Exception
            Utilities.WriteToLog(ClassName, "RestrictNonNumberedInput", ex.Message, 0L, "")
        End Try
    End Sub

    Private Sub GenericTextBoxBaseKeyDownHandle(ByVal sender As Object, ByVal e As KeyEventArgs)
        IsNotNumControl = False
        If Not (e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9) Then
            If Not (e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.NumPad9) Then
                ' Backspace and Oemcomma count as allowed keys alongside the two digit ranges.
                If Not e.KeyCode = Keys.Back And Not e.KeyCode = Keys.Oemcomma Then

                    IsNotNumControl = True
                End If
            End If
        End If
        ' Shift held as the only modifier marks even digit keys as rejected, which blocks the
        ' symbols on the top digit row.
        If Control.ModifierKeys = Keys.Shift Then
            IsNotNumControl = True
        End If
    End Sub
    Private Sub GenericTextBoxBaseKeyPressHandle(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If (AllowZero) Then
            If GenericTextBoxBase.TextLength > 0 Then
                If IsNotNumControl OrElse ((AllowZero) And e.KeyChar = ",") Then
                    e.Handled = True
                End If
            Else
                If IsNotNumControl OrElse ((GenericTextBoxBase.TextLength = 0) And ((AllowZero) And e.KeyChar = "0" Or e.KeyChar = ",")) Then
                    e.Handled = True
                End If

            End If
        End If
        ' And binds tighter than Or, so on empty text a comma is always rejected and 0 only when
        ' AllowZero is True. With AllowZero False, a comma is accepted after the first character.
        If IsNotNumControl OrElse ((GenericTextBoxBase.TextLength = 0) And ((AllowZero) And e.KeyChar = "0" Or e.KeyChar = ",")) Then
            e.Handled = True
        End If
    End Sub

End Class
End Namespace
