Imports System.Data.SQLite
Imports System.IO

Public Class DbToXml
    Public Const cnxSqlite As String = "Data Source=[DBNAME];Version=3;Compress=True;UTF8Encoding=True;New=False;"
    Public Const cnxAccess As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=[DBNAME];"

    ''' <summary>
    ''' Loads every user table of the SQLite file into one DataSet named "_" plus the file name
    ''' without extension, then writes it to xFileName as XML. It returns 0 on success and 1 after
    ''' printing any exception.
    ''' </summary>
    Public Shared Function genFile(ByVal dbFileName As String, ByVal xFileName As String) As Integer
        ' The fourth restriction is the table type, so GetSchema lists plain tables only.
        Dim fields() As String = New String() {Nothing, Nothing, Nothing, "Table"}
        Dim cmd As String = Nothing
        Dim da As SQLiteDataAdapter
        Dim ds As DataSet
        Dim dsDbs As DataTable = Nothing

        Dim con As SQLiteConnection = New SQLiteConnection(cnxSqlite.Replace("[DBNAME]", dbFileName))

        Dim table As String = "tournee"

        Try
            ds = New DataSet("_" + Path.GetFileNameWithoutExtension(dbFileName))
            con.Open()

            dsDbs = con.GetSchema("Tables", fields)

            Dim i As Integer
            For i = 0 To dsDbs.Rows.Count - 1
                table = CType(dsDbs.Rows(i)("TABLE_NAME"), String)
                Console.Write(table)
                ' The name is wrapped in double quotes with embedded quotes doubled, so names
                ' holding spaces or quotes still form a valid identifier.
                cmd = "select * from """ + table.Replace("""", """""") + """"
                da = New SQLiteDataAdapter(cmd, con)
                ' Each table fills under its own name and so becomes its own element set in the
                ' XML.
                da.Fill(ds, table)
                da.Dispose()
                Console.WriteLine(" ok")
            Next

            con.Close()
            con = Nothing
            da = Nothing
            ds.WriteXml(xFileName)
            ds.Clear()
            ds.Dispose()
            ds = Nothing
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
            Return 1
        Finally
            ' After success con is already Nothing, so this close runs only when an exception left
            ' it set.
            If Not con Is Nothing Then
                con.Close()
            End If
        End Try
        Return 0

    End Function
End Class
