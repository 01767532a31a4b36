' Describes table columns and opens the pair of databases used for a copy between SQLite and
' Access. DBTableStructure stores each column as one comma-joined text entry keyed by its
' position. TransCloneDB.Open uses the first file's extension to decide which side already exists.
Imports System.Data.SQLite
Public Class DBTableStructure
    Public Const VarcharToStringLimit = 255
    Public TBName As String
    Public Columns As Collection 'A:Column definition | B:Column position
    Public Sub New(ByVal n As String)
        TBName = n
        Columns = New Collection
    End Sub
    'Nom de la colonne | position d'apparition de la colonne dans la table | type de la colonne (I, S, M, D) | Size | Nullable? | PrimaryKey?
    Public Sub addColumn(ByVal nom As String, ByVal pos As Integer, ByVal dType As String, _
                                            Optional ByVal size As Integer = 0, Optional ByVal nullable As Boolean = True, Optional ByVal PrimaryKey As Boolean = False)

        Dim sNull As String
        Dim sPrimaryKey As String
        Dim n As String = nom
        If nullable Then sNull = "NULL" Else sNull = ""
        If PrimaryKey Then sPrimaryKey = "PRIMARY" Else sPrimaryKey = ""
        Dim s As String = size
        Dim dt As String = dType
        Select Case dType
            Case "VARCHAR"
                ' Example: VARCHAR of size 100 becomes S and size 300 becomes M; types other than
                ' VARCHAR, INTEGER and DATETIME keep their own name.
                If size <= VarcharToStringLimit Then dt = "S" Else dt = "M"
            Case "INTEGER" : dt = "I"
            Case "DATETIME" : dt = "D"
        End Select
        ' Example: Id, size 0, INTEGER, not nullable, primary key gives "Id,0,I,,PRIMARY".
        n = nom & "," & s & "," & dt & "," & sNull & "," & sPrimaryKey
        ' Keys are positions, so adding a second column with the same position throws.
        Columns.Add(n, pos.ToString)
    End Sub
End Class

Public Class TransCloneDB
    Public cDB As SqliteTools
    Public cMDB As AccessTools
    Private tbName() As String
    Public Sub New()
        cDB = Nothing
        cMDB = Nothing
    End Sub
    Public Function Open(ByVal fs As String, ByVal fd As String) As Boolean
        ' A .db source is opened as existing SQLite and fd goes to AccessTools; otherwise fs goes
        ' to AccessTools and fd becomes a new SQLite database.
        If fs.Substring(fs.LastIndexOf(".")).ToLower = ".db" Then
            cDB = New SqliteTools(fs, False)
            cMDB = New AccessTools(fd, True)
        Else
            cDB = New SqliteTools(fd, True)
            cMDB = New AccessTools(fs, False)
        End If
        ' True only when both sides hold a connection.
        Return cDB.cnx IsNot Nothing AndAlso cMDB.cnx IsNot Nothing
    End Function
End Class
