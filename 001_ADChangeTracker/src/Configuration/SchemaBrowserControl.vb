' Fills caller-supplied dictionaries with Active Directory schema data: either every schema class
' of a domain controller, or the mandatory and optional properties of one named class, each keyed
' by LDAP name with the common name as the value. The two public Collect entry points store their
' arguments in fields and call ProcessStatus.StartProcess with a fixed process name.
' OnProcessStart handles the resulting ProcessStart event, picks the matching worker and runs it.
' The workers post progress text through Invoke and add entries straight into the shared
' dictionaries. Failures are written to the log, and the property path also reports the message
' back to the caller.
Imports System.DirectoryServices.ActiveDirectory
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.Windows.Application.UI

Namespace Configuration
    Friend Class SchemaBrowserControl
        Inherits Control
        '------------------------------------
        Private Const FormName = "frmConfigurationSettings"
        ''' <summary>
        ''' Declared WithEvents so that the Handles clause on OnProcessStart can bind to its
        ''' ProcessStart event.
        ''' </summary>
        Dim WithEvents ProcessStatus As New ProcessStatusUpdater(False)
        ''' <summary>
        ''' Each of these holds the caller's own dictionary object, not a copy, so the workers' Add
        ''' calls fill the caller's dictionary directly.
        ''' </summary>
        Private _classes As New Dictionary(Of String, String)
        Private _properties As New Dictionary(Of String, String)
        ''' <summary>
        ''' These fields carry the arguments from the public entry points to the event handler,
        ''' because its event args provide only the process name.
        ''' </summary>
        Private _dcName As String = String.Empty
        Private _domain As String = String.Empty
        Private _userName As String = String.Empty
        Private _password As String = String.Empty
        Private _objectName As String = String.Empty
        Private _errorMessage As String = String.Empty
        '---------------------------------------------------
        Public Sub CollectSchemaClasses(ByVal parent As Form, ByVal strDc As String, ByVal strDomain As String, ByVal strUserName As String, ByVal strPassword As String, ByVal lstobjclass As Dictionary(Of String, String))
            ' Once this assignment is made, the class worker adds into the caller's dictionary. A
            ' key that is already present makes Add throw, and the loop stops there.
            _classes = lstobjclass
            _dcName = strDc
            _domain = strDomain
            _userName = strUserName
            _password = strPassword
            ProcessStatus.StartProcess(parent, "Collect ObjectClasses from ADschema", Nothing)
            lstobjclass = _classes
        End Sub
        '----------------------------------------------------
        Public Sub CollectPropfromSchema(ByVal parent As Form, ByVal strDc As String, ByVal strDomain As String, ByVal strUserName As String, ByVal strPassword As String, ByVal objectName As String, ByRef lstSchemaProp As Dictionary(Of String, String), ByRef strErrorMsg As String)
            _properties = lstSchemaProp
            _dcName = strDc
            _domain = strDomain
            _userName = strUserName
            _password = strPassword
            _objectName = objectName
            ' The ByRef error string goes in and comes back out through _errorMessage. The
            ' property worker overwrites it only when an exception occurs.
            _errorMessage = strErrorMsg
            ProcessStatus.StartProcess(parent, "Collect Properties from ADschema", Nothing)
            lstSchemaProp = _properties
            strErrorMsg = _errorMessage
        End Sub
        '------------------------------------------------
        Private Sub OnProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles ProcessStatus.ProcessStart
            ' Invoke needs a window handle. Without this check it would fail when the control has
            ' never been shown.
            ProcessStatus.CanCancel = False
            If Not IsHandleCreated Then
                CreateHandle()
            End If
            ProcessStatus.MarqueeStyle = True
            ' Each case string must match the name passed to StartProcess exactly. Any other name
            ' falls through and does nothing.
            Select Case e.ProcessName
                Case "Collect ObjectClasses from ADschema"
                    Invoke(New ProcessStatusCallback(Sub() ProcessStatus.OnProcessStatusUpdate("Collecting objects from Active Directory schema. Please wait...")))
                    CollectClassesfromADSchema(_dcName, _domain, _userName, _password)
                Case "Collect Properties from ADschema"
                    Invoke(New ProcessStatusCallback(Sub() ProcessStatus.OnProcessStatusUpdate("Collecting properties from Active Directory schema. Please wait...")))
                    CollectPropertiesFromSchema(_dcName, _domain, _userName, _password, _objectName)
            End Select
        End Sub
        '-------------------------------------------
        Public Sub CollectClassesfromADSchema(ByVal dcName As String, ByVal Domain As String, ByVal UsrName As String, ByVal password As String)

            Dim context As System.DirectoryServices.ActiveDirectory.DirectoryContext = Nothing
            Dim schemaClassCollection As System.DirectoryServices.ActiveDirectory.ReadOnlyActiveDirectorySchemaClassCollection = Nothing
            Dim schema As System.DirectoryServices.ActiveDirectory.ActiveDirectorySchema = Nothing
            Dim TotalCount As Integer
            Dim NewTotalCount As Integer = 0
            Try
                ' If no context is returned, nothing is collected and no error is raised.
                context = CommonFunctions.SelectSuitableConnectionFormat(dcName, UsrName, password)

                If context IsNot Nothing Then
                    schema = System.DirectoryServices.ActiveDirectory.ActiveDirectorySchema.GetSchema(context)
                    schemaClassCollection = schema.FindAllClasses()

                    TotalCount = schemaClassCollection.Count
                    For Each objClass As ActiveDirectorySchemaClass In schemaClassCollection
                        NewTotalCount += 1
                        ' Invoke is synchronous, so the lambda reads the current counter. For
                        ' example, the third of 250 classes shows "Retrieving 3 of 250 objects
                        ' from" followed by the upper-cased DC name passed through
                        ' Utilities.Quotes.
                        Invoke(New ProcessStatusCallback(Sub() ProcessStatus.OnProcessStatusUpdate(String.Format("Retrieving {0} of {1} objects from {2}", NewTotalCount, TotalCount, Utilities.Quotes(dcName.ToUpper)))))
                        _classes.Add(objClass.Name, objClass.CommonName)
                    Next
                End If

            Catch ex As Exception
                ' The exception is only logged. The caller gets no error text and keeps whatever
                ' entries were added before the failure.
                Utilities.WriteToLog(FormName, "CollectClassesfromADSchema", ex.Message, 0, "")
            Finally
                ' The finally block walks the collection a second time, so every class object gets
                ' disposed, including those enumerated before an exception.
                If schemaClassCollection IsNot Nothing Then
                    For Each objClass As ActiveDirectorySchemaClass In schemaClassCollection
                        objClass.Dispose()
                    Next
                End If
                If schema IsNot Nothing Then
                    schema.Dispose()
                End If
            End Try

        End Sub
        '-------------------------------------------
        Public Sub CollectPropertiesFromSchema(ByVal dcName As String, ByVal Domain As String, ByVal UsrName As String, ByVal password As String, ByVal selectedObject As String)

            Dim context As System.DirectoryServices.ActiveDirectory.DirectoryContext = Nothing
            Dim schemaClassCollection As System.DirectoryServices.ActiveDirectory.ActiveDirectorySchemaPropertyCollection = Nothing
            Dim schema As System.DirectoryServices.ActiveDirectory.ActiveDirectorySchemaClass = Nothing
            Dim mandatoryPropertyCount As Integer = 0
            Dim optionalPropertyCount As Integer = 0
            Dim TotalCount As Integer = 0
            Dim NewTotalCount As Integer = 0

            Try

                context = CommonFunctions.SelectSuitableConnectionFormat(dcName, UsrName, password)
                ' If the context or the class lookup returns Nothing, the dictionary stays as it
                ' was passed in and the error message is left untouched.
                If context IsNot Nothing Then
                    schema = System.DirectoryServices.ActiveDirectory.ActiveDirectorySchemaClass.FindByName(context, selectedObject)

                    If schema IsNot Nothing Then

                        optionalPropertyCount = schema.OptionalProperties.Count
                        mandatoryPropertyCount = schema.MandatoryProperties.Count
                        ' Both counts are summed so that one counter runs across both loops. With
                        ' 2 mandatory and 5 optional properties, the messages run from 1 of 7
                        ' through 7 of 7.
                        TotalCount = optionalPropertyCount + mandatoryPropertyCount
                        For Each objProperty As ActiveDirectorySchemaProperty In schema.MandatoryProperties
                            NewTotalCount += 1
                            Invoke(New ProcessStatusCallback(Sub() ProcessStatus.OnProcessStatusUpdate(String.Format("Retrieving {0} of {1} properties from {2}", NewTotalCount, TotalCount, Utilities.Quotes(dcName.ToUpper)))))
                            _properties.Add(objProperty.Name, objProperty.CommonName)
                            ' Each property is disposed as soon as its two names have been copied
                            ' into the dictionary.
                            objProperty.Dispose()
                        Next

                        For Each objProperty As ActiveDirectorySchemaProperty In schema.OptionalProperties
                            NewTotalCount += 1

                            Invoke(New ProcessStatusCallback(Sub() ProcessStatus.OnProcessStatusUpdate(String.Format("Retrieving {0} of {1} properties from {2}", NewTotalCount, TotalCount, Utilities.Quotes(dcName.ToUpper)))))
                            _properties.Add(objProperty.Name, objProperty.CommonName)
                            objProperty.Dispose()
                        Next
                    End If
                End If

            Catch ex As Exception
                Utilities.WriteToLog(FormName, "CollectPropertiesFromSchema", ex.Message, 0, "")
                ' A duplicate key or a directory error stops collection partway. The caller then
                ' receives a partly filled dictionary together with this message.
                _errorMessage = ex.Message
            Finally
                ' Only the class object needs disposing here, because the individual properties
                ' were already disposed inside the loops.
                If schema IsNot Nothing Then
                    schema.Dispose()
                End If
            End Try

        End Sub
        '-----------------------------------------------
    End Class
End Namespace
