' Wraps one SQLite connection and reads schema data from it. The constructor fills the connection
' string template and opens it, or leaves cnx as Nothing when the file is absent and creation was
' not asked for, so the query methods need an opened instance. GetTableStructure turns the column
' schema rows into a DBTableStructure.
Imports System.Data
Imports System.Data.SQLite
Public Class SqliteTools
    ''' <summary>
    ''' [DBNAME] and [CREER] are placeholders that the constructor replaces; New=True lets SQLite
    ''' create the file.
    ''' </summary>
    Public Const cnxString As String = "Data Source=[DBNAME];Version=3;Compress=True;UTF8Encoding=True;New=[CREER];"
    Public cnx As SQLiteConnection
    Public Sub New()
        cnx = Nothing
    End Sub
    Public Sub New(ByVal dbName As String, Optional ByVal creer As Boolean = False)
        ' When creer is set, the file's existence is not checked.
        If Not IO.File.Exists(dbName) And Not creer Then
            cnx = Nothing
        Else
            Dim s As String = cnxString
            If creer Then s = s.Replace("[CREER]", "True") Else s = s.Replace("[CREER]", "False")
            cnx = New SQLiteConnection(s.Replace("[DBNAME]", dbName))
            cnx.Open()
        End If
    End Sub
    Public Function GetTables() As DataTable
        Return cnx.GetSchema("Tables", New String() {Nothing, Nothing, Nothing, "Table"})
    End Function
    ''' <summary>
    ''' Retourne les noms des colonnes d'une table donnée
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTableColumns(ByVal TBName As String) As DataTable
        Return cnx.GetSchema("Columns", New String() {Nothing, Nothing, TBName, Nothing})
    End Function
    Public Function GetTableColumns2(ByVal TBName As String) As DataTable
        Dim dt As New DataTable
        ' Embedded double quotes are doubled so the name can be quoted, and LIMIT 1 keeps the fill
        ' to at most one row.
        Dim da As New SQLiteDataAdapter("SELECT * FROM """ & Replace(TBName, """", """""") & """ LIMIT 1", cnx)
        da.Fill(dt)
        Return dt
    End Function

    Public Function GetTableStructure(ByVal TBName As String) As DBTableStructure
        Dim res As DBTableStructure
        Dim dt As DataTable = GetTableColumns(TBName)
        Dim tbs As New DBTableStructure(TBName)
        If dt IsNot Nothing Then
            For i As Integer = 0 To dt.Rows.Count - 1
                ' Each schema row becomes one column; the length goes through Val, so a
                ' non-numeric value gives 0.
                tbs.addColumn(dt.Rows(i).Item("COLUMN_NAME"), dt.Rows(i).Item("ORDINAL_POSITION"), UCase(dt.Rows(i).Item("DATA_TYPE")), Val(dt.Rows(i).Item("CHARACTER_MAXIMUM_LENGTH").ToString), dt.Rows(i).Item("IS_NULLABLE"), dt.Rows(i).Item("PRIMARY_KEY"))
            Next
            res = tbs
        End If
        Return res
    End Function
End Class
