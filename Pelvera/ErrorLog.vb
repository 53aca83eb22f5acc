Namespace Global.Pelvera.Windows.Application.Logging

    ''' <summary>
    ''' The shared error log of the maker's components: one line a call, the time, then
    ''' Module-Function and the other parts separated by tabs.
    ''' </summary>
    Public Class ErrorLog

        Private Shared ReadOnly writer As New ErrorLog(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Pelvera", "ErrorLog.Log"))
        Private ReadOnly fileName As String

        Public Sub New(ByVal fileName As String)
            Me.fileName = fileName
        End Sub

        Public Shared ReadOnly Property ActiveErrorLogWriter As ErrorLog
            Get
                Return writer
            End Get
        End Property

        Public Sub WriteToLog(ByVal moduleName As String, ByVal functionName As String, ByVal ParamArray details() As String)
            Try
                SyncLock Me
                    Directory.CreateDirectory(Path.GetDirectoryName(fileName))
                    File.AppendAllText(fileName, Now.ToString() & Space(3) & moduleName & "-" & functionName & vbTab & String.Join(vbTab, details) & vbCrLf)
                End SyncLock
            Catch ex As Exception
            End Try
        End Sub

    End Class

End Namespace
