' Keeps ContainerInfo objects in a VB Collection, each keyed by its distinguished name in lower
' case, so lookup, add, insert and remove all build the key the same way. Every method runs under
' On Error Resume Next. A missing key raises an error, and the code reads Err.Number to treat that
' as "not found" instead of letting an exception escape. The constructor must create the
' collection first, because every method returns False when it is Nothing.
Option Strict On
Option Explicit On

Namespace Configuration
Friend Class ContainerInfoRegistry

    Private myContainerInfoCollection As Microsoft.VisualBasic.Collection
    Private m_objContainerInfo As Object

    Public Function GetContainerInfoObject(ByVal strContainerDistinguishedName As String, ByRef ReferenceToContainerInfoObject As ContainerInfo) As Boolean

        'This function returns the container info object from the collection as specified by the passed distinguished name
        On Error Resume Next

        ' Sets the not-found result up front, so each early exit below leaves the caller with
        ' Nothing and False.
        ReferenceToContainerInfoObject = Nothing
        GetContainerInfoObject = False

        ' A name that is empty or only spaces gives not found without touching the collection.
        If Len(Trim(strContainerDistinguishedName)) = 0 Then
            Exit Function
        End If

        If myContainerInfoCollection Is Nothing = True Then
            Exit Function
        Else

            If myContainerInfoCollection.Count = 0 Then
                Exit Function
            End If
        End If

        Err.Clear()
        Dim tempcontainerinfo As ContainerInfo
        ' When the key is absent, Item raises an error, the assignment is skipped and Err.Number
        ' becomes nonzero, so the success branch below does not run.
        tempcontainerinfo = CType(myContainerInfoCollection.Item(strContainerDistinguishedName.ToLower), ContainerInfo)

        If Err.Number = 0 Then

            ReferenceToContainerInfoObject = tempcontainerinfo
            GetContainerInfoObject = True

        End If

        ' Clears the swallowed lookup error so the caller does not see a stale Err value.
        Err.Clear()

    End Function

    Public Function AddContainerInfo(ByRef objContainerInfo As ContainerInfo) As Boolean

        'This function adds a container info to the existing collection
        On Error Resume Next


        AddContainerInfo = False

        If objContainerInfo Is Nothing Then
            Exit Function
        End If

        If myContainerInfoCollection Is Nothing = True Then
            Exit Function
        End If

        Dim tempcontainerinfo As ContainerInfo
        Dim strContainerDistinguishedName As String = objContainerInfo.DistinguishedName.ToLower

        Err.Clear()
        ' A successful read here means the key is already taken. In that case the function returns
        ' False and the collection stays as it was; for example, adding "cn=users,dc=x" after
        ' "CN=Users,DC=x" is refused.
        tempcontainerinfo = CType(myContainerInfoCollection.Item(strContainerDistinguishedName), ContainerInfo)
        If Err.Number <> 0 Then
            Err.Clear()
            myContainerInfoCollection.Add(objContainerInfo, strContainerDistinguishedName)
            AddContainerInfo = True
        End If

    End Function

    Public Function InsertContainerInfo(ByVal index As Integer, ByRef objContainerInfo As ContainerInfo) As Boolean

        'This function adds a container info to the existing collection
        On Error Resume Next

        InsertContainerInfo = False

        If objContainerInfo Is Nothing Then
            Exit Function
        End If

        If myContainerInfoCollection Is Nothing = True Then
            Exit Function
        End If

        Dim tempcontainerinfo As ContainerInfo
        Dim strContainerDistinguishedName As String = objContainerInfo.DistinguishedName.ToLower

        Err.Clear()
        tempcontainerinfo = CType(myContainerInfoCollection.Item(strContainerDistinguishedName), ContainerInfo)
        If Err.Number <> 0 Then
            Err.Clear()
            ' Passes index as the Before argument, so the object goes ahead of the item that
            ' currently sits at that 1-based position.
            myContainerInfoCollection.Add(objContainerInfo, strContainerDistinguishedName, , index)
            InsertContainerInfo = True
        End If

    End Function

    ''' <summary>
    ''' Creates the empty collection that every other method relies on.
    ''' </summary>
    Public Sub New()
        If myContainerInfoCollection Is Nothing = True Then
            myContainerInfoCollection = New Microsoft.VisualBasic.Collection
        End If
    End Sub

    ''' <summary>
    ''' Returns the registry's own collection object, so items added through it skip the lower-case
    ''' key and duplicate checks above.
    ''' </summary>
    Public Function GetContainerInfoCollection() As Microsoft.VisualBasic.Collection

        GetContainerInfoCollection = myContainerInfoCollection

    End Function

    Public Function RemoveContainerInfo(ByVal strContainerDistinguishedName As String) As Boolean

        On Error Resume Next

        RemoveContainerInfo = False

        If myContainerInfoCollection Is Nothing = True Then
            Exit Function
        End If

        If myContainerInfoCollection.Count = 0 Then
            Exit Function
        End If

        If IsNothing(Trim(strContainerDistinguishedName)) Then

            Exit Function

        Else

            Err.Clear()
            ' Removes by the lower-cased key. An absent key raises an error, which is caught
            ' through Err.Number and reported as False.
            myContainerInfoCollection.Remove(strContainerDistinguishedName.ToLower)

            If Err.Number = 0 Then

                RemoveContainerInfo = True
                Exit Function

            Else

                RemoveContainerInfo = False
                Exit Function

            End If

        End If

    End Function

End Class
End Namespace
