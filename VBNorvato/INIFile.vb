''' <summary>
''' Lecture / écriture d'un fichier INI ([SECTION], cle=valeur). Les autres lignes sont conservées.
''' Une clé absente se lit comme la valeur par défaut ("" sinon), jamais Nothing.
''' </summary>
Public Class INIFile
    ''' <summary>
    ''' Reads and writes key=value lines grouped under [section] headers in a text file. Every call
    ''' rereads the whole file through lireLignes and locates the key with chercher; SetCle then
    ''' rewrites all lines, so only the path is kept between calls. Section and key names are
    ''' trimmed and compared case-insensitively.
    ''' </summary>
    Private fileName As String

    Public Sub New(ByVal fn As String)
        fileName = fn
    End Sub

    Private Function lireLignes() As List(Of String)
        ' A missing file reads as no lines, so GetCle returns the default and SetCle creates the
        ' file.
        If IO.File.Exists(fileName) Then Return New List(Of String)(IO.File.ReadAllLines(fileName))
        Return New List(Of String)
    End Function

    'retourne l'index de la ligne de la clé (-1 si absente) et la fin de la section (-1 si absente)
    Private Function chercher(ByVal lignes As List(Of String), ByVal section As String, ByVal cle As String, ByRef finSection As Integer) As Integer
        Dim dansSection As Boolean = False
        finSection = -1
        For i As Integer = 0 To lignes.Count - 1
            Dim l As String = lignes(i).Trim()
            If l.StartsWith("[") And l.EndsWith("]") Then
                dansSection = String.Compare(l.Substring(1, l.Length - 2).Trim(), section, True) = 0
                If dansSection Then finSection = i + 1
            ElseIf dansSection Then
                ' Blank lines do not advance the end, so "[A]","x=1","","[B]" gives finSection 2
                ' and a new key in A lands right after x=1.
                If l <> "" Then finSection = i + 1
                ' IndexOf > 0 ignores lines that start with "=".
                If l.IndexOf("=") > 0 AndAlso String.Compare(l.Substring(0, l.IndexOf("=")).Trim(), cle, True) = 0 Then Return i
            End If
        Next
        Return -1
    End Function

    Public Function GetCle(ByVal section As String, ByVal cle As String, Optional ByVal defaut As String = "") As String
        Dim fin As Integer
        Dim lignes As List(Of String) = lireLignes()
        Dim i As Integer = chercher(lignes, section, cle, fin)
        If i < 0 Then Return defaut
        ' Everything after the first "=" is the value, so "a=b=c" gives "b=c".
        Return lignes(i).Substring(lignes(i).IndexOf("=") + 1).Trim()
    End Function

    Public Function SetCle(ByVal section As String, ByVal cle As String, ByVal valeur As String, Optional ByVal commentaire As String = "") As Boolean
        Dim fin As Integer
        Try
            Dim lignes As List(Of String) = lireLignes()
            Dim i As Integer = chercher(lignes, section, cle, fin)
            If i >= 0 Then
                lignes(i) = cle & "=" & valeur
            ElseIf fin >= 0 Then
                lignes.Insert(fin, cle & "=" & valeur)
            Else
                ' With no matching section, a header and the key are appended at the end.
                lignes.Add("[" & section & "]")
                lignes.Add(cle & "=" & valeur)
            End If
            IO.File.WriteAllLines(fileName, lignes.ToArray())
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
