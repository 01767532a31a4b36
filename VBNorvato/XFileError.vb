''' <summary>
''' Reads an error record through an XmlInfo object: OpenErrFile loads a file, and ReadError returns
''' "number - description", or an empty string when the number is "0" or empty.
''' </summary>
Public Class XFileError
    Private myXmlInfo As XmlInfo

    Public Sub New(ByVal fileError As String)

        myXmlInfo = New XmlInfo("<root></root>")
        myXmlInfo.saveXInfo(fileError)

    End Sub

    Public Sub New()
        myXmlInfo = New XmlInfo
    End Sub

    Public Function OpenErrFile(ByVal fn As String) As Boolean
        Return myXmlInfo.OpenFile(fn)
    End Function

    Public Function ReadError() As String

        If myXmlInfo.Value("number") = "0" Then Return ""
        If myXmlInfo.Value("number") = "" Then Return ""

        Return myXmlInfo.Value("number") & " - " & myXmlInfo.Value("description")

    End Function

End Class
