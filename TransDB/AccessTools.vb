' Opens or creates a Jet database file through OLE DB and reads its schema. Every query method
' uses cnx, which only the constructors set.
Imports System.Data.OleDb

Public Class AccessTools

    Public Const adoCnxString As String = "Driver={Microsoft Access Driver (*.mdb)};DBQ=[DBNAME]"
    Public Const oledbCnxString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=[DBNAME]"
    ''' <summary>
    ''' Stays Nothing for the parameterless constructor, or for a missing file when creer is False.
    ''' </summary>
    Public cnx As OleDbConnection

    Public Sub New()
        Me.cnx = Nothing
    End Sub

    Public Sub New(ByVal dbName As String, Optional ByVal creer As Boolean = False)
        If System.IO.File.Exists(dbName) = False Then
            If creer = False Then
                Me.cnx = Nothing
            Else
                Dim strCnx As String = oledbCnxString.Replace("[DBNAME]", dbName)
                Dim cat As New ADOX.Catalog
                ' Creates the empty file before the connection below opens it.
                cat.Create(strCnx)
                cat = Nothing
                strCnx = oledbCnxString.Replace("[DBNAME]", dbName)
                Me.cnx = New OleDbConnection(strCnx)
                Me.cnx.Open()
            End If
        Else
            Dim strCnx As String = oledbCnxString.Replace("[DBNAME]", dbName)
            Me.cnx = New OleDbConnection(strCnx)
            Me.cnx.Open()
        End If
    End Sub

    Public Function GetTables() As DataTable
        Dim restrictions() As String = New String(3) {}
        ' Index 3 is the table type, limiting the results to user tables.
        restrictions(3) = "Table"
        Return Me.cnx.GetSchema("Tables", restrictions)
    End Function

    Public Function GetTableColumns(ByVal TBName As String) As DataTable
        Dim restrictions() As String = New String(3) {}
        ' Index 2 filters the columns to the named table.
        restrictions(2) = TBName
        Return Me.cnx.GetSchema("Columns", restrictions)
    End Function

    Public Function GetTableColumns2(ByVal TBName As String) As DataTable
        Dim tb As New DataTable
        ' Brackets are stripped and then added back, so "[T]" and "T" both work; TOP 1 fetches at
        ' most one row, mainly for its columns.
        Dim da As New OleDbDataAdapter("SELECT TOP 1 * FROM [" & Replace(Replace(TBName, "[", ""), "]", "") & "]", Me.cnx)
        da.Fill(tb)
        Return tb
    End Function


End Class
