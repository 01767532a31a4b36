Imports System.Reflection
Imports PelvaDor

' Les menus et les autres actions de FrmMain sur la tournée de PelvaDorTests, les
' dialogues ouverts remplis ou fermés par le test, puis la base et les fichiers vérifiés.
Public Class PelvaDorMenuTests

    ' membre Friend de FrmMain (menus, timers, contrôles déclarés Friend)
    Private Shared Function Membre(Of T)(ByVal f As FrmMain, ByVal nom As String) As T
        ' Reads the member as a property, non-public ones included, so Friend controls and menus
        ' are reached; an unknown name makes GetProperty return Nothing, and GetValue then throws.
        Return CType(GetType(FrmMain).GetProperty(nom, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(f, Nothing), T)
    End Function

    ' la fenêtre ouverte en dernier (boîte de message, InputBox)
    Private Shared Function Dernier() As Form
        ' Takes the last entry of OpenForms, which the tests expect to be the newest form.
        Return Application.OpenForms(Application.OpenForms.Count - 1)
    End Function

    ' ferme la boîte de message ouverte par la réponse r ; rend ses textes
    Private Shared Function Repondre(ByVal r As DialogResult) As String
        Dim m As Form = Dernier()
        ' Fails the step at once if the newest form is not a message box.
        Assert.Equal("MessageBoxForm", m.GetType().Name)
        Dim t As String = ""
        ' Every private string field is appended with a line feed, so the text and the caption
        ' both land in the result alongside any other strings; callers therefore test it with
        ' Contains.
        For Each fi As FieldInfo In m.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
            If fi.FieldType Is GetType(String) Then t &= CStr(fi.GetValue(m)) & vbLf
        Next
        ' Setting DialogResult ends the modal message box, and its caller then receives r.
        m.DialogResult = r
        Return t
    End Function

    ' ajoute au PocketTelvitia.ini de la tournée d des balises dans general et à la racine
    Private Shared Sub Ini(ByVal d As String, ByVal general As String, Optional ByVal racine As String = "")
        ' general goes just before </general> and racine just after it, inside the root. With
        ' racine '<option>…</option>', the file ends
        ' '</general><option>…</option></PocketTelvitia>'.
        File.WriteAllText(d & "PocketTelvitia.ini", File.ReadAllText(d & "PocketTelvitia.ini").Replace("</general>", general & "</general>" & racine))
    End Sub

    Private Shared Sub Quitter(ByVal f As FrmMain)
        f.IMNU_Quitter.PerformClick()
    End Sub

    <Fact>
    Public Sub StatsDesElementsVusEtRestants()
        ' Captured inside the step and asserted after the application has closed.
        Dim texte As String = ""
        PelvaDorTests.Lancer(PelvaDorTests.Tournee("r.db", False),
            Sub(f) f.IMNU_Stats.PerformClick(),
            Sub(f)
                Dim s As FrmStats = PelvaDorTests.Ouverte(Of FrmStats)()
                texte = s.LBL_Stats.Text
                s.PCB_OK.PerformClick()
            End Sub, AddressOf Quitter)
        ' There are three elements, and only C2 is seen.
        Assert.Equal("Eléments : 3" & vbCrLf & "Vus : 1" & vbCrLf & "Restant : 2", texte)
    End Sub

    <Fact>
    Public Sub LocalisationParDefautDansPARAMS()
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        PelvaDorTests.Lancer(d,
            Sub(f) f.IMNU_LocalDefaut.PerformClick(),
            Sub(f)
                Dim l As FrmLocalisation = PelvaDorTests.Ouverte(Of FrmLocalisation)()
                Assert.Equal("Localisation par défaut :", l.LBL_Titre.Text)
                ' S9 and L9 appear nowhere in the tournée, so finding them afterwards shows they
                ' came from this dialog.
                l.CBX_SITE.Text = "S9" : l.CBX_Lieu.Text = "L9"
                l.PCB_OK.PerformClick()
            End Sub,
            Sub(f)
                ' The in-memory parameters are expected to be updated before the database is read.
                Assert.Equal("S9", gParametres.locSite)
                Quitter(f)
            End Sub)
        ' The stored PARAMS value is assigned to Total, and Value is then expected to give each
        ' key.
        Dim x As New VBNorvato.ExtraInfo
        x.Total = CStr(PelvaDorTests.Valeur(d & "db/r.db", "SELECT VALEUR FROM PARAMS WHERE PARAM='LOCALISATION'"))
        Assert.Equal("S9", x.Value("SITE"))
        Assert.Equal("L9", x.Value("LIEU"))
    End Sub

    <Fact>
    Public Sub NouvelleBaseCreeeEtOuverte()
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        PelvaDorTests.Lancer(d,
            Sub(f) f.IMNU_Nouveau.PerformClick(),
            Sub(f)
                ' The new-name prompt is the newest form, and its first TextBox receives the name.
                Dim ib As Form = Dernier()
                ib.Controls.OfType(Of TextBox)().First().Text = "n2"
                ib.AcceptButton.PerformClick()
            End Sub,
            Sub(f)
                ' The window caption is expected to be the base name without '.db'.
                Assert.Equal("n2", f.Text)
                Quitter(f)
            End Sub)
        Dim n2 As String = d & "db/n2.db"
        ' The new base is expected to carry the same GENERAL value as the setup.
        Assert.Equal("MPNNNNNN", PelvaDorTests.Valeur(n2, "SELECT VALEUR FROM PARAMS WHERE PARAM='GENERAL'"))
        ' Adding three counts checks in one query that ELEMENTS, USERS and OPERATIONS exist and
        ' are empty, since a missing table makes the query throw; SQLite returns the sum as a
        ' 64-bit integer, hence 0L.
        Assert.Equal(0L, PelvaDorTests.Valeur(n2, "SELECT (SELECT COUNT(*) FROM ELEMENTS)+(SELECT COUNT(*) FROM USERS)+(SELECT COUNT(*) FROM OPERATIONS)"))
        ' lastDB is expected to point to the new file.
        Assert.Contains(">n2.db</lastDB>", File.ReadAllText(d & "PocketTelvitia.ini"))
    End Sub

    <Fact>
    Public Sub FinDeTravailArchiveLesVusDansRetour()
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        ' les chemins de la configuration livrée, avec des \
        Ini(d, "<dirRetour relatif=""1"">retour\</dirRetour>")
        ' Every 'db/' in the ini becomes 'db\'; here that is only the dirDB value.
        File.WriteAllText(d & "PocketTelvitia.ini", File.ReadAllText(d & "PocketTelvitia.ini").Replace("db/", "db\"))
        PelvaDorTests.Lancer(d,
            Sub(f) f.IMNU_FinTravail.PerformClick(),
            Sub(f) Repondre(DialogResult.OK),
            Sub(f)
                ' C2, the only seen element, is moved out, so C1 is expected on screen.
                Assert.Equal("C1", f.TXT_Code.Text)
                Quitter(f)
            End Sub)
        ' Only the seen C2 is expected in retour/r.db, with C1 and C3 left in db/r.db.
        Assert.Equal("C2", PelvaDorTests.Valeur(d & "retour/r.db", "SELECT GROUP_CONCAT(CODE) FROM ELEMENTS"))
        Assert.Equal("C1,C3", PelvaDorTests.Valeur(d & "db/r.db", "SELECT GROUP_CONCAT(CODE) FROM ELEMENTS"))
    End Sub

    <Fact>
    Public Sub VidageTotalDeplaceLaBaseDansRetour()
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        Ini(d, "<dirRetour relatif=""1"">retour/</dirRetour>")
        ' With this GENERAL value, the end of work is expected to move the whole file rather than
        ' only the seen elements.
        PelvaDorTests.Sql(d & "db/r.db", "UPDATE PARAMS SET VALEUR='MTNNNNNN' WHERE PARAM='GENERAL'")
        Dim r As DialogResult = PelvaDorTests.Lancer(d,
            Sub(f) f.IMNU_FinTravail.PerformClick(),
            Sub(f) Repondre(DialogResult.OK),
            Sub(f) PelvaDorTests.Ouverte(Of FrmDatabases)().PCB_Quitter.PerformClick())
        ' No is the result FrmMain is expected to return when the application is quit.
        Assert.Equal(DialogResult.No, r)
        Assert.False(File.Exists(d & "db/r.db"))
        Assert.Equal(3L, PelvaDorTests.Valeur(d & "retour/r.db", "SELECT COUNT(*) FROM ELEMENTS"))
        ' lastDB is expected to be emptied; the pattern allows whitespace between the tags.
        Assert.Matches("<lastDB>\s*</lastDB>", File.ReadAllText(d & "PocketTelvitia.ini"))
    End Sub

    <Fact>
    Public Sub SuperviseurEtTemoinDeConnexion()
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        ' Supervisor mode is switched on both inside general and in an option element at the root.
        Ini(d, "<superviseur><actif>1</actif></superviseur>", "<option><superviseur>1</superviseur></option>")
        Dim log As New VBNorvato.DbLog(d & "logs.db")
        ' One FINTRAVAIL entry is written through DbLog, and the next statement relies on the
        ' SYSLOGS table being there; the supervisor window is expected to list exactly this entry.
        log.dblog_Open() : log.dblog_write("r", "EXT", "C1", action:="FINTRAVAIL") : log.dblog_Close()
        ' With this CONNEXION row of VALEUR '0' as the only connection record, the first step
        ' expects a yellow background.
        PelvaDorTests.Sql(d & "logs.db", "INSERT INTO SYSLOGS (DATEEVENT,ACTION,VALEUR) VALUES ('2020-01-01 00:00:00','CONNEXION','0')")
        Dim infos As String = "", logs As Integer = 0
        PelvaDorTests.Lancer(d,
            Sub(f) Membre(Of Timer)(f, "TimerConnexion").Interval = 100,
            Sub(f)
                Assert.Equal(Color.Yellow, f.BackColor)
                ' A later CONNEXION row with '1' is added, and by the next step the background is
                ' expected to be white.
                PelvaDorTests.Sql(d & "logs.db", "INSERT INTO SYSLOGS (DATEEVENT,ACTION,VALEUR) VALUES ('2021-01-01 00:00:00','CONNEXION','1')")
            End Sub,
            Sub(f)
                Assert.Equal(Color.White, f.BackColor)
                Membre(Of MenuItem)(f, "MNU_Superviseur").PerformClick()
            End Sub,
            Sub(f)
                Dim s As FrmSuperviseur = PelvaDorTests.Ouverte(Of FrmSuperviseur)()
                infos = s.LBL_Infos.Text : logs = s.LBX_Logs.Items.Count
                s.PCB_OK.PerformClick()
            End Sub, AddressOf Quitter)
        Assert.Contains("Mode : superviseur", infos)
        Assert.Contains("Terminal : connecté", infos)
        ' Only the FINTRAVAIL entry is expected in the log list.
        Assert.Equal(1, logs)
    End Sub

    <Fact>
    Public Sub AProposEnregistreLIdentifiantDuTerminal()
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        Dim infos As String = ""
        PelvaDorTests.Lancer(d,
            Sub(f) f.APropos.PerformClick(),
            Sub(f)
                Dim i As FrmIdentification = PelvaDorTests.Ouverte(Of FrmIdentification)()
                infos = i.LBL_Infos.Text
                i.TXT_ID.Text = "T7"
                i.PCB_OK.PerformClick()
            End Sub, AddressOf Quitter)
        Assert.Contains("Base : r.db", infos)
        ' The identifier is expected both in the global settings and saved as <id> in the ini.
        Assert.Equal("T7", gPPCTelvitia.ID)
        Assert.Contains("<id>T7</id>", File.ReadAllText(d & "PocketTelvitia.ini"))
    End Sub

    <Fact>
    Public Sub BoutonsLarges()
        PelvaDorTests.Lancer(PelvaDorTests.Tournee("r.db", False),
            Sub(f)
                ' The height is kept to show that the second click restores the layout.
                Dim hauteur As Integer = f.PCB_Maintenance.Height
                Dim mnu As MenuItem = Membre(Of MenuItem)(f, "MNU_BigButton")
                mnu.PerformClick()
                Assert.True(mnu.Checked)
                Assert.False(f.TXT_Localisation.Visible)
                Assert.True(f.PCB_Maintenance.Height > hauteur)
                mnu.PerformClick()
                Assert.True(f.TXT_Localisation.Visible)
                Assert.Equal(hauteur, f.PCB_Maintenance.Height)
                Quitter(f)
            End Sub)
    End Sub

    ' Sous Mono, sans moteur, WebBrowser ne garde pas l'adresse : le clic doit seulement passer.
    <Fact>
    Public Sub DocumentDeLElement()
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        ' Only C1 has a DOCUMENT, so the button is expected visible on C1 and hidden once Next
        ' shows C2.
        PelvaDorTests.Sql(d & "db/r.db", "UPDATE ELEMENTS SET DOCUMENT='notice.pdf' WHERE CODE='C1'")
        PelvaDorTests.Lancer(d,
            Sub(f)
                Dim doc As Control = f.Controls.Find("PCB_Document", True)(0)
                Assert.True(doc.Visible)
                PelvaDorTests.Cliquer(f, "PCB_Document")
                f.PCB_Suivant.PerformClick()
                Assert.False(doc.Visible)
                Quitter(f)
            End Sub)
    End Sub

    <Fact>
    Public Sub SignatureEnregistreeAvecLesPhotos()
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        PelvaDorTests.Lancer(d,
            Sub(f)
                ' PerformClick acts only on a button that can be selected, so the button is made
                ' visible first.
                f.PCB_Signature.Visible = True
                f.PCB_Signature.PerformClick()
            End Sub,
            Sub(f) PelvaDorTests.Ouverte(Of FrmSignature)().PCB_OK.PerformClick(),
            AddressOf Quitter)
        ' Exactly one signature_*.bmp is expected in photos/r.
        Assert.Single(Directory.GetFiles(d & "photos/r", "signature_*.bmp"))
    End Sub

    <Fact>
    Public Sub PuceLueRechercheLElementPuisAffectation()
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        ' la puce du simulateur : numéro 54455354, code TEST écrit dedans
        PelvaDorTests.Sql(d & "db/r.db", "INSERT INTO ELEMENTS (CODE,FAM,TYPE) VALUES ('TEST','EXT','T1')")
        Dim code As String = ""
        Try
            PelvaDorTests.Lancer(d,
                Sub(f)
                    ' Each raiseReadEvent plays one simulated read; outside assignment mode, it is
                    ' expected to display TEST.
                    f.myRFID.raiseReadEvent()
                    Assert.Equal("TEST", f.TXT_Code.Text)
                    ' ModeAffectation is shared global state, and the Finally below resets it so
                    ' that a failing test cannot leave it on for later tests.
                    ModeAffectation = True
                    f.myRFID.raiseReadEvent()
                End Sub,
                Sub(f)
                    Dim a As RFIDAffectation = PelvaDorTests.Ouverte(Of RFIDAffectation)()
                    code = a.lblCode.Text
                    a.PCB_OK.PerformClick()
                End Sub,
                Sub(f)
                    ' échange par RFID : le code lu devient le remplaçant
                    ModeAffectation = False
                    ' Raises Click on IMG_RFIDEchange through Control's protected OnClick, reached
                    ' by reflection; the read that follows is expected to be taken as the
                    ' replacement code.
                    GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f.IMG_RFIDEchange, {EventArgs.Empty})
                    f.myRFID.raiseReadEvent()
                    Quitter(f)
                End Sub)
        Finally
            ModeAffectation = False
        End Try
        Assert.Equal("TEST", code)
        ' In SQLite, || gives NULL if any part is NULL, so this one string checks all three
        ' columns: 'Y', then the chip number, then 'TEST' as NCODE.
        Assert.Equal("Y54455354TEST", PelvaDorTests.Valeur(d & "db/r.db", "SELECT VALID || PUCE || NCODE FROM ELEMENTS WHERE CODE='TEST'"))
    End Sub

    <Fact>
    Public Sub ModeAffectationAvecMotDePasse()
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        PelvaDorTests.Sql(d & "db/r.db", "INSERT INTO PARAMS VALUES ('PASSWORD','pw')")
        Dim mnu As MenuItem = Nothing
        Dim message As String = ""
        ' Types the password into the open dialog box and confirms it.
        Dim saisie As Action(Of String) = Sub(mdp)
                                              Dim b As FrmDialogBox = PelvaDorTests.Ouverte(Of FrmDialogBox)()
                                              b.TXT_Msg.Text = mdp
                                              b.PCB_OK.PerformClick()
                                          End Sub
        Try
            PelvaDorTests.Lancer(d,
                Sub(f)
                    mnu = f.MNU_Affectation
                    mnu.PerformClick()
                End Sub,
                Sub(f) saisie("xx"),
                Sub(f) message = Repondre(DialogResult.OK),
                Sub(f)
                    ' After the wrong password, both the global flag and the menu check are
                    ' expected to be off; Or evaluates both of them.
                    Assert.False(ModeAffectation Or mnu.Checked)
                    mnu.PerformClick()
                End Sub,
                Sub(f) saisie("pw"),
                Sub(f)
                    Assert.True(ModeAffectation And mnu.Checked)
                    ' Both clicks run within one step, with no step left to answer a dialog, so
                    ' once the password has been accepted the menu is expected to toggle without
                    ' asking again.
                    mnu.PerformClick()
                    Assert.False(ModeAffectation)
                    mnu.PerformClick()
                    Assert.True(ModeAffectation)
                    Quitter(f)
                End Sub)
        Finally
            ModeAffectation = False
        End Try
        Assert.Contains("Mot de passe erroné", message)
    End Sub

    <Fact>
    Public Sub MaintenanceEtSupprimer()
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        ' C1 gets OPAUTOR 'M' and GENERAL gets another value, under which the maintenance button
        ' and the delete box act on C1.
        PelvaDorTests.Sql(d & "db/r.db", "UPDATE PARAMS SET VALEUR='MPNNSNNN' WHERE PARAM='GENERAL'", "UPDATE ELEMENTS SET OPAUTOR='M' WHERE CODE='C1'")
        Dim etapes As New List(Of String)
        ' A check box has no PerformClick, so its protected OnClick is invoked through reflection
        ' to raise Click.
        Dim clic As MethodInfo = GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic)
        ' Reads TOUREFF from the file on each call, so each entry shows what was saved after that
        ' click.
        Dim tour As Func(Of String) = Function() CStr(PelvaDorTests.Valeur(d & "db/r.db", "SELECT TOUREFF FROM ELEMENTS WHERE CODE='C1'"))
        PelvaDorTests.Lancer(d,
            Sub(f)
                f.PCB_Maintenance.PerformClick() : etapes.Add(tour())
                clic.Invoke(f.CHK_Supprimer, {EventArgs.Empty}) : etapes.Add(tour())
                Assert.True(f.CHK_Supprimer.Checked)
                clic.Invoke(f.CHK_Supprimer, {EventArgs.Empty}) : etapes.Add(tour())
                Quitter(f)
            End Sub)
        ' Maintenance writes 'M', checking Supprimer appends 'S', and unchecking removes it again.
        Assert.Equal({"M", "MS", "M"}, etapes.ToArray())
    End Sub

    <Fact>
    Public Sub AlarmesSurDatesDepassees()
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        ' C2's verification date is long past, and T1 gets OpV 'Vérif', the name the alarm message
        ' is expected to use.
        PelvaDorTests.Sql(d & "db/r.db", "UPDATE ELEMENTS SET DATE_PROVERIF='2000-01-01 00:00:00' WHERE CODE='C2'")
        PelvaDorTests.Sql(d & "ppcsysm.db", "INSERT INTO TYPES (FAM,TYPE,OpV) VALUES ('EXT','T1','Vérif')")
        Dim message As String = ""
        PelvaDorTests.Lancer(d,
            Sub(f)
                ' Alarms are switched on, then Next reaches C2, whose overdue date raises a
                ' message box that the next step answers.
                Membre(Of MenuItem)(f, "MNUI_DateAlarmes").PerformClick()
                f.PCB_Suivant.PerformClick()
            End Sub,
            Sub(f) message = Repondre(DialogResult.OK),
            Sub(f)
                Assert.Equal("C2", f.TXT_Code.Text)
                ' The second click switches alarms off, so going back to C1 and on to C2 is
                ' expected to open nothing, leaving FrmMain as the newest form.
                Membre(Of MenuItem)(f, "MNUI_DateAlarmes").PerformClick()
                f.PCB_Precedent.PerformClick()
                f.PCB_Suivant.PerformClick()
            End Sub,
            Sub(f)
                Assert.Same(f, Dernier())
                Quitter(f)
            End Sub)
        Assert.Contains("Date Vérif dépassée", message)
    End Sub

End Class
