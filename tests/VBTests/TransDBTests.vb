Imports System.Data.SQLite
Imports TransDB

Public Class TransDBTests

    ' une base SQLite de départ : ELEMENTS (clé, texte court, texte long, date) et PARAMS
    Private Shared Function NewSource(ByVal d As String) As String
        ' The single inserted row receives NUM 1 from the INTEGER PRIMARY KEY, which later asserts
        ' query.
        Dim f As String = Path.Combine(d, "src.db")
        Using c As New SQLiteConnection("Data Source=" & f)
            c.Open()
            Using cmd As SQLiteCommand = c.CreateCommand()
                cmd.CommandText = "CREATE TABLE ELEMENTS(NUM INTEGER PRIMARY KEY, CODE VARCHAR(255) NOT NULL, OBSA VARCHAR(4000), DATE DATETIME);" &
                    "CREATE TABLE PARAMS(PARAM VARCHAR(255), VALEUR VARCHAR(4000)); INSERT INTO ELEMENTS(CODE) VALUES ('A1')"
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return f
    End Function

    Private Shared Function TempDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact>
    Public Sub SqliteToolsReadsTablesColumnsAndStructure()
        Dim t As New SqliteTools(NewSource(TempDir()))
        Dim noms As New List(Of String)
        ' Table order is not fixed, so the names are sorted before comparing.
        For Each r As DataRow In t.GetTables().Rows : noms.Add(r("TABLE_NAME")) : Next
        noms.Sort()
        Assert.Equal({"ELEMENTS", "PARAMS"}, noms)
        Assert.Equal(4, t.GetTableColumns("ELEMENTS").Rows.Count)
        Dim s As DBTableStructure = t.GetTableStructure("ELEMENTS")
        Assert.Equal(4, s.Columns.Count)
        ' Columns are keyed by position as text. Each entry reads name, size, type letter, NULL
        ' when nullable, and PRIMARY: CODE is NOT NULL, so its fourth field is empty.
        Assert.Equal("NUM,8,I,,PRIMARY", s.Columns("0"))
        Assert.Equal("CODE,255,S,,", s.Columns("1"))
        Assert.Equal("OBSA,4000,M,NULL,", s.Columns("2"))
        Assert.Equal("DATE,8,D,NULL,", s.Columns("3"))
        ' SqliteTools leaves its connection open, so the test closes it.
        t.cnx.Close()
    End Sub

    <Fact>
    Public Sub TransCloneDBCreatesTheSQLiteSideOfAMissingAccessFile()
        Dim d As String = TempDir()
        Dim c As New TransCloneDB()
        ' Open reports False for the missing Access file, yet it still creates and opens the
        ' SQLite side and leaves cMDB without a connection.
        Assert.False(c.Open(Path.Combine(d, "absent.mdb"), Path.Combine(d, "new.db")))
        Assert.True(File.Exists(Path.Combine(d, "new.db")))
        Assert.Equal(ConnectionState.Open, c.cDB.cnx.State)
        Assert.Null(c.cMDB.cnx)
        c.cDB.cnx.Close()
    End Sub

    ' PocketTrans.exe src.db dst.mdb lit la source SQLite, recrée le fichier Access (ADOX) puis
    ' s'arrête sur OleDb, absent sous Mono, avec son propre message : le processus attend sur ce message.
    <Fact>
    Public Sub PocketTransReachesTheAccessStep()
        Dim d As String = TempDir()
        Dim src As String = NewSource(d)
        Dim dst As String = Path.Combine(d, "dst.mdb")
        ' The six-byte content makes a later zero length show that the program recreated the file.
        File.WriteAllText(dst, "ancien")
        Dim psi As New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(GetType(TransDBTests).Assembly.Location), "PocketTrans.exe") & """ """ & src & """ """ & dst & """")
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim p As Diagnostics.Process = Diagnostics.Process.Start(psi)
        Try
            Dim fin As Date = Now.AddSeconds(30)
            ' The loop stops when dst is empty, the process ends, or 30 s pass.
            While Not (File.Exists(dst) AndAlso New FileInfo(dst).Length = 0) AndAlso Not p.HasExited AndAlso Now < fin
                Threading.Thread.Sleep(200)
            End While
            Assert.Equal(0L, New FileInfo(dst).Length)
            Threading.Thread.Sleep(1000)
            ' One second later the process must still be alive, held by its message. Finally then
            ' kills it.
            Assert.False(p.HasExited)
        Finally
            If Not p.HasExited Then p.Kill()
            p.WaitForExit(5000)
        End Try
    End Sub

    ' DBtoMDBODBC écrit par ODBC : la destination est ici une base SQLite (pilote SQLite3 de unixODBC) dont
    ' ELEMENTS existe déjà, comme un fichier Access gardé. Une table inconnue n'est pas copiée ; une copie
    ' dans une base qu'un autre tient verrouillée échoue et le dit.
    <Fact>
    Public Sub DBtoMDBODBCCopiesElementsAndReportsAFailedUpdate()
        Dim d As String = TempDir()
        Dim t As New PelvaDorTrans(NewSource(d), Path.Combine(d, "dst.db"))
        ' The ODBC side opens the destination through the SQLite3 driver, while the plain
        ' connection works on the source.
        Using s As New SQLiteConnection("Data Source=" & t.sDBName), c As New Odbc.OdbcConnection("Driver=SQLite3;Timeout=100;Database=" & t.dDBName)
            s.Open() : c.Open()
            ' AUTRE exists only in the source and must not be copied.
            Call New SQLiteCommand("CREATE TABLE AUTRE(X VARCHAR(255))", s).ExecuteNonQuery()
            Call New Odbc.OdbcCommand("CREATE TABLE ELEMENTS(NUM INTEGER PRIMARY KEY, CODE VARCHAR(255), OBSA VARCHAR(4000), DATE DATETIME)", c).ExecuteNonQuery()
            ' Nothing means the copy succeeded, and the row 'A1' is then found at NUM 1 in the
            ' destination.
            Assert.Null(t.DBtoMDBODBC(s, c))
            Assert.Equal("A1", New Odbc.OdbcCommand("SELECT CODE FROM ELEMENTS WHERE NUM = 1", c).ExecuteScalar())
            Call New SQLiteCommand("DELETE FROM ELEMENTS; INSERT INTO PARAMS VALUES ('GENERAL', 'RPNNSNNN')", s).ExecuteNonQuery()
            Using l As New SQLiteConnection("Data Source=" & t.dDBName)
                ' BEGIN IMMEDIATE takes the write lock on the destination, so this copy fails and
                ' returns a message. Disposing l releases the lock.
                l.Open() : Call New SQLiteCommand("BEGIN IMMEDIATE", l).ExecuteNonQuery()
                Assert.NotNull(t.DBtoMDBODBC(s, c))
            End Using
        End Using
    End Sub
End Class
