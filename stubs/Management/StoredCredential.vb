' Stand-in for Windows Credential Manager (Pelvera.Windows.Management.StoredCredential*):
' keeps the credentials in a file of the user's (StoredCredentials.txt under the user's
' application data folder), one credential a line, each field Base64-encoded.
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Global.Pelvera.Windows.Management

    Public Enum StoredCredentialType
        Windows = 4
    End Enum

    Public Enum StoredCredentialPersistence
        LocalComputer = 2
    End Enum

    Public Class StoredCredential
        Implements IDisposable

        Public Property TargetName As String
        Public Property Type As StoredCredentialType
        Public Property UserName As String
        Public Property Password As SecureString
        Public Property Persistence As StoredCredentialPersistence
        Public Property Description As String

        Public Sub New(ByVal targetName As String, ByVal type As StoredCredentialType)
            Me.TargetName = targetName
            Me.Type = type
        End Sub

        Public Sub New(ByVal targetName As String, ByVal type As StoredCredentialType, ByVal userName As String, ByVal password As SecureString,
                       ByVal persistence As StoredCredentialPersistence, ByVal description As String)
            Me.New(targetName, type)
            Me.UserName = userName
            Me.Password = password
            Me.Persistence = persistence
            Me.Description = description
        End Sub

        Friend Shared ReadOnly Property StoreFile As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Pelvera", "StoredCredentials.txt")
            End Get
        End Property

        Private Shared Function Enc(ByVal s As String) As String
            Return Convert.ToBase64String(Encoding.UTF8.GetBytes(If(s, "")))
        End Function

        Private Shared Function Dec(ByVal s As String) As String
            Return Encoding.UTF8.GetString(Convert.FromBase64String(s))
        End Function

        Friend Shared Function ReadAll() As List(Of StoredCredential)
            Dim list As New List(Of StoredCredential)
            If File.Exists(StoreFile) Then
                For Each line As String In File.ReadAllLines(StoreFile)
                    Dim f() As String = line.Split(vbTab(0))
                    If f.Length < 6 Then Continue For
                    Dim pwd As New SecureString()
                    For Each ch As Char In Dec(f(3))
                        pwd.AppendChar(ch)
                    Next
                    list.Add(New StoredCredential(Dec(f(1)), CType(CInt(f(0)), StoredCredentialType), Dec(f(2)), pwd, CType(CInt(f(4)), StoredCredentialPersistence), Dec(f(5))))
                Next
            End If
            Return list
        End Function

        Private Shared Sub WriteAll(ByVal list As List(Of StoredCredential))
            Directory.CreateDirectory(Path.GetDirectoryName(StoreFile))
            Dim lines As New List(Of String)
            For Each c As StoredCredential In list
                lines.Add(String.Join(vbTab, CInt(c.Type).ToString(), Enc(c.TargetName), Enc(c.UserName), Enc(PlainText(c.Password)), CInt(c.Persistence).ToString(), Enc(c.Description)))
            Next
            File.WriteAllLines(StoreFile, lines.ToArray())
        End Sub

        Private Shared Function PlainText(ByVal s As SecureString) As String
            If s Is Nothing Then Return ""
            Dim p As IntPtr = Marshal.SecureStringToBSTR(s)
            Try
                Return Marshal.PtrToStringBSTR(p)
            Finally
                Marshal.FreeBSTR(p)
            End Try
        End Function

        Private Function Matches(ByVal c As StoredCredential) As Boolean
            Return c.Type = Type AndAlso String.Equals(c.TargetName, TargetName, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Shared Function Exists(ByVal targetName As String, ByVal type As StoredCredentialType) As Boolean
            Return ReadAll().Exists(AddressOf New StoredCredential(targetName, type).Matches)
        End Function

        Public Shared Sub Delete(ByVal targetName As String, ByVal type As StoredCredentialType)
            Dim list As List(Of StoredCredential) = ReadAll()
            list.RemoveAll(AddressOf New StoredCredential(targetName, type).Matches)
            WriteAll(list)
        End Sub

        Public Sub Load()
            Dim found As StoredCredential = ReadAll().Find(AddressOf Matches)
            If found Is Nothing Then Throw New InvalidOperationException("Element not found: " & TargetName)
            UserName = found.UserName
            Password = found.Password
            Persistence = found.Persistence
            Description = found.Description
        End Sub

        Public Sub Save()
            Dim list As List(Of StoredCredential) = ReadAll()
            list.RemoveAll(AddressOf Matches)
            list.Add(Me)
            WriteAll(list)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    ''' <summary>The stored credentials whose target name fits a filter ("*" for all).</summary>
    Public Class StoredCredentialCache
        Implements IEnumerable(Of StoredCredential), IDisposable

        Private ReadOnly items As List(Of StoredCredential)

        Public Sub New(ByVal filter As String)
            items = StoredCredential.ReadAll().FindAll(Function(c) c.TargetName Like filter)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of StoredCredential) Implements IEnumerable(Of StoredCredential).GetEnumerator
            Return items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
