' Persists one configuration value, the common application data path, as XML in
' ADChangeTrackerConfiguration.xml under Product.hiddenAppDataPath. ConfigurationManager holds the
' shared ProductConfig instance. Deserialize replaces that instance with what the file contains,
' and Serialize writes it back over the whole file. Failures in either direction are logged and
' swallowed, so callers see no exception and only the resulting ProductConfig.
Imports System.IO
Imports System.Xml.Serialization
Imports Pelvera.Windows.Application.Logging

Public Class ProductConfiguration
    <Serializable()> _
        <System.Xml.Serialization.XmlRoot()> _
    Public Class Configuration
        ''' <summary>
        ''' Written as a CommonAppDataPath child of the Configuration root. It is Nothing after a
        ''' missing or unreadable file.
        ''' </summary>
        <XmlElement("CommonAppDataPath")> _
        Public CommonAppDataPath As String
    End Class

    ' /// <summary>
    ' ///   Utility class for deserializing and serializing configuration data
    ' /// </summary>
    Public NotInheritable Class ConfigurationManager
        Public Shared ProductConfig As New Configuration()
        Private Sub New()
        End Sub

        Public Shared Sub Serialize()
            Dim configFilePath As String = String.Empty
            Try
                ' A Nothing instance writes nothing and leaves any existing file untouched.
                If ProductConfig Is Nothing Then
                    Exit Sub
                End If

                configFilePath = Path.Combine(Product.hiddenAppDataPath, "ADChangeTrackerConfiguration.xml")
                ' Truncate empties an existing file and CreateNew makes a missing one, so the new
                ' XML replaces all old content.
                Using serializingFileStream As New FileStream(configFilePath, If(File.Exists(configFilePath), FileMode.Truncate, FileMode.CreateNew))
                    Dim xmlSerializer As New XmlSerializer(GetType(Configuration))
                    xmlSerializer.Serialize(serializingFileStream, ProductConfig)
                    serializingFileStream.Close()
                End Using
            Catch ex As Exception
                ErrorLog.ActiveErrorLogWriter.WriteToLog("ConfigurationManager", "Serialize", "Serializing configuration", configFilePath, ex.Message)
            End Try
        End Sub

        Public Shared Sub Deserialize()
            Dim configFilePath As String = String.Empty
            Try
                ' Reset before reading, so a missing file or a failed read leaves default values
                ' instead of anything loaded earlier.
                ProductConfig = New Configuration()
                configFilePath = Path.Combine(Product.hiddenAppDataPath, "ADChangeTrackerConfiguration.xml")
                ' Read the config file into the current config object
                If File.Exists(configFilePath) Then
                    Using deserializingFileStream As New FileStream(configFilePath, FileMode.Open, FileAccess.Read)
                        Dim xmlSerializer As XmlSerializer = Nothing
                        ' The inner handler logs malformed or unreadable XML while Using still
                        ' disposes the stream. The outer handler catches failures in building the
                        ' path or opening the file.
                        Try
                            xmlSerializer = New XmlSerializer(GetType(Configuration))
                            ProductConfig = DirectCast(xmlSerializer.Deserialize(deserializingFileStream), Configuration)
                            deserializingFileStream.Close()
                        Catch ex As Exception
                            ErrorLog.ActiveErrorLogWriter.WriteToLog("ConfigurationManager", "Deserialize", configFilePath, ex.Message)
                        End Try
                    End Using
                End If
            Catch ex As Exception
                ErrorLog.ActiveErrorLogWriter.WriteToLog("ConfigurationManager", "Deserialize", configFilePath, ex.Message)
            End Try
        End Sub
    End Class
End Class
