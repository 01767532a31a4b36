Imports System.Data.SQLite
Imports System.Xml
Imports VBNorvato

Public Class VBNorvatoTests

    ''' <summary>
    ''' Each call makes a new empty folder under the system temp directory, named by a GUID in "N"
    ''' format (32 hex digits, no hyphens), so tests never share files; the tests never delete these
    ''' folders.
    ''' </summary>
    Private Shared Function TempDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ' un dossier local écrit en chemin réseau Windows ("\\tmp\xxx") : MONO_IOMAP le ramène à /tmp/xxx
    Private Shared Function WinPath(ByVal d As String) As String
        ' Example: "/tmp/abc" becomes "\\tmp\abc", a UNC-style path that only resolves locally
        ' through the MONO_IOMAP mapping described above.
        Return "\" & d.Replace("/", "\")
    End Function

    <Fact>
    Public Sub AppToolsNamesTheFilesAfterTheProgram()
        Dim app As New AppTools()
        ' The expected names come from the running executable (argument 0 without extension), not
        ' from the library, so the assertions hold under whatever test runner starts the process.
        Dim exe As String = Path.GetFileNameWithoutExtension(Environment.GetCommandLineArgs()(0))
        Assert.Equal(exe & ".ini", app.appINIFile)
        Assert.Equal("err" & exe & ".xml", app.appXErrFile)
        ' appDir is joined to the file name with no separator, so it must already end with one.
        Assert.True(File.Exists(app.appDir & "VBNorvato.dll"))
    End Sub

    <Fact>
    Public Sub UnicNameEncodesTheDate()
        ' The two calls use the same date; only the True flag changes the result, in the last
        ' characters.
        Assert.Equal("WBZMS3", Unic.GetUnicName6("2024-01-02 03:04:05"))
        Assert.Equal("WBZG83", Unic.GetUnicName6("2024-01-02 03:04:05", True))
    End Sub

    <Fact>
    Public Sub CaraStringToolsChecksCharacters()
        Dim t As New CaraStringTools()
        ' The tests only show that a hyphen fails the alphanumeric check and a digit fails the
        ' alphabet-only check; isInSequence finds a regex match anywhere in the text, since "x42"
        ' passes with "\d+".
        Assert.True(t.isAlpaNumeric("Ab12"))
        Assert.False(t.isAlpaNumeric("A-1"))
        Assert.False(t.isAlpabetOnly("Ab1"))
        Assert.True(t.isInSequence("x42", "\d+"))
    End Sub

    <Fact>
    Public Sub CaraStreamSavesIntoANewFolderAndKeepsAnExistingFile()
        Dim f As String = TempDir() & "\sous\f.bin"
        ' The "sous" folder does not exist yet, so savefile must create the missing directory
        ' before writing the 3000 bytes.
        Assert.True(CaraStream.savefile(New MemoryStream(New Byte(2999) {}), f))
        Assert.Equal(3000L, New FileInfo(f).Length)
        ' With the third argument False an existing target is not overwritten: the call returns
        ' False and the length stays 3000.
        Assert.False(CaraStream.savefile(New MemoryStream(New Byte() {1}), f, False))
        Assert.Equal(3000L, New FileInfo(f).Length)
        ' une copie qui échoue (flux fermé) laisse l'ancien fichier
        Dim ferme As New MemoryStream(New Byte() {1})
        ferme.Close()
        ' Reading a closed MemoryStream fails, and the file must still hold its previous 3000
        ' bytes, so savefile must not truncate the target before the copy succeeds.
        Assert.False(CaraStream.savefile(ferme, f))
        Assert.Equal(3000L, New FileInfo(f).Length)
        ' un nom sans dossier s'écrit dans le dossier courant
        Dim cwd As String = Environment.CurrentDirectory
        ' The working directory is process-wide, so it is restored in Finally even if an assertion
        ' fails.
        Environment.CurrentDirectory = TempDir()
        Try
            Assert.True(CaraStream.savefile(New MemoryStream(New Byte() {1, 2}), "g.bin"))
            Assert.Equal(2L, New FileInfo("g.bin").Length)
        Finally
            Environment.CurrentDirectory = cwd
        End Try
    End Sub

    ''' <summary>
    ''' Opening the connection creates the SQLite file. The statements then run in the given order
    ''' on one connection, and the path is returned so a call can be used inline.
    ''' </summary>
    Private Shared Function NewDb(ByVal f As String, ByVal ParamArray sql() As String) As String
        Using c As New SQLiteConnection("Data Source=" & f)
            c.Open()
            For Each s As String In sql
                Using cmd As New SQLiteCommand(s, c)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Return f
    End Function

    <Fact>
    Public Sub DbToXmlWritesEveryTable()
        Dim d As String = TempDir()
        Dim db As String = NewDb(Path.Combine(d, "r.db"), "CREATE TABLE ELEMENTS (CODE TEXT)", "INSERT INTO ELEMENTS VALUES ('C1')", "CREATE TABLE USERS (LOGIN TEXT)")
        ' genFile returns 0 on success. The resulting XML has root "_r", an element per table and
        ' each column as a child element, as the XPath "/_r/ELEMENTS/CODE" shows.
        Assert.Equal(0, DbToXml.genFile(db, Path.Combine(d, "r.xml")))
        Dim x As New XmlDocument()
        x.Load(Path.Combine(d, "r.xml"))
        Assert.Equal("C1", x.SelectSingleNode("/_r/ELEMENTS/CODE").InnerText)
    End Sub

    <Fact>
    Public Sub CaraTreeNodeNumbersAndCountsTheTree()
        ' Only a root built with True can take children; a node from the parameterless constructor
        ' returns Nothing from addChildNodes, as the last checks show.
        Dim root As New CARATreeNode(True)
        Dim a As CARATreeNode = root.addChildNodes("a", Nothing)
        root.addChildNodes("b", Nothing)
        Dim a1 As CARATreeNode = a.addChildNodes("a1", 7)
        ' IDs are handed out in creation order across the whole tree: a=1, b=2, a1=3, whatever the
        ' depth.
        Assert.Equal("3", a1.ID)
        Assert.Equal(a.ID, a1.ParentID)
        ' False counts only the direct children (a, b = 2); True counts all descendants (a, b, a1
        ' = 3).
        Assert.Equal(2, root.GetNodeCount(False))
        Assert.Equal(3, root.GetNodeCount(True))
        ' index() is zero-based within the parent's Nodes: b is the second child, so 1.
        Assert.Equal(1, CType(root.Nodes(1), CARATreeNode).index())
        Assert.Null(New CARATreeNode().addChildNodes("x", Nothing))
        root.Unload()
        Assert.Equal(0, root.GetNodeCount(True))
    End Sub

    <Fact>
    Public Sub ConvertisseurConvertsUnits()
        Dim c As New Convertisseur()
        ' 2 l = 200 cl and 3 km = 3000 m; the temperature checks compare to 6 decimal places.
        Assert.Equal(200.0, c.VOL(2, Convertisseur.volume.l, Convertisseur.volume.cl))
        Assert.Equal(3000.0, c.Metre(3, Convertisseur.longueur.km, Convertisseur.longueur.m))
        Assert.Equal(212.0, c.DegreeTemperature(100, Convertisseur.Temperature.Celcius, Convertisseur.Temperature.Farenheit), 6)
        Assert.Equal(100.0, c.DegreeTemperature(212, Convertisseur.Temperature.Farenheit, Convertisseur.Temperature.Celcius), 6)
        ' 273.16 K is expected to give exactly 0 °C, so the Kelvin conversion works with an offset
        ' of 273.16 rather than 273.15.
        Assert.Equal(0.0, c.DegreeTemperature(273.16, Convertisseur.Temperature.Kelvin, Convertisseur.Temperature.Celcius), 6)
    End Sub

    ' La clé et l'IV par défaut sont des emplacements vides dans la source : sans eux le chiffrement
    ' ne peut pas tourner ; seuls les chemins sans clé sont vérifiables.
    <Fact>
    Public Sub CryptoRejectsEmptyInputAndNeedsItsKey()
        ' Encrypting an empty string throws ArgumentNullException, while decrypting one returns ""
        ' without touching the cipher.
        Assert.Throws(Of ArgumentNullException)(Function() Crypto.rijn_crypt(""))
        Assert.Equal("", Crypto.rijn_decrypt(""))
        Assert.Throws(Of FormatException)(Function() Crypto.rijn_crypt("abc"))
    End Sub

    <Fact>
    Public Sub ToolsWritesBasesAndUkTimes()
        ' The default base is 36: 40 = 1×36+4 gives "14", 1300 = 1×36²+0×36+4 gives "104", and 35
        ' is the last digit "Z".
        Assert.Equal("14", HexAlpha(40))
        Assert.Equal("104", HexAlpha(1300))
        Assert.Equal("Z", HexAlpha(35))
        Assert.Equal("FF", HexAlpha(255, 16))
        ' With 1 as second argument the result is 10 written in binary.
        Assert.Equal("1010", HexAlpha(10, 1))
        ' The output is month-first with a 12-hour clock and AM/PM, so 13:05 becomes "01:05:00 PM"
        ' and 9:00 keeps a leading zero.
        Assert.Equal("12/25/2024 01:05:00 PM", FormatToUK(New DateTime(2024, 12, 25, 13, 5, 0)))
        Assert.Equal("12/25/2024 09:00:00 AM", FormatToUK(New DateTime(2024, 12, 25, 9, 0, 0)))
        ' Only the character set of the result is checked (uppercase hex digits), not its length;
        ' an empty input gives "".
        Assert.Matches("^[0-9A-F]*$", StrAleatoire("ABCDEFGHIJKLMN"))
        Assert.Equal("", StrAleatoire(""))
    End Sub

    <Fact>
    Public Sub CaraDateConvertsBetweenFrenchAndUkOrder()
        Dim c As New CaraDate()
        Assert.Equal("12/25/2024 13:05:00", c.DATE_FRToUK("25/12/2024 13:05"))
        ' DATE_FRToUK2 accepts a two-digit year (24 becomes 2024), and both variants add the
        ' missing seconds.
        Assert.Equal("12/25/2024 13:05:00", c.DATE_FRToUK2("25/12/24 13:05"))
        Assert.Equal("25/12/2024 13:05:00", c.DATE_UKToFR("12/25/2024 13:05:00"))
        Assert.Equal("25/12/2024 15:30:00", c.DATE_UKToFR2("12/25/2024 3:30 PM"))
        ' Every part is zero-padded to two digits and the year 85 grows to 1985; without a time
        ' part the result is Nothing.
        Assert.Equal(New String() {"05", "03", "1985", "07", "08", "00"}, c.DATE_FRToArray("5/3/85 7:8"))
        Assert.Null(c.DATE_FRToArray("5/3/85"))
        ' MakeDBDateString gives the same month-first 24-hour text as DATE_FRToUK.
        Assert.Equal("12/25/2024 13:05:00", c.MakeDBDateString(New DateTime(2024, 12, 25, 13, 5, 0)))
        Assert.Equal("25/12/2024 13:05:00", c.DATE_SYSToFR(New DateTime(2024, 12, 25, 13, 5, 0)))
    End Sub

    ' CaraDate lit l'ordre du système dans la culture courante : jour d'abord (fr-FR), mois d'abord (en-US)
    <Fact>
    Public Sub CaraDateKeepsDayMonthAndHourOnBothSystemOrders()
        ' The culture is saved first and restored in Finally, because it is per-thread state that
        ' later tests on the same thread would inherit.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("fr-FR")
            Dim fr As New CaraDate()
            Assert.Equal("25/12/2024 15:30:00", fr.DATE_UKToFR("12/25/2024 3:30:00 PM"))
            Assert.Equal("25/12/2024 15:30:00", fr.DATE_UKToFR2("12/25/2024 3:30 PM"))
            ' Noon stays 12 and 12:00 AM becomes 00, and a 24-hour input without AM/PM is kept
            ' unchanged.
            Assert.Equal("25/12/2024 12:00:00", fr.DATE_UKToFR2("12/25/2024 12:00 PM"))
            Assert.Equal("25/12/2024 00:00:00", fr.DATE_UKToFR2("12/25/2024 12:00 AM"))
            Assert.Equal("25/12/2024 13:05:00", fr.DATE_UKToFR2("12/25/2024 13:05:00"))
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Dim uk As New CaraDate()
            Assert.Equal("12/25/2024 00:00:00", uk.DATE_FRToUK2("25/12/24 00:00"))
            Assert.Equal("12/25/2024 12:00:00", uk.DATE_FRToUK2("25/12/24 12:00"))
            ' Under en-US, "13/05/2024" is read as month 13, which is invalid; MakeFRToDate then
            ' returns Date.MinValue rather than throwing.
            Assert.Equal(Date.MinValue, uk.MakeFRToDate("13/05/2024 10:00"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ' le fichier de config de PelvaDor : sections créées (MDCD, MD sans attribut), relues après up()
    <Fact>
    Public Sub XmlInfoBuildsSavesAndReadsAConfigFile()
        Dim f As String = Path.Combine(TempDir(), "c.ini")
        File.WriteAllText(f, "<?xml version=""1.0""?><root><general><dirDB relatif=""1"">db\</dirDB></general></root>")
        Dim x As New XmlInfo()
        Assert.True(x.OpenFile(f))
        Assert.True(x.CD("general"))
        Assert.True(x.CD("dirDB"))
        Assert.Equal("1", x.Attribute("relatif"))
        ' up() returns to the parent ("general"), so MD adds "passwords" as a sibling of dirDB. MD
        ' does not move into the new node, hence the explicit CD just after.
        x.up()
        x.MD("passwords", "", "", "")
        Assert.True(x.CD("passwords"))
        x.MD("gestionbases", "mobile")
        x.up()
        ' Two up() calls climb from "passwords" back to the root, so "option" is made directly
        ' under it. MDCD, unlike MD, creates the node and enters it.
        x.up()
        Assert.True(x.MDCD("option"))
        x.MD("synchro", "0", "n", "1")
        ' Assigning Value creates the "superviseur" child under the current node "option".
        x.Value("superviseur") = "1"
        Assert.True(x.saveXInfo())
        Dim y As New XmlInfo()
        Assert.True(y.OpenFile(f))
        ' "gestionbases" and "dirDB" sit two levels below the root, yet Value finds them from a
        ' freshly opened file, so the name lookup reaches below the current node.
        Assert.Equal("mobile", y.Value("gestionbases"))
        Assert.Equal("db\", y.Value("dirDB"))
        Assert.True(y.CD("option"))
        Assert.Equal("1", y.Value("superviseur"))
        Assert.True(y.CD("synchro"))
        Assert.Equal("1", y.Attribute("n"))
        Assert.False(y.CD("absent"))
        Dim doc As New XmlDocument()
        doc.Load(f)
        ' MD with an empty attribute name must not write any attribute, which the raw XmlDocument
        ' check confirms.
        Assert.Equal(0, doc.SelectSingleNode("/root/general/passwords").Attributes.Count)
    End Sub

    <Fact>
    Public Sub XmlInfoWalksChildrenAndSkipsNodesWithoutAttributes()
        Dim x As New XmlInfo()
        Assert.True(x.MD("a", "1", "name", "k"))
        x.MD("b", "2")
        ' CDNextChild steps through the root's children by index: 0 (a), 1 (b), then -1 once past
        ' the last one, and the next call starts over at 0.
        Assert.Equal(0, x.CDNextChild())
        Assert.Equal(1, x.CDNextChild())
        Assert.Equal(-1, x.CDNextChild())
        Assert.Equal(0, x.CDNextChild())
        ' After wrapping back to "a", Value("") reads the current node's own text, "1".
        Assert.Equal("1", x.Value(""))
        Dim y As New XmlInfo("<r>texte<a name=""k"">1</a></r>")
        ' The leading text node "texte" has no attributes; FindTagWith must step past it to reach
        ' the element with name="k".
        Assert.True(y.FindTagWith("name", "k"))
        y.CD("\")
        y.up()
        ' CD("\") returns to the root, and up() at the root leaves the position at the root
        ' element <r>, whose missing "name" attribute reads as "".
        Assert.Equal("", y.Attribute("name"))
    End Sub

    <Fact>
    Public Sub ExtraInfoStoresKeywords()
        Dim e As New ExtraInfo()
        e.Value("path") = "C:\db"
        e.Value("FILENAME") = "r.db"
        e.Value("path") = "D:\x"
        ' A new key is stored upper-cased and an existing key is updated in place, so PATH keeps
        ' its first position; pairs are joined as KEY=value with "|".
        Assert.Equal("PATH=D:\x|FILENAME=r.db", e.Total)
        ' Lookups ignore case, and a missing key gives "" rather than Nothing.
        Assert.Equal("r.db", e("filename"))
        Assert.Equal("", e("absent"))
        Dim lu As New ExtraInfo()
        lu.Total = "path=C:\db|NOM=x"
        lu.Value("PATH") = "D:\y"
        ' A key loaded through Total keeps its original case ("path") even when set through
        ' "PATH".
        Assert.Equal("path=D:\y|NOM=x", lu.Total)
        e.ID = "FILENAME"
        e.IDSecondaire = "PATH"
        ' ToString shows the ID's value, two spaces, then the secondary value in parentheses.
        Assert.Equal("r.db  (D:\x)", e.ToString())
    End Sub

    <Fact>
    Public Sub UserDroitsGrantsAndRemovesRights()
        ' 5 is binary 101: rights 0 and 2 are set, right 1 is not.
        Dim u As New UserDroits(5)
        Assert.True(u.TesteDroit(0))
        Assert.False(u.TesteDroit(1))
        Assert.True(u.TesteDroit(2))
        u.DonneDroit(1)
        u.RetireDroit(0)
        ' After granting 1 and removing 0 only rights 1 and 2 remain, and the string lists right 0
        ' first, hence "011".
        Assert.Equal("011", u.ToString().Substring(0, 3))
        ' Built from "1023" with length 2, the string is expected to be "10", its first two
        ' characters.
        Assert.Equal("10", New UserDroits("1023", 2).ToString())
        ' A right index far beyond the stored string reads as not granted instead of throwing.
        Assert.False(New UserDroits("1").TesteDroit(300))
    End Sub

    <Fact>
    Public Sub IOMethodesCreatesAndCopiesWindowsPaths()
        Dim d As String = WinPath(TempDir())
        Dim io As New IOMethodes()
        ' DIR_Create builds every missing level at once and refuses a relative path, as the final
        ' check shows.
        Assert.True(io.DIR_Create(d & "\src\sub"))
        File.WriteAllText(d & "\src\a.txt", "a")
        File.WriteAllText(d & "\src\sub\b.txt", "b")
        ' The source here ends with "\" and the later copies pass it without one; both forms must
        ' copy the whole tree.
        Assert.True(io.Dir_Copy(d & "\src\", d & "\dst"))
        Assert.Equal("a", File.ReadAllText(d & "\dst\a.txt"))
        Assert.Equal("b", File.ReadAllText(d & "\dst\sub\b.txt"))
        Assert.False(io.DIR_Create("relatif\x"))
        ' un sous-dossier en lecture seule est copié aussi
        io.DIR_Create(d & "\src\ro")
        File.WriteAllText(d & "\src\ro\c.txt", "c")
        ' The read-only attribute is set after c.txt is written, so the copy must still read from
        ' and recreate a read-only folder.
        File.SetAttributes(d & "\src\ro", FileAttributes.Directory Or FileAttributes.ReadOnly)
        Assert.True(io.Dir_Copy(d & "\src", d & "\dst2"))
        Assert.Equal("c", File.ReadAllText(d & "\dst2\ro\c.txt"))
        ' l'échec d'un sous-dossier (un fichier porte son nom dans la destination) est rendu
        io.DIR_Create(d & "\dst3")
        File.WriteAllText(d & "\dst3\sub", "")
        ' A plain file named "sub" blocks creation of that subfolder in the destination, and
        ' Dir_Copy reports the failure as False.
        Assert.False(io.Dir_Copy(d & "\src", d & "\dst3"))
    End Sub

    ' le Pocket PC est le dossier POCKETPC_DEVICE
    <Fact>
    Public Sub PPCTransfertCopiesAReadOnlySubfolderToTheDevice()
        Dim dev As String = TempDir()
        Dim src As String = WinPath(TempDir())
        Directory.CreateDirectory(src & "\sub")
        File.WriteAllText(src & "\sub\a.txt", "a")
        File.SetAttributes(src & "\sub", FileAttributes.Directory Or FileAttributes.ReadOnly)
        ' The device root comes from the POCKETPC_DEVICE variable, so it must be set before
        ' connect(); the variable is cleared in Finally.
        Environment.SetEnvironmentVariable("POCKETPC_DEVICE", dev)
        Try
            Dim p As New PPCTransfert()
            Assert.True(p.connect())
            ' The device path "\docs" resolves under the device folder, and the read-only "sub" is
            ' copied with its contents.
            Assert.True(p.PCtoPPC_CopyFolder(src & "\", "\docs"))
            Assert.Equal("a", File.ReadAllText(Path.Combine(dev, "docs", "sub", "a.txt")))
        Finally
            Environment.SetEnvironmentVariable("POCKETPC_DEVICE", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub XFileErrorReadsTheErrorFile()
        Dim f As String = Path.Combine(TempDir(), "err.xml")
        Dim x As New XFileError(f)
        ' Opening an error file that does not exist yet still succeeds, and reading it gives "".
        Assert.True(x.OpenErrFile(f))
        Assert.Equal("", x.ReadError())
        File.WriteAllText(f, "<root><number>12</number><description>base absente</description></root>")
        Assert.True(x.OpenErrFile(f))
        ' ReadError joins number and description with " - ".
        Assert.Equal("12 - base absente", x.ReadError())
    End Sub

    <Fact>
    Public Sub DbLogWritesReadsAndDeletesLogs()
        Dim f As String = Path.Combine(TempDir(), "logs.db")
        Dim l As New DbLog(f)
        Assert.True(l.dblog_Open())
        ' The code contains an apostrophe, so the write must survive a quote inside the value.
        Assert.True(l.dblog_write("r1", "FAM", "C'1", action:="FINTRAVAIL", userName:="u"))
        Assert.True(l.dblog_SysWrite("CONNEXION", "1"))
        Threading.Thread.Sleep(1100) ' dblog_read ne prend que les lignes des secondes passées
        ' "CONNEX" finds the "CONNEXION" entry, so the action name is matched by prefix.
        Dim r As SQLiteDataReader = l.dblog_SysReadLastAction("CONNEX")
        Assert.True(r.Read())
        Assert.Equal("1", CStr(r("VALEUR")))
        r = l.dblog_read()
        Assert.True(r.Read())
        Assert.Equal("C'1", CStr(r("CODE")))
        Dim id As String = r("ID").ToString()
        ' The reader is closed before the delete; each later call runs on the same connection.
        r.Close()
        ' An ID with extra SQL text is rejected with False and the table stays intact.
        Assert.False(l.dblog_delete("1;DROP TABLE LOGS"))
        Assert.True(l.dblog_delete(id))
        Assert.False(l.dblog_read().Read())
        Assert.True(l.dblog_Close())
    End Sub

    <Fact>
    Public Sub SQLiteDBToolsRunsSqlAndListsColumns()
        Dim d As String = TempDir()
        Dim db As New SQLiteDBTools(Path.Combine(d, "r.db"))
        ' ExecuteSimpleSQL returns the affected-row count for non-queries: 0 for CREATE, 1 for the
        ' INSERT.
        Assert.Equal(0, CInt(db.ExecuteSimpleSQL("CREATE TABLE ELEMENTS (NUM INTEGER, CODE TEXT)")))
        Assert.Equal(1, CInt(db.ExecuteSimpleSQL("INSERT INTO ELEMENTS VALUES (1, NULL)")))
        Dim cmd As SQLiteCommand = db.GetCommandSQL("SELECT CODE FROM ELEMENTS WHERE NUM=$n")
        cmd.Parameters.AddWithValue("$n", 1)
        ' The CODE stored as NULL comes back as DBNull, and PasNull replaces it with the given
        ' "-".
        Assert.Equal("-", CStr(db.PasNull(cmd.ExecuteScalar(), "-")))
        ' Each column is returned as "property=value", in table column order.
        Assert.Equal(New String() {"COLUMN_NAME=NUM", "COLUMN_NAME=CODE"}, db.getColumns("ELEMENTS", "COLUMN_NAME"))
        ' On failure ExecuteSimpleSQL returns Nothing and keeps the engine's message, which names
        ' the missing table, in DBError.
        Assert.Null(db.ExecuteSimpleSQL("SELECT X FROM ABSENT"))
        Assert.Contains("ABSENT", db.DBError)
        db.CloseConnexion()
        ' The "absent" folder does not exist, so the database file cannot be created, the open
        ' fails and getColumns returns Nothing.
        Dim bad As New SQLiteDBTools(Path.Combine(d, "absent", "x.db"))
        Assert.False(bad.OpenConnexion())
        Assert.NotEqual("", bad.DBError)
        Assert.Null(bad.getColumns("ELEMENTS", "COLUMN_NAME"))
    End Sub

    ' DBTools passe par ODBC : unixODBC et le pilote SQLite (libsqliteodbc), avec un DSN déclaré
    ' dans un odbc.ini propre au test (ODBCINI).
    <Fact>
    Public Sub DBToolsRunsSqlThroughAnOdbcDsn()
        Dim d As String = TempDir()
        ' The DSN name VBNTEST, the SQLite3 driver and the database path are written to a
        ' temporary odbc.ini that ODBCINI points at below.
        File.WriteAllText(Path.Combine(d, "odbc.ini"), "[VBNTEST]" & vbLf & "Driver=SQLite3" & vbLf & "Database=" & Path.Combine(d, "o.db") & vbLf)
        Environment.SetEnvironmentVariable("ODBCINI", Path.Combine(d, "odbc.ini"))
        Try
            Dim db As New DBTools("DSN=VBNTEST")
            db.ExecuteSimpleSQL("CREATE TABLE T (A TEXT, B INTEGER)")
            ' ODBC parameters are positional "?" markers, so the AddParameter calls must follow
            ' the column order; the names "a" and "b" do not bind anything.
            db.CreateCommandSQL("INSERT INTO T VALUES (?, ?)")
            Assert.True(db.AddParameter("a", DbType.String, ParameterDirection.Input, "x'y"))
            Assert.True(db.AddParameter("b", DbType.Int32, ParameterDirection.Input, 2))
            Assert.Equal(1, CInt(db.ExecuteCommand()))
            db.TransactionBegin()
            db.ExecuteSimpleSQL("DELETE FROM T")
            ' The rollback undoes the DELETE, so the row inserted before the transaction must
            ' still be read back.
            db.TransactionRollBack()
            Dim r As System.Data.Odbc.OdbcDataReader = db.ExecuteSimpleSQL("SELECT A, B FROM T")
            Assert.True(r.Read())
            Assert.Equal("x'y", CStr(r("A")))
            Assert.Equal(2, CInt(r("B")))
            Assert.Null(db.ExecuteSimpleSQL("SELECT * FROM ABSENT"))
            Assert.Contains("ABSENT", db.lastError)
            Assert.True(db.CloseConnexion())
            ' An undeclared DSN makes OpenConnexion return False instead of throwing.
            Assert.False(New DBTools("DSN=ABSENTDSN").OpenConnexion())
        Finally
            Environment.SetEnvironmentVariable("ODBCINI", Nothing)
        End Try
    End Sub

End Class
