Imports PelvaDor

' Les boutons de l'élément de PelvaDor cliqués sur C1 (ouvert à toutes les actions), la
' saisie faite dans le dialogue ouvert, puis l'écran et la ligne ELEMENTS vérifiés.
Public Class PelvaDorElementTests

    ' la tournée de PelvaDorTests, avec ce que lisent les dialogues (base de tournée et ppcsysm.db)
    Private Shared Function Tournee() As String
        ' No USERS row is added and lastDB names r.db, so the first step of each test here acts on
        ' FrmMain directly.
        Dim d As String = PelvaDorTests.Tournee("r.db", False)
        ' C1 starts with TOUREFF 'A', the value the tests expect to become 'AX', 'AQ', 'AD' or
        ' 'AP'. Its LIEU 'L1' and ENTITE 'Atelier' are what Deplacer and
        ' EntiteDeLaListeDuParametre read back, and C3's LIEU 'L3' is what RechercheDuLieu finds.
        ' OPERATIONS rows prefixed 'T1;' or 'T2;' belong to that type only. So C1, of type T1, is
        ' expected to list two operations: 'Pesée' and 'Recharge'.
        PelvaDorTests.Sql(d & "db/r.db", "UPDATE ELEMENTS SET OPAUTOR='NACLOE',TOUREFF='A',LIEU='L1',ENTITE='Atelier' WHERE CODE='C1'",
            "UPDATE ELEMENTS SET LIEU='L3' WHERE CODE='C3'", "INSERT INTO PARAMS VALUES ('ENTITE','1')",
            "CREATE TABLE OPERATIONS(FAM VARCHAR(255),OPERATION VARCHAR(255),NUMOP INTEGER)",
            "INSERT INTO OPERATIONS VALUES ('EXT','Pesée',1),('EXT','T1;Recharge',2),('EXT','T2;Vidange',3)")
        ' C1's type T1 is limited to the 'POIDS' characteristic, which is mandatory (OBLIGATOIRE
        ' 1) at POSITION 3; hence the label 'Poids *' and the saved CARACT '3=12', while 'Couleur'
        ' stays hidden. The anomaly 'Rouille' is tied to T2, which leaves 'Fuite' as C1's only
        ' one. The two ENTITES rows with NUM 1 match PARAMS ENTITE '1' and give a two-item list,
        ' and ENTITELABELS gives the button text 'Service'.
        PelvaDorTests.Sql(d & "ppcsysm.db", "INSERT INTO TYPES (FAM,TYPE,MULTI,CARACTS) VALUES ('EXT','T1','1','POIDS'),('EXT','T2',NULL,NULL)",
            "INSERT INTO CARACTERISTIQUES VALUES ('EXT','Poids','I','',1,3,'','POIDS'),('EXT','Couleur','S','',0,4,'','COULEUR')",
            "CREATE TABLE ANOMALIES (FAM VARCHAR(255),anomalie varchar(255),TYPE VARCHAR(255))", "INSERT INTO ANOMALIES VALUES ('EXT','Fuite',NULL),('EXT','Rouille','T2')",
            "CREATE TABLE OBSERVATIONS (FAM VARCHAR(255),observation varchar(255),TYPE VARCHAR(255))", "INSERT INTO OBSERVATIONS VALUES ('EXT','RAS','T1')",
            "CREATE TABLE ENTITES (NUM INTEGER,NOM varchar(250))", "INSERT INTO ENTITES VALUES (1,'Bureau'),(1,'Atelier'),(2,'Autre')",
            "CREATE TABLE ENTITELABELS (NUM INTEGER,NOM varchar(250))", "INSERT INTO ENTITELABELS VALUES (1,'Service')")
        Return d
    End Function

    ' (après les ordres sql sur la tournée) clique le bouton sur C1, fait la saisie dans le dialogue T
    ' ouvert, vérifie l'écran et quitte ; rend la ligne de C1 : colonne -> valeur
    Private Shared Function Jouer(Of T As Form)(ByVal bouton As String, ByVal saisie As Action(Of T), ByVal ecran As Action(Of FrmMain), ByVal ParamArray sql() As String) As Func(Of String, Object)
        ' Each call builds a fresh temporary folder, so no test sees another test's database.
        Dim d As String = Tournee()
        ' These statements run after the shared setup, so a test can override it, as the
        ' characteristics test does for C3; with none given, nothing runs.
        PelvaDorTests.Sql(d & "db/r.db", sql)
        ' Three steps, one per timer tick: the click opens the dialog, the next tick fills the
        ' open dialog of type T, and the last tick checks FrmMain once the dialog is gone and then
        ' quits.
        PelvaDorTests.Lancer(d, Sub(f) PelvaDorTests.Cliquer(f, bouton),
            Sub(f) saisie(PelvaDorTests.Ouverte(Of T)()),
            Sub(f)
                ecran(f)
                f.IMNU_Quitter.PerformClick()
            End Sub)
        ' The returned function reads one column of C1's row on each call, after Lancer has
        ' returned, so it sees what the application saved; for example, ligne("NBRE") runs SELECT
        ' [NBRE] FROM ELEMENTS WHERE CODE='C1'.
        Return Function(c) PelvaDorTests.Valeur(d & "db/r.db", "SELECT [" & c & "] FROM ELEMENTS WHERE CODE='C1'")
    End Function

    ' contrôle Friend d'une fenêtre, par son nom
    Private Shared Function Ctl(Of C As Control)(ByVal f As Form, ByVal nom As String) As C
        ' Find also searches nested containers; the first match is taken, and an empty result
        ' throws on index 0, which fails the step.
        Return CType(f.Controls.Find(nom, True)(0), C)
    End Function

    <Fact>
    Public Sub FiltreNonVusPuisAnnulation()
        ' Filled across two steps and checked after the application has closed.
        Dim codes As New List(Of String)
        PelvaDorTests.Lancer(Tournee(),
            Sub(f) PelvaDorTests.Cliquer(f, "PCB_Filtre"),
            Sub(f)
                Dim ff As FrmFiltre = PelvaDorTests.Ouverte(Of FrmFiltre)()
                Assert.Equal("S1", Ctl(Of ComboBox)(ff, "CBX_Site").Items(1))
                ' Only unseen elements are kept, so C2, with VALID 'Y', should then be skipped.
                Ctl(Of CheckBox)(ff, "CHK_NonVu").Checked = True
                PelvaDorTests.Cliquer(ff, "PCB_OK")
            End Sub,
            Sub(f)
                ' A red filter button is expected while a filter is active.
                Assert.Equal(Color.Red, Ctl(Of Button)(f, "PCB_Filtre").BackColor)
                ' Next from C1 is expected to skip the seen C2 and land on C3.
                f.PCB_Suivant.PerformClick() : codes.Add(f.TXT_Code.Text)
                ' The filter dialog is opened again and is cancelled in the next step.
                PelvaDorTests.Cliquer(f, "PCB_Filtre")
            End Sub,
            Sub(f) PelvaDorTests.Cliquer(PelvaDorTests.Ouverte(Of FrmFiltre)(), "PCB_Cancel"),
            Sub(f)
                ' Previous from C3 is expected to reach the seen C2, which shows that Cancel is
                ' expected to have removed the filter.
                f.PCB_Precedent.PerformClick() : codes.Add(f.TXT_Code.Text)
                f.IMNU_Quitter.PerformClick()
            End Sub)
        Assert.Equal({"C3", "C2"}, codes.ToArray())
    End Sub

    ' la fenêtre d'ouverture de fichier (la dernière ouverte) : le nom saisi, puis Open
    Private Shared Sub Choisir(ByVal fichier As String)
        ' Relies on the file dialog being the newest open form; any other form on top would be
        ' filled instead.
        Dim dlg As Form = Application.OpenForms(Application.OpenForms.Count - 1)
        For Each c As Control In dlg.Controls
            ' The editable combo is taken as the file name box, and every DropDown-style combo
            ' receives the path.
            If TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then c.Text = fichier
        Next
        ' Clicks the dialog's accept button; this fails if the dialog has none.
        CType(dlg.AcceptButton, Button).PerformClick()
    End Sub

    <Fact>
    Public Sub AnomalieLeveeImagesEtNotes()
        Dim d As String = Tournee()
        ' a.bmp lies outside the photos folder and b.bmp is already inside photos/r, r matching
        ' r.db; the assertions expect a.bmp to be copied in and each name to be kept once.
        File.WriteAllText(d & "a.bmp", "a")
        Directory.CreateDirectory(d & "photos/r")
        File.WriteAllText(d & "photos/r/b.bmp", "b")
        ' Reopens the file dialog from the anomaly dialog, which stays open between choices.
        Dim images As Action(Of FrmMain) = Sub(f) PelvaDorTests.Ouverte(Of FrmAnoObs)().PCB_Images.PerformClick()
        PelvaDorTests.Lancer(d, Sub(f) PelvaDorTests.Cliquer(f, "PCB_Anomalies"),
            Sub(f)
                Dim a As FrmAnoObs = PelvaDorTests.Ouverte(Of FrmAnoObs)()
                ' Only 'Fuite' is expected, because 'Rouille' belongs to type T2.
                Assert.Equal(1, a.LBX_Ano.Items.Count)
                a.LBX_Ano.SelectedIndex = 0
                ' Lifting the anomaly is expected to save it in OBSA and to turn TOUREFF 'A' into
                ' 'AX'.
                a.CHK_SupAno.Checked = True
                ' The chain that follows picks a.bmp, then b.bmp, then a.bmp again; IMAGES is
                ' expected as 'a.bmp;b.bmp', so the repeated a.bmp is not stored twice.
                a.PCB_Images.PerformClick()
            End Sub,
            Sub(f) Choisir(d & "a.bmp"), images, Sub(f) Choisir(d & "photos/r/b.bmp"), images, Sub(f) Choisir(d & "a.bmp"),
            Sub(f) PelvaDorTests.Ouverte(Of FrmAnoObs)().PCB_OK.PerformClick(),
            Sub(f) PelvaDorTests.Cliquer(f, "PCB_OBSN"),
            Sub(f)
                Dim o As FrmAnoObs = PelvaDorTests.Ouverte(Of FrmAnoObs)()
                ' The observation dialog reuses FrmAnoObs without the image button; its first
                ' entry is 'RAS', the T1 observation.
                Assert.False(o.PCB_Images.Visible)
                o.LBX_Ano.SelectedIndex = 0
                o.PCB_OK.PerformClick()
            End Sub,
            Sub(f) f.IMNU_Quitter.PerformClick())
        Dim db As String = d & "db/r.db"
        Assert.Equal("Fuite", PelvaDorTests.Valeur(db, "SELECT OBSA FROM ELEMENTS WHERE CODE='C1'"))
        Assert.Equal("AX", PelvaDorTests.Valeur(db, "SELECT TOUREFF FROM ELEMENTS WHERE CODE='C1'"))
        Assert.Equal("a.bmp;b.bmp", PelvaDorTests.Valeur(db, "SELECT IMAGES FROM ELEMENTS WHERE CODE='C1'"))
        ' The copy placed in photos/r keeps the source file's content.
        Assert.Equal("a", File.ReadAllText(d & "photos/r/a.bmp"))
        Assert.Equal("RAS", PelvaDorTests.Valeur(db, "SELECT OBSN FROM ELEMENTS WHERE CODE='C1'"))
    End Sub

    <Fact>
    Public Sub CaracteristiquesDuTypeSeulementEtTypeHorsTYPES()
        ' C3 gets type T9, which is absent from TYPES, and OPAUTOR 'C'; on C3 the characteristics
        ' button is expected disabled, while on C1 it stays enabled.
        Dim ligne = Jouer(Of FrmCaract)("PCB_Caract",
            Sub(c)
                Assert.Equal("Poids *", c.CTRLcaract1.Nom.Text)
                Assert.False(c.CtrLcaract2.Visible)
                c.CTRLcaract1.TXT.Text = "12"
                c.PCB_OK.PerformClick()
            End Sub,
            Sub(f)
                Assert.True(Ctl(Of Button)(f, "PCB_Caract").Enabled)
                f.PCB_Fin.PerformClick()
                Assert.Equal("C3", f.TXT_Code.Text)
                Assert.False(Ctl(Of Button)(f, "PCB_Caract").Enabled)
            End Sub, "UPDATE ELEMENTS SET OPAUTOR='C',TYPE='T9' WHERE CODE='C3'")
        ' CARACT is stored as position=value: Poids sits at POSITION 3, so the value 12 gives
        ' '3=12'.
        Assert.Equal("3=12", ligne("CARACT"))
    End Sub

    <Fact>
    Public Sub OperationsDeLaFamilleEtDuType()
        Dim ligne = Jouer(Of FrmOperations)("PCB_Operations",
            Sub(o)
                ' 'Pesée' (no type) and 'Recharge' (T1) are counted, and 'Vidange' of T2 is left
                ' out; Recharge is shown without its 'T1;' prefix.
                Assert.Equal("2", o.LBL_NB.Text)
                Assert.Equal("Recharge", o.CtrlCBL.PNL.Controls(1).Text)
                CType(o.CtrlCBL.PNL.Controls(1), CheckBox).Checked = True
                o.PCB_OK.PerformClick()
            End Sub, Sub(f) Assert.True(Ctl(Of Button)(f, "PCB_Operations").Enabled))
        ' Two operations are listed, with only the second checked, and the saved value expected is
        ' '01'.
        Assert.Equal("01", ligne("OPERA"))
    End Sub

    <Fact>
    Public Sub Stock()
        Dim ligne = Jouer(Of FrmStock)("PCB_Stock",
            Sub(s)
                s.NUD_Stock.Value = 5
                s.PCB_OK.PerformClick()
            End Sub, Sub(f) Assert.Equal("Stock(5)", Ctl(Of Button)(f, "PCB_Stock").Text))
        ' NBRE holds the entered count, and TOUREFF is expected to go from 'A' to 'AQ'.
        Assert.Equal("5", ligne("NBRE"))
        Assert.Equal("AQ", ligne("TOUREFF"))
    End Sub

    <Fact>
    Public Sub Deplacer()
        Dim ligne = Jouer(Of FrmLocalisation)("PCB_Move",
            Sub(l)
                Assert.Equal("S1", l.CBX_SITE.Text)
                l.CBX_Batiment.Text = "B2"
                l.PCB_OK.PerformClick()
            End Sub, Sub(f) Assert.Contains("B2 - ? - L1", f.TXT_Localisation.Text))
        Assert.Equal("B2", ligne("BATIMENT"))
        Assert.Equal("AD", ligne("TOUREFF"))
    End Sub

    <Fact>
    Public Sub RechercheDuLieu()
        ' '/l3' is expected to search by lieu regardless of case and to display C3, whose LIEU is
        ' 'L3'.
        Jouer(Of FrmEchange)("PCB_RechercheLoc",
            Sub(e)
                e.TXT_Code.Text = "/l3"
                e.PCB_OK.PerformClick()
            End Sub, Sub(f) Assert.Equal("C3", f.TXT_Code.Text))
    End Sub

    <Fact>
    Public Sub ChangementDeType()
        Dim ligne = Jouer(Of FrmTypeChange)("PCB_FamilleType",
            Sub(t)
                ' C1's current type T1 is expected to be preselected.
                Assert.Equal("T1", t.CBX_Type.SelectedItem)
                t.CBX_Type.SelectedItem = "T2"
                t.PCB_OK.PerformClick()
            End Sub, Sub(f) Assert.Equal("Extincteur / T2", f.LBL_FamilleType.Text))
        Assert.Equal("T2", ligne("TYPE"))
    End Sub

    <Fact>
    Public Sub EchangeDeCode()
        Dim ligne = Jouer(Of FrmEchange)("PCB_Echange",
            Sub(e)
                ' 'n1' is expected to be saved uppercased in NCODE, while C1 stays on screen.
                e.TXT_Code.Text = "n1"
                e.PCB_OK.PerformClick()
            End Sub, Sub(f) Assert.Equal("C1", f.TXT_Code.Text))
        Assert.Equal("N1", ligne("NCODE"))
    End Sub

    <Fact>
    Public Sub EntiteDeLaListeDuParametre()
        Dim ligne = Jouer(Of FrmEntite)("PCB_Entite",
            Sub(e)
                ' Only the two NUM 1 entities matching PARAMS ENTITE are expected, with C1's
                ' current 'Atelier' selected.
                Assert.Equal(2, e.CBX_Entites.Items.Count)
                Assert.Equal("Atelier", e.CBX_Entites.SelectedItem)
                e.CBX_Entites.SelectedItem = "Bureau"
                e.PCB_OK.PerformClick()
            End Sub, Sub(f) Assert.Equal("Service", f.PCB_Entite.Text))
        Assert.Equal("Bureau", ligne("ENTITE"))
        ' Changing the entity is expected to turn TOUREFF 'A' into 'AP'.
        Assert.Equal("AP", ligne("TOUREFF"))
    End Sub

End Class
