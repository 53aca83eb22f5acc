' Shared string helpers for comma-separated text, bracket wrapping, capitalisation and email
' checks. ConvertToCSV can wrap each item with GetBoundedWord, and ConvertCSVToList can strip such
' wrapping again through removeCharacterInArray. So {"a","b"} written with bounding gives
' "[a],[b]", and that text read back with {"["c,"]"c} gives "a","b".
Imports System.Text

Public Class DataUtilities
    Private Const ct As String = "Pelvera.ADChangeTracker.DataUtilities"

    Public Shared Function ConvertToCSV(List As IEnumerable(Of String), Optional IsWordToBound As Boolean = False) As String
        Dim strbuild As New System.Text.StringBuilder
        Dim value As String
        ' A null or empty list gives String.Empty. The trailing comma is removed afterwards.
        If List IsNot Nothing AndAlso List.Count > 0 Then
            For Each value In List
                strbuild.Append(If(IsWordToBound, GetBoundedWord(value), value))
                strbuild.Append(",")
            Next

            If strbuild.Length <> 0 Then
                strbuild = strbuild.Remove(strbuild.Length - 1, 1)
                Return strbuild.ToString

            End If
        End If
        Return System.String.Empty
    End Function

    Public Shared Function ConvertCSVToList(CSV As System.String, Optional arrBoundedRemovalChars As Char() = Nothing) As List(Of String)
        Dim outArr() As String = Nothing
        ' Empty input returns Nothing rather than an empty list.
        If CSV.Length < 1 Then Return Nothing

        If CSV.Contains(",") Then
            ' Empty pieces are dropped, so ",," gives an empty list.
            outArr = CSV.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        Else
            ReDim outArr(0)
            outArr(0) = CSV
        End If


        If arrBoundedRemovalChars IsNot Nothing Then
            Dim lstTemp As List(Of String) = New List(Of String)(outArr)
            ReDim outArr(lstTemp.Count - 1)
            Dim i As Integer
            For i = 0 To lstTemp.Count - 1
                outArr(i) = removeCharacterInArray(lstTemp(i), arrBoundedRemovalChars)
            Next

        End If


        If outArr IsNot Nothing Then Return New List(Of String)(outArr) Else Return Nothing

    End Function

    ''' <summary>
    ''' Returns only the first non-empty segment: "a b" with a space gives "a". An all-removal-char
    ''' string gives empty.
    ''' </summary>
    Private Shared Function removeCharacterInArray(str As String, chars() As Char) As String
        Dim strArr() As String = str.Split(chars, StringSplitOptions.RemoveEmptyEntries)
        If strArr.Length = 0 Then Return String.Empty
        Return strArr(0)


    End Function

    ''' <summary>
    ''' Changes the caller's variable in place: "  hELLO " becomes "Hello". Null, empty or all-blank
    ''' input leaves it unchanged.
    ''' </summary>
    Public Shared Sub ConvertFirstLetterToCapital(ByRef strWord As String)
        Dim strLocal As String = strWord
        If Not String.IsNullOrEmpty(strLocal) Then
            strLocal = strLocal.Trim()
            If strLocal.Length > 0 Then
                strLocal = strLocal.ToLower()

                Dim charFirst As Char = strLocal(0)
                charFirst = Char.ToUpper(charFirst)
                strLocal = strLocal.Remove(0, 1)

                strWord = charFirst + strLocal
            End If

        End If
    End Sub

    ''' <summary>
    ''' Only the first two entries of arrBounds are used, as prefix and suffix. Null or empty input
    ''' gives String.Empty.
    ''' </summary>
    Public Shared Function GetBoundedWord(strWordToBound As String, Optional arrBounds() As String = Nothing) As String
        If Not String.IsNullOrEmpty(strWordToBound) Then
            If arrBounds Is Nothing Then
                Return "[" & strWordToBound & "]"
            Else
                Return arrBounds(0) & strWordToBound & arrBounds(1)
            End If

        End If
        Return String.Empty
    End Function

    Public Shared Function IsValidEmailID(EmailID As String) As Boolean
        ' Null or empty input skips the check and returns the default False.
        If Not String.IsNullOrEmpty(EmailID) Then
            Dim utility As New RegexUtilities
            Return utility.IsValidEmail(EmailID)
        End If
    End Function
End Class
