' Keeps per-host listener status rows in the ADCT_Listener_Info SQL table and a startup error note
' saved as XML in the application settings folder. GetListenerStatusInfo reads the whole table
' into objects, and GetListenerHostStatus searches that result. The two SetListenerStatusInfo
' overloads either replace every row or update the Status of one host. Each shared method catches
' its own exceptions, logs them under the Channel.ListenerStatusInfo tag and falls back to
' Nothing, False or an empty string.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Data.SqlClient

Namespace Channel.Operations

Public Class ListenerStatusInfo : Implements IEquatable(Of ListenerStatusInfo)

#Region "Fields"
    ''' <summary>
    ''' Source tag passed to Utilities.WriteToLog by every catch block in this class.
    ''' </summary>
    Private Const TheChannelListenerStatusInfo As String = "Channel.ListenerStatusInfo"
#End Region

#Region " Instance Variables "
    ''' <summary>
    ''' These public fields map one-to-one to the table columns Host Name, Domain Name, Log Path
    ''' Name and Status.
    ''' </summary>
    Public HostName As String
    Public DomainName As String
    Public LogPathName As String
    Public Status As String
#End Region


#Region " Constructor "

    Public Sub New(ByVal strHostname As String, ByVal strDomainName As String, ByVal strLogpathname As String, ByVal strStatus As String)
        Me.HostName = strHostname
        Me.DomainName = strDomainName
        Me.LogPathName = strLogpathname
        Me.Status = strStatus

    End Sub

#End Region

#Region " Methods "

    Public Shared Function GetMyActiveDirectoryDefaults(ByVal HostName As String, ByVal DomainName As String) As ListenerStatusInfo
        ' Placeholder entry for a host whose status is not known yet, with the log path Security
        ' and a waiting message as its status.
        Return New ListenerStatusInfo(HostName, DomainName, "Security", "Please wait ...")
    End Function

    Public Shared Function GetListenerStatusInfo() As Generic.List(Of ListenerStatusInfo)
        Dim connection As SqlConnection = Nothing
        Try

            Dim databaseName As String = Utilities.SQLDBName
            If Database.OpenSQLConnection(databaseName, connection, NameOf(GetListenerStatusInfo), "") = True Then

                Dim query As String

                query = "SELECT * FROM " & "ADCT_Listener_Info"

                Dim listenerTable As DataTable = Database.OpenDataTableWithQuery(query, connection, NameOf(GetListenerStatusInfo))

                ' A missing table or zero rows falls through to Return Nothing, so Nothing means
                ' either "no listeners" or "read failed".
                If listenerTable IsNot Nothing AndAlso listenerTable.Rows.Count > 0 Then

                    Dim listenerInfos As New Generic.List(Of ListenerStatusInfo)()

                    For Each row As DataRow In listenerTable.Rows

                        ' CStr on a DBNull column value throws; the Catch logs it, and the method
                        ' returns Nothing instead of a partial list.
                        listenerInfos.Add(New ListenerStatusInfo( _
                                 CStr(row("Host Name")), _
                                 CStr(row("Domain Name")), _
                                 CStr(row("Log Path Name")), _
                                 CStr(row("Status"))))

                    Next

                    Return listenerInfos

                End If

            End If

        Catch ex As Exception
            Utilities.WriteToLog(TheChannelListenerStatusInfo, NameOf(GetListenerStatusInfo), ex.Message, 0, "")

        Finally
            If connection IsNot Nothing Then
                connection.Close()
            End If

        End Try
        Return Nothing

    End Function

    Public Shared Function GetListenerHostStatus(ByVal HostName As String) As String
        Dim listenerInfos As Generic.List(Of ListenerStatusInfo) = GetListenerStatusInfo()
        If listenerInfos IsNot Nothing Then
            ' The host match ignores case, so "dc01" and "DC01" are the same host; if the table
            ' holds duplicates, the first matching row wins.
            Dim listenerInfo As ListenerStatusInfo = listenerInfos.FirstOrDefault(Function(data As ListenerStatusInfo) String.Compare(data.HostName, HostName, True) = 0)
            If listenerInfo IsNot Nothing Then
                Return listenerInfo.Status
            End If
        End If
        ' An empty string covers three cases: the read failed, the table was empty, or no row had
        ' this host.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Replaces the whole table: all existing rows are deleted first, then the list is
    ''' bulk-inserted. Returns True only after WriteToServer completes.
    ''' </summary>
    Public Shared Function SetListenerStatusInfo(ByVal ListenerStatusInfo As Generic.List(Of ListenerStatusInfo))
        Dim connection As SqlConnection = Nothing

        Dim listenerTable As DataTable = Nothing

        Try

            Dim databaseName As String = Utilities.SQLDBName

            If (Database.OpenSQLConnection(databaseName, connection, NameOf(SetListenerStatusInfo), "")) Then

                ' A Nothing or empty list takes the Else branch, which still deletes every row and
                ' then reaches the final Return False.
                If (ListenerStatusInfo IsNot Nothing AndAlso ListenerStatusInfo.Count > 0) Then


                    'Delete all from the table
                    Database.ExecuteQuery("DELETE FROM [" & "ADCT_Listener_Info" & "]", connection, NameOf(SetListenerStatusInfo))

                    ' WHERE 1=2 matches no rows, so this returns an empty DataTable that carries
                    ' the table's column schema; NewRow then yields rows with matching columns for
                    ' the bulk copy.
                    listenerTable = Database.OpenDataTableWithQuery("SELECT * FROM [ADCT_Listener_Info] WHERE 1=2", connection, NameOf(SetListenerStatusInfo))
                    listenerTable.Rows.Clear()


                    Dim newRow As DataRow

                    For Each Datum As ListenerStatusInfo In ListenerStatusInfo

                        newRow = listenerTable.NewRow()

                        With Datum

                            newRow("Host Name") = .HostName
                            newRow("Domain Name") = .DomainName
                            newRow("Log Path Name") = .LogPathName
                            newRow("Status") = .Status

                        End With

                        listenerTable.Rows.Add(newRow)
                        newRow = Nothing

                    Next

                    Using bulkCopy As New SqlBulkCopy(connection)

                        ' Rows go to the server in batches of 50; for example, 120 hosts are sent
                        ' as 50, 50 and 20.
                        bulkCopy.BatchSize = 50
                        bulkCopy.DestinationTableName = "[dbo].[ADCT_Listener_Info]"
                        bulkCopy.WriteToServer(listenerTable)

                        ' Returning inside Using still disposes bulkCopy, and the Finally block
                        ' then closes the connection and disposes the DataTable.
                        Return True

                    End Using

                Else
                    'Delete all from the table
                    Database.ExecuteQuery("DELETE FROM [" & "ADCT_Listener_Info" & "]", connection, NameOf(SetListenerStatusInfo))

                End If

            End If

        Catch ex As Exception
            Utilities.WriteToLog(TheChannelListenerStatusInfo, NameOf(SetListenerStatusInfo), ex.Message, 0, "")

        Finally
            If connection IsNot Nothing Then
                connection.Close()
            End If
            If (listenerTable IsNot Nothing) Then

                listenerTable.Dispose()
            End If

        End Try
        Return False

    End Function

    ''' <summary>
    ''' Changes only the Status of rows whose Host Name equals the given host. A Nothing argument
    ''' skips the database and returns False.
    ''' </summary>
    Public Shared Function SetListenerStatusInfo(ByVal ListenerDatum As ListenerStatusInfo)
        Dim connection As SqlConnection = Nothing

        Try

            If ListenerDatum IsNot Nothing Then

                Dim databaseName As String = Utilities.SQLDBName

                If (Database.OpenSQLConnection(databaseName, connection, NameOf(SetListenerStatusInfo), "")) Then

                    Dim query As String
                    ' The names are bracketed because Host Name contains a space; both values pass
                    ' through Utilities.Quotes before being placed in the SQL text.
                    query = String.Format("UPDATE [{0}] SET [{1}] = {2} WHERE [{3}] = {4}", "ADCT_Listener_Info", "Status", Utilities.Quotes(ListenerDatum.Status), "Host Name", Utilities.Quotes(ListenerDatum.HostName))

                    Database.ExecuteQuery(query, connection, NameOf(SetListenerStatusInfo))
                    Database.CloseSQLCOnnection(connection)

                    Return True

                End If

            End If

        Catch ex As Exception
            Utilities.WriteToLog(TheChannelListenerStatusInfo, NameOf(SetListenerStatusInfo) & "-OverLoad", ex.Message, 0, "")

        Finally
            'Dispose this object data ...
            Database.CloseSQLCOnnection(connection)


        End Try
        Return False

    End Function

    ''' <summary>
    ''' Saves one error text as a serialized StartUpErrorDetail, replacing any earlier file. Returns
    ''' True only when serialization finishes.
    ''' </summary>
    Public Shared Function SetStartUpErrorDetails(ByVal ErrorDetail As String) As Boolean
        Dim isSaved As Boolean : Dim filePath As String = ""
        Try


            filePath = Product.ApplicationSettingsPath("StartUpServiceErrorDetails.xml")

            ' An existing file is opened with Truncate, so its old content is cut to zero length
            ' before writing; otherwise Create makes a new file.
            Using fileStream As FileStream = New FileStream( _
                                    filePath, _
                                    If(File.Exists(filePath), FileMode.Truncate, FileMode.Create))

                Dim serializer As XmlSerializer = New XmlSerializer( _
                                    GetType(StartUpErrorDetail))

                serializer.Serialize(fileStream, New StartUpErrorDetail(ErrorDetail))

                fileStream.Close() : isSaved = True

            End Using

        Catch ex As Exception
            Utilities.WriteToLog(TheChannelListenerStatusInfo, NameOf(SetStartUpErrorDetails), ex.Message, 0, "")
        End Try
        Return isSaved
    End Function

    ''' <summary>
    ''' Reads back the text written by SetStartUpErrorDetails. A missing file, a read or
    ''' deserialization error, or a Nothing result all give String.Empty.
    ''' </summary>
    Public Shared Function GetStartUpErrorDetails() As String
        Dim errorDetail As StartUpErrorDetail : Dim filePath As String = "" : Dim fileStream As FileStream : Dim serializer As XmlSerializer
        Try


            filePath = Product.ApplicationSettingsPath("StartUpServiceErrorDetails.xml")

            If File.Exists(filePath) Then

                fileStream = New FileStream( _
                                    filePath, _
                                    FileMode.Open, _
                                    FileAccess.Read)

                Using fileStream

                    serializer = Nothing

                    serializer = New XmlSerializer( _
                                        GetType(StartUpErrorDetail))

                    errorDetail = DirectCast(serializer.Deserialize( _
                                      DirectCast(fileStream, Stream)), _
                                      StartUpErrorDetail)

                    If errorDetail IsNot Nothing Then

                        Return errorDetail.ErrorDetail

                    End If

                End Using

            End If

        Catch ex As Exception
            Utilities.WriteToLog(TheChannelListenerStatusInfo, NameOf(GetStartUpErrorDetails), ex.Message, 0, "")
        End Try
        Return String.Empty
    End Function

#End Region

#Region " IEquatable(Of ListenerStatusInfo) Methods "

    ''' <summary>
    ''' Value equality: all four fields must match ignoring case, and Nothing never equals an
    ''' instance.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As ListenerStatusInfo) As Boolean _
        Implements IEquatable(Of ListenerStatusInfo).Equals

        If other Is Nothing Then
            Return False
        End If

        If (Me Is other) Then
            Return True
        End If

        If Not IsSameText(HostName, other.HostName) OrElse _
           Not IsSameText(DomainName, other.DomainName) OrElse _
           Not IsSameText(Status, other.Status) OrElse _
           Not IsSameText(LogPathName, other.LogPathName) Then

            Return False

        End If

        Return True

    End Function

    ''''''''''''''''''''''''
    ' Private Methods
    Private Function IsSameText(ByVal firstValue As String, ByVal secondValue As String) As Boolean
        ' With ignoreCase True, two Nothing values compare equal, while Nothing against any
        ' string, even an empty one, compares as different.
        Return String.Compare(firstValue, secondValue, True) = 0
    End Function

#End Region
End Class

End Namespace
