Imports System.Data.SQLite
Imports PelvaDor

' PelvaDor démarré comme par son Main (Demarrage puis FrmMain modale) sur une tournée faite dans
' un dossier temporaire ; les étapes sont jouées par un timer dans la boucle de la fenêtre.
Public Class PelvaDorTests

    ''' <summary>
    ''' Runs the statements in order on one connection, each applied on its own; a failing statement
    ''' throws and leaves the earlier ones applied. The file is created if it does not exist, which
    ''' is how the setup makes its databases.
    ''' </summary>
    Friend Shared Sub Sql(ByVal fichier As String, ByVal ParamArray ordres() As String)
        Using c As New SQLiteConnection("Data Source=" & fichier)
            c.Open()
            For Each o As String In ordres
                Using cmd As New SQLiteCommand(o, c) : cmd.ExecuteNonQuery() : End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' ExecuteScalar gives the first column of the first row: DBNull for a NULL, Nothing when there
    ''' is no row, and SQLite integers as Long, which is why tests compare with 0L or 1L.
    ''' </summary>
    Friend Shared Function Valeur(ByVal fichier As String, ByVal requete As String) As Object
        Using c As New SQLiteConnection("Data Source=" & fichier)
            c.Open()
            Using cmd As New SQLiteCommand(requete, c) : Return cmd.ExecuteScalar() : End Using
        End Using
    End Function

    ' dossier de l'application : PocketTelvitia.ini, db\r.db (C1, C2 vu, C3), ppcsysr.db
    Friend Shared Function Tournee(ByVal lastDB As String, ByVal user As Boolean) As String
        ' A GUID in 'N' format makes the folder unique per call, and the trailing '/' lets callers
        ' append relative paths such as 'db/r.db'.
        Dim d As String = Path.Combine(Path.GetTempPath(), "pelvador_" & Guid.NewGuid.ToString("N")) & "/"
        Directory.CreateDirectory(d & "db")
        ' lastDB comes from the caller; an empty one leaves no base to open, which
        ' SansBaseLExplorateurOuvreLaBaseChoisie relies on.
        File.WriteAllText(d & "PocketTelvitia.ini", "<?xml version=""1.0"" encoding=""utf-8""?><PocketTelvitia><general><dirDB relatif=""1"">db/</dirDB><lastDB>" & lastDB & "</lastDB></general></PocketTelvitia>")
        ' Three elements are inserted in order: C1 with site S1, C2 seen through VALID 'Y', and C3
        ' of type T2.
        Sql(d & "db/r.db", "CREATE TABLE ELEMENTS (NUM INTEGER PRIMARY KEY AUTOINCREMENT,CODE VARCHAR(20),FAM VARCHAR(10),TYPE VARCHAR(12),SITE VARCHAR(80),BATIMENT VARCHAR(80),NIVEAU VARCHAR(80),ZONE VARCHAR(80),LIEU VARCHAR(80),INFOS VARCHAR(255),OPAUTOR VARCHAR(16),NCODE VARCHAR(20),DATE DATETIME,OBSN VARCHAR(4000),OBSA VARCHAR(32000),CARACT VARCHAR(255),TOUREFF VARCHAR(20),OPEFF VARCHAR(100),NUMOP VARCHAR(20),VALID VARCHAR(20),OPERA VARCHAR(100),ALERT VARCHAR(20),NBRE VARCHAR(8),ENTITE VARCHAR(250), IMAGES VARCHAR(255),DATE_PROVERIF DATETIME,DATE_PEREM DATETIME,DATE_PROCYCLE DATETIME,DATE_PROINTERNE DATETIME,DATE_PROCTRL DATETIME,DOCUMENT VARCHAR(255),OPAF VARCHAR(10),TOURAF VARCHAR(10),PUCE VARCHAR(255),DELAI VARCHAR(255))",
            "CREATE TABLE PARAMS(PARAM VARCHAR(255),VALEUR VARCHAR(4000))", "CREATE TABLE USERS (NOM VARCHAR(255), PWD VARCHAR(255), DROITS varchar (255))",
            "INSERT INTO PARAMS VALUES ('GENERAL','MPNNNNNN')",
            "INSERT INTO ELEMENTS (CODE,FAM,TYPE,SITE) VALUES ('C1','EXT','T1','S1')", "INSERT INTO ELEMENTS (CODE,FAM,TYPE,VALID) VALUES ('C2','EXT','T1','Y')", "INSERT INTO ELEMENTS (CODE,FAM,TYPE) VALUES ('C3','EXT','T2')")
        ' A USERS row is added only on request; with it present, the login test expects FrmLogin
        ' first.
        If user Then Sql(d & "db/r.db", "INSERT INTO USERS VALUES ('PAT','x','ADMIN')")
        ' ppcsysm.db sits in the application folder, not in db/. FAMILLES gives EXT the name shown
        ' on screen, and TYPES, OPERATIONS and CARACTERISTIQUES start empty for tests to fill.
        Sql(d & "ppcsysm.db", "CREATE TABLE FAMILLES (TAG varchar(255),NOM varchar(255))", "INSERT INTO FAMILLES VALUES ('EXT','Extincteur')",
            "CREATE TABLE TYPES (FAM VARCHAR(255),type varchar(255), OpV VARCHAR(255), OpA VARCHAR(255), OpP VARCHAR(255), OpQ VARCHAR(255), OpR VARCHAR(255), MULTI VARCHAR(2), CARACTS VARCHAR(255))",
            "CREATE TABLE OPERATIONS(FAM VARCHAR(255),OPERATION VARCHAR(255),NUMOP INTEGER)",
            "CREATE TABLE CARACTERISTIQUES (FAM VARCHAR(255),caract varchar(255), TYPE VARCHAR(255), VALEURS VARCHAR(1000), OBLIGATOIRE INTEGER, POSITION INTEGER, INITIALE VARCHAR(255), NOM VARCHAR(255))")
        Return d
    End Function

    ' démarre l'application dans d et joue une étape par tick ; rend le résultat de la fenêtre
    Friend Shared Function Lancer(ByVal d As String, ByVal ParamArray etapes() As Action(Of FrmMain)) As DialogResult
        ' Startup must succeed before FrmMain is built.
        Assert.True(Demarrage(d))
        Dim f As New FrmMain()
        Dim n As Integer = 0
        Dim erreur As Exception = Nothing
        ' Its Tick is raised through the message loop running at that moment, which may be a modal
        ' dialog's loop, so every step runs on the UI thread.
        Dim t As New Timer() With {.Interval = 500}
        ' une étape par tick, jouée hors du tick : une étape qui ouvre une fenêtre modale laisse la
        ' suivante s'y jouer.
        ' Après la dernière (ou une erreur), tout ce qui reste ouvert est fermé.
        AddHandler t.Tick, Sub()
                               ' Once all steps have run, or one has failed, every open form is
                               ' given Abort, so each modal loop ends and ShowDialog returns.
                               If n >= etapes.Length Or erreur IsNot Nothing Then
                                   t.Stop()
                                   ' Counts down from the newest form to FrmMain.
                                   For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1
                                       Application.OpenForms(i).DialogResult = DialogResult.Abort
                                   Next
                                   Exit Sub
                               End If
                               ' n is moved on before the step runs, so it holds the 1-based
                               ' number of the step reported on error; for example, a failure in
                               ' the first step gives 'étape 1'.
                               Dim etape As Action(Of FrmMain) = etapes(n)
                               n += 1
                               ' The step is queued with BeginInvoke, and any exception is kept in
                               ' erreur rather than thrown from the message loop, so it can be
                               ' rethrown on the test's side after ShowDialog returns.
                               f.BeginInvoke(New MethodInvoker(Sub()
                                                                   Try
                                                                       etape(f)
                                                                   Catch ex As Exception
                                                                       erreur = ex
                                                                   End Try
                                                               End Sub))
                           End Sub
        t.Start()
        ' Blocks while the steps play; it returns FrmMain's result, or Abort if the cleanup closed
        ' the form.
        Dim r As DialogResult = f.ShowDialog()
        ' libérée ici : finalisée plus tard par Mono, avec ses fenêtres liées, elle fait tomber le processus
        f.Dispose()
        ' Lets messages left over after Dispose be handled before the next test.
        Application.DoEvents()
        ' Stops the timer again in case FrmMain closed before every step had run.
        t.Stop()
        If erreur IsNot Nothing Then Throw New Exception("étape " & n, erreur)
        Return r
    End Function

    ''' <summary>
    ''' Returns the first open form of type T or of a subclass; if none is open, it throws naming T,
    ''' which fails the step.
    ''' </summary>
    Friend Shared Function Ouverte(Of T As Form)() As T
        For Each o As Form In Application.OpenForms
            If TypeOf o Is T Then Return CType(o, T)
        Next
        Throw New Exception(GetType(T).Name & " n'est pas ouverte")
    End Function

    Friend Shared Sub Cliquer(ByVal f As Form, ByVal nom As String)
        ' Takes the first control with that name anywhere in f and casts it to Button, so a
        ' missing name or another control type throws.
        CType(f.Controls.Find(nom, True)(0), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub SansBaseLExplorateurOuvreLaBaseChoisie()
        ' With an empty lastDB, the database list is expected first, holding only r.db.
        Dim d As String = Tournee("", False)
        Dim r As DialogResult = Lancer(d,
            Sub(f)
                Dim fdb As FrmDatabases = Ouverte(Of FrmDatabases)()
                Assert.Equal(1, fdb.LVW_DB.Items.Count)
                fdb.LVW_DB.Items(0).Selected = True
                fdb.PCB_Ouvrir.PerformClick()
            End Sub,
            Sub(f)
                ' Opening r.db is expected to show the caption 'r' and the first element, C1.
                Assert.Equal("r", f.Text)
                Assert.Equal("C1", f.TXT_Code.Text)
                Assert.Equal("Extincteur / T1", f.LBL_FamilleType.Text)
                f.IMNU_Quitter.PerformClick()
            End Sub)
        Assert.Equal(DialogResult.No, r)
        ' The chosen base is expected to be saved as lastDB, with the relatif attribute.
        Assert.Contains("<lastDB relatif=""1"">r.db</lastDB>", File.ReadAllText(d & "PocketTelvitia.ini"))
    End Sub

    <Fact>
    Public Sub LoginContreUSERSPuisDeconnexion()
        Dim d As String = Tournee("r.db", True)
        Dim r As DialogResult = Lancer(d,
            Sub(f)
                Dim l As FrmLogin = Ouverte(Of FrmLogin)()
                ' TestLogin is expected to return false for the wrong password.
                Assert.False(l.TestLogin("PAT", "y"))
                l.TXT_Login.Text = "PAT" : l.TXT_PWD.Text = "x"
                l.PCB_OK.PerformClick()
            End Sub,
            Sub(f)
                Assert.Equal("PAT", UserLog)
                Assert.Equal("C1", f.TXT_Code.Text)
                f.IMNU_Deconnection.PerformClick()
            End Sub,
            Sub(f)
                ' Logging out is expected to clear UserLog and return to the database list, which
                ' is quit from there.
                Assert.Equal("", UserLog)
                Ouverte(Of FrmDatabases)().PCB_Quitter.PerformClick()
            End Sub)
        Assert.Equal(DialogResult.No, r)
    End Sub

    <Fact>
    Public Sub ParcoursBoutonsEtVusNonVus()
        Dim codes As New List(Of String)
        Lancer(Tournee("r.db", False),
            Sub(f)
                ' The run starts on C1 with Début hidden. Next gives C2 (seen, so IMG_Valid
                ' shows), Fin gives C3 where Next is hidden, then Previous gives C2 and Début
                ' gives C1. Next unseen from C1 skips C2 to reach C3, and previous seen from C3
                ' gives C2.
                Assert.False(f.PCB_Debut.Visible)
                f.PCB_Suivant.PerformClick() : codes.Add(f.TXT_Code.Text)
                Assert.True(f.IMG_Valid.Visible)
                f.PCB_Fin.PerformClick() : codes.Add(f.TXT_Code.Text)
                Assert.False(f.PCB_Suivant.Visible)
                f.PCB_Precedent.PerformClick() : codes.Add(f.TXT_Code.Text)
                f.PCB_Debut.PerformClick() : codes.Add(f.TXT_Code.Text)
                f.IMNU_NextNoValid.PerformClick() : codes.Add(f.TXT_Code.Text)
                f.IMNU_PrevValid.PerformClick() : codes.Add(f.TXT_Code.Text)
                f.IMNU_Quitter.PerformClick()
            End Sub)
        Assert.Equal({"C2", "C3", "C2", "C1", "C3", "C2"}, codes.ToArray())
    End Sub

    <Fact>
    Public Sub CodeLuTrouveEtValideRechercheSansValider()
        Dim d As String = Tournee("r.db", False)
        Lancer(d,
            Sub(f)
                ' 'c3' followed by the joined gKeyPressSearch strings is set in one assignment;
                ' the lowercase code is expected to find C3 and mark it seen, with VALID 'Y' and
                ' DATE set.
                f.TXT_Search.Text = "c3" & Join(gKeyPressSearch, "")
                Assert.Equal("C3", f.TXT_Code.Text)
                Assert.True(f.IMG_Valid.Visible)
                ' Typed without those strings and searched with the button, C1 is expected to be
                ' displayed but to stay unseen.
                f.TXT_Search.Text = "C1"
                Cliquer(f, "PCB_Recherche")
                Assert.Equal("C1", f.TXT_Code.Text)
                f.IMNU_Quitter.PerformClick()
            End Sub)
        Dim db As String = d & "db/r.db"
        Assert.Equal("Y", Valeur(db, "SELECT VALID FROM ELEMENTS WHERE CODE='C3'"))
        Assert.Equal(1L, Valeur(db, "SELECT COUNT(*) FROM ELEMENTS WHERE CODE='C3' AND DATE IS NOT NULL"))
        Assert.IsType(Of DBNull)(Valeur(db, "SELECT VALID FROM ELEMENTS WHERE CODE='C1'"))
    End Sub

    ' TOUREFF B : hors tournée, ni affiché au départ ni par Début
    <Fact>
    Public Sub DebutSauteLesElementsHorsTournee()
        Dim d As String = Tournee("r.db", False)
        ' With C1 out of the tour, the start is expected to show C2, Next to give C3, and Début to
        ' return to C2.
        Sql(d & "db/r.db", "UPDATE ELEMENTS SET TOUREFF='B' WHERE CODE='C1'")
        Dim codes As New List(Of String)
        Lancer(d,
            Sub(f)
                codes.Add(f.TXT_Code.Text)
                f.PCB_Suivant.PerformClick() : codes.Add(f.TXT_Code.Text)
                f.PCB_Debut.PerformClick() : codes.Add(f.TXT_Code.Text)
                f.IMNU_Quitter.PerformClick()
            End Sub)
        Assert.Equal({"C2", "C3", "C2"}, codes.ToArray())
    End Sub

    <Fact>
    Public Sub QuitterFermeLApplication()
        Dim r As DialogResult = Lancer(Tournee("r.db", False), Sub(f) f.IMNU_Quitter.PerformClick())
        ' No is the result FrmMain is expected to return when the application is quit.
        Assert.Equal(DialogResult.No, r)
        ' gStartBar is expected to be visible again after quitting.
        Assert.True(gStartBar.Visible)
    End Sub

End Class
