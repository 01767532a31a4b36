' Runs the main form's one-time start-up and recomputes its navigation state. The first activation
' leads to PremierChargement, which makes these calls in order: login, loadDB (PARAMS settings and
' version check), loadDBSystem (families, tags, images and entity label from the system
' databases), init_DBChamps (column lists), getNBElement (count and NUM bounds) and finally
' rafraichir. Results are passed through shared globals such as gParametres, gPPCTelvitia,
' Familles, TagFamilles, ImageFamilles, DBChamps and element, and through this form's counters.
' GestionMainControl then uses index, minElement, maxElement and the VALID field of the current
' element to decide which navigation buttons to show.
Imports Microsoft.WindowsCE.Forms
Imports PocketControl
Imports VBNorvato

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created and bound to this form in ConfigHWButton. Together with hwb4 to hwb6 they cover
    ''' application keys 1 to 6.
    ''' </summary>
    Private hwb1 As Microsoft.WindowsCE.Forms.HardwareButton
    Private hwb2 As Microsoft.WindowsCE.Forms.HardwareButton
    Private hwb3 As Microsoft.WindowsCE.Forms.HardwareButton

#Region " Windows Form Designer generated code "

    Public WithEvents PCB_Entite As System.Windows.Forms.Button
    Public WithEvents IMG_RFIDEchange As System.Windows.Forms.PictureBox
    Friend WithEvents PCB_Filtre As System.Windows.Forms.Button

#End Region

#Region "Declare Var"

    Private appDir As String
    Private maxElement As Integer
    Private minElement As Integer
    Private NBElement As Integer
    Private lastFamille As String

    ''' <summary>
    ''' ModeFiltre decides whether getNBElement adds getFiltre() to its count query.
    ''' PremierChargement resets both flags to False.
    ''' </summary>
    Private ModeRecherche As Boolean
    Private ModeFiltre As Boolean
    Private actuelFiltre As String
    Private actuelOrder As String

    ''' <summary>
    ''' nbVu starts at -1 and RealMaxNum at 0 in PremierChargement. RealMaxNum keeps the unfiltered
    ''' highest NUM read just after the first count.
    ''' </summary>
    Private nbVu As Integer
    Private RealMaxNum As Integer

    Private userLogin As String
    Private userPWD As String
    Private userDROIT As String

    ''' <summary>
    ''' Set True in Main_Load and cleared by the first Activated or Shown event, so
    ''' PremierChargement runs once.
    ''' </summary>
    Private firstLoad As Boolean

    Public pSound As PlaySound
    ''' <summary>
    ''' Initial back color of PCB_Filtre, captured in Main_Load before any change is made to it.
    ''' </summary>
    Private defColorButton As System.Drawing.Color
    Private hwb4 As Microsoft.WindowsCE.Forms.HardwareButton
    Private hwb5 As Microsoft.WindowsCE.Forms.HardwareButton
    Private hwb6 As Microsoft.WindowsCE.Forms.HardwareButton
    ''' <summary>
    ''' Time stamp initialised to Now() in Main_Load.
    ''' </summary>
    Public noDoubleKeyUp As Date

#End Region

    Private Sub ConfigHWButton()
        ' KeyPreview lets the form receive key events before the focused control does.
        Me.KeyPreview = True
        Me.hwb1 = New Microsoft.WindowsCE.Forms.HardwareButton()
        Me.hwb2 = New Microsoft.WindowsCE.Forms.HardwareButton()
        Me.hwb3 = New Microsoft.WindowsCE.Forms.HardwareButton()

        Me.hwb4 = New Microsoft.WindowsCE.Forms.HardwareButton()
        Me.hwb5 = New Microsoft.WindowsCE.Forms.HardwareButton()
        Me.hwb6 = New Microsoft.WindowsCE.Forms.HardwareButton()
        ' Assignments run in order, so one failure leaves the remaining buttons without an
        ' associated control or key. The message names the exception but no specific key.
        Try
            Me.hwb1.AssociatedControl = Me
            Me.hwb2.AssociatedControl = Me
            Me.hwb3.AssociatedControl = Me
            Me.hwb4.AssociatedControl = Me
            Me.hwb5.AssociatedControl = Me
            Me.hwb6.AssociatedControl = Me
            hwb1.HardwareKey = HardwareKeys.ApplicationKey1
            hwb2.HardwareKey = HardwareKeys.ApplicationKey2
            hwb3.HardwareKey = HardwareKeys.ApplicationKey3
            hwb4.HardwareKey = HardwareKeys.ApplicationKey4
            hwb5.HardwareKey = HardwareKeys.ApplicationKey5
            hwb6.HardwareKey = HardwareKeys.ApplicationKey6
        Catch ex As Exception
            MsgBox(ex.Message & " Vérifier que le bouton physique est utilisable dans ce pocket!")
        End Try
    End Sub

#Region "Events"
    Private Sub FrmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown
        ' Activated fires each time the form comes back, so the loading runs only once but the
        ' scanner is reactivated every time.
        ' Shown also calls it: without a window manager (Xvfb) Mono raises no Activated.
        If firstLoad Then
            firstLoad = False
            PremierChargement()
        End If
        ' Runs on every activation, after the one-time load, so a return from another screen
        ' resets the interface marker, the scanner, the focus and the start bar each time.
        InterfaceActive = "MAIN"

        monLecteurCodeBar.Activation()

        Me.TXT_Search.Focus()
        gStartBar.HideStartBar("MainActivate")
    End Sub

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Arms the one-time PremierChargement that the Activated and Shown handler triggers.
        firstLoad = True
        defColorButton = PCB_Filtre.BackColor
        IMG_RFIDEchange.Image = My.Resources.ScanEchange
        IMG_RFIDEchange.Visible = False

        ' The sound file path is appDir followed by "/pop.wav", with a forward slash, unlike the
        ' backslash image paths in loadDBSystem.
        pSound = New PlaySound(gPPCTelvitia.appDir & "/pop.wav")
        gStartBar.HideStartBar("MainLoad")

        affichageMode()
        ' Gives noDoubleKeyUp a starting value equal to the load time.
        noDoubleKeyUp = Now()
    End Sub
    ''' <summary>
    ''' Builds DBChamps, DBTypes and DBSizes from the fixed column lists, then appends each optional
    ''' column from the *New lists that really exists in the ELEMENTS table. It returns True even
    ''' when the connection fails, and in that case only the base columns are kept.
    ''' </summary>
    Private Function init_DBChamps() As Boolean
        Dim i As Integer

        'Gestion des colonnes de la base
        Dim updFields() As String = Split(LDBChampsNew, ",")
        Dim updTypes() As String = Split(LDBTypesNew, ",")
        Dim updSize() As String = Split(LDBSizesNew, ",")

        ' DBChamps, DBTypes and DBSizes stay parallel: index i describes the same column in all
        ' three arrays, and the *New lists must line up the same way.
        DBChamps = Split(LDBChamps, ",")
        DBTypes = Split(LDBTypes, ",")

        ' CInt throws if any entry of LDBSizes is not numeric.
        Dim sSizes() As String = Split(LDBSizes, ",")
        ReDim DBSizes(sSizes.Length - 1)
        For i = 0 To sSizes.Length - 1
            DBSizes(i) = CInt(sSizes(i))
        Next

        ' ajout des colonnes qui ne sont pas présentes


        Dim cDB As New SQLiteDBTools(gPPCTelvitia.dbName)
        If cDB.OpenConnexion() Then
            ' Each entry is parsed through ExtraInfo to pull out COLUMN_NAME. The sSizes array is
            ' reused to hold the upper-cased column names.
            Dim aDBInfos() As String = cDB.getColumns("ELEMENTS", "COLUMN_NAME")

            If Not aDBInfos Is Nothing Then
                Dim dbInfo As New ExtraInfo

                ReDim sSizes(aDBInfos.Length - 1)
                For i = 0 To aDBInfos.Length - 1
                    dbInfo.Total = aDBInfos(i)
                    sSizes(i) = dbInfo.Value("COLUMN_NAME").ToUpper
                Next

                For i = 0 To updFields.Length - 1
                    ' The match is case-sensitive against upper-case names, so the entries in
                    ' LDBChampsNew must be upper-case to be found. Example: "POIDS" present in the
                    ' table adds one slot to each of the three arrays.
                    If Array.IndexOf(sSizes, updFields(i), 0, sSizes.Length) > -1 Then
                        'le champs est présent côté PC


                        ReDim Preserve DBChamps(DBChamps.Length)
                        DBChamps(DBChamps.Length - 1) = updFields(i)

                        ReDim Preserve DBTypes(DBTypes.Length)
                        DBTypes(DBTypes.Length - 1) = updTypes(i)

                        ReDim Preserve DBSizes(DBSizes.Length)
                        DBSizes(DBSizes.Length - 1) = CInt(updSize(i))

                    End If
                Next

            End If
            cDB.CloseConnexion()
        End If

        Return True
    End Function
    ''' <summary>
    ''' Runs the full start-up chain. A database that will not open exits without disabling KBD_Main
    ''' or calling Activate. A missing database, or empty parameters, opens DBExplorateur instead.
    ''' </summary>
    Public Sub PremierChargement()

        ' Resets the navigation and search state first, so a repeated call starts from the first
        ' element with no filter and sorts by NUM.
        Me.lastFamille = ""
        Me.index = 0
        Me.nbVu = -1
        Me.RealMaxNum = 0
        Me.maxElement = 0
        Me.minElement = 0
        Me.NBElement = 0

        Me.TXT_Search.Text = ""

        Me.ModeRecherche = False
        Me.ModeFiltre = False

        Me.actuelFiltre = ""
        Me.actuelOrder = " [NUM] ASC"

        ' Opening and closing once only checks that the file is usable, before login queries it.
        If IO.File.Exists(gPPCTelvitia.dbName) Then
            Dim vdb As New SQLiteDBTools(gPPCTelvitia.dbName)
            If Not vdb.OpenConnexion() Then
                Exit Sub
            End If
            vdb.CloseConnexion()

            ' Login 
            If Me.login() Then
                ' Chargement de la DB et paramètres éventuels
                If loadDB() Then

                    ' Gestion des bases systemes
                    ' ppcsysr.db pour la base principale
                    ' ppcsysm.db pour la base cadencée
                    If gParametres.isMaintenance Then
                        ' In maintenance mode only the scheduled system base is loaded. Otherwise
                        ' the main system base loads first and ppcsysm.db is then appended as the
                        ' secondary source, if that file exists.
                        gPPCTelvitia.sysDBName = gPPCTelvitia.appDir & "ppcsysm.db"
                        loadDBSystem()
                    Else
                        gPPCTelvitia.sysDBName = gPPCTelvitia.appDir & "ppcsysr.db"
                        loadDBSystem()
                        loadDBSystem(gPPCTelvitia.appDir & "ppcsysm.db")
                    End If

                    ' Removes the item before adding it, so repeated loads never show the
                    ' supervisor entry twice. The Catch covers the case where the item is not yet
                    ' in the menu.
                    If gPPCTelvitia.optSuperviseur = "1" Then
                        Try
                            Me.IMNU_Options.MenuItems.Remove(Me.MNU_Superviseur)
                        Catch ex As Exception
                        End Try

                        Me.IMNU_Options.MenuItems.Add(Me.MNU_Superviseur)
                    End If

                    init_DBChamps()

                    ' element holds one string per entry of DBChamps, so init_DBChamps must run
                    ' first or the optional columns get no slot.
                    ReDim element(DBChamps.Length - 1)
                    Dim i As Integer
                    For i = 0 To element.Length - 1
                        element(i) = ""
                    Next

                    getNBElement()
                    ' Taken before any filter is applied, so RealMaxNum is the highest NUM of the
                    ' whole tour.
                    Me.RealMaxNum = Me.maxElement

                    ' Chargement des images de familles...
                    loadImageFamilles()

                    rafraichir(0)
                Else
                    MsgBox("Cette base de donnée est vide ou des paramètres sont manquantes.")
                    DBExplorateur()
                End If
            Else
                ' A failed or cancelled login sets the form result to No instead of loading data.
                DialogResult = Windows.Forms.DialogResult.No
            End If
        Else
            ' la base PDA n'existe pas... Impossible!
            Me.DBExplorateur()
        End If
        Me.KBD_Main.Enabled = False
        Me.Activate()
    End Sub                      ' déclenche le chargement de la base et les données paramètres
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
    End Sub
    Private Sub ScanButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScanButton.Click
        monLecteurCodeBar.Scan()
    End Sub
#End Region

    ''' <summary>
    ''' Fills NBElement, minElement and maxElement from one aggregate query. All three are reset to
    ''' 0 first, so a failed connection or an empty result leaves zeros.
    ''' </summary>
    Private Sub getNBElement()
        Dim NBSQL As String
        Dim _SQL As String

        ' Always excludes rows whose TOUREFF contains "B", while keeping rows where TOUREFF is
        ' NULL.
        NBSQL = " ([TOUREFF] NOT LIKE '%B%' OR [TOUREFF] IS NULL) "

        _SQL = "SELECT COUNT(NUM),MAX(NUM),MIN(NUM) FROM [ELEMENTS]"
        If Me.ModeFiltre Then
            Dim unFiltre As String = getFiltre()
            If unFiltre <> "" Then
                ' Example: filter "[FAM]='X'" gives "... WHERE [FAM]='X' AND ( [TOUREFF] NOT LIKE
                ' ...)". With no filter, the TOUREFF clause becomes the only WHERE condition.
                _SQL &= " WHERE " & unFiltre
            End If
        End If

        If _SQL.IndexOf("WHERE") > 0 Then
            _SQL &= " AND " & NBSQL
        Else
            _SQL &= " WHERE " & NBSQL
        End If
        If Me.actuelOrder <> "" Then
            _SQL &= " ORDER by " & Me.actuelOrder
        End If

        Me.NBElement = 0
        Me.minElement = 0
        Me.maxElement = 0

        Dim cDB As New SQLiteDBTools(gPPCTelvitia.dbName)

        If Not cDB.OpenConnexion() Then
            Exit Sub
        End If

        If Not cDB.ExecuteSimpleSQL(_SQL) Is Nothing Then
            If cDB.dr.Read Then
                Me.NBElement = Convert.ToInt32(cDB.dr.Item(0))
                ' MAX and MIN are NULL when no row matches, so the bounds stay 0 while COUNT reads
                ' 0.
                If Not Convert.IsDBNull(cDB.dr.Item(1)) Then
                    Me.maxElement = Convert.ToInt32(cDB.dr.Item(1))
                End If

                If Not Convert.IsDBNull(cDB.dr.Item(2)) Then
                    Me.minElement = Convert.ToInt32(cDB.dr.Item(2))
                End If
            End If
            cDB.dr.Close()
        End If

        cDB.CloseConnexion()
    End Sub
    ''' <summary>
    ''' Called without an argument, it rebuilds Familles and TagFamilles from
    ''' gPPCTelvitia.sysDBName. Called with a path, it appends that file's families after the
    ''' existing ones and records where they begin.
    ''' </summary>
    Private Sub loadDBSystem(Optional ByVal dbPPCSysMSecondaire As String = "")
        Dim sImgName As String
        'Lecture de la base systeme pour compléter informations et images
        Dim j As Integer
        Dim dSysDB As SQLiteDBTools
        Dim nbFamillesSecondaires As Integer
        Dim entiteNum As Long

        Dim isSysDBSecondaire As Boolean = False
        If dbPPCSysMSecondaire <> "" Then
            'on charge les valeurs de la base secondaire

            If Not IO.File.Exists(dbPPCSysMSecondaire) Then
                Exit Sub
            Else
                isSysDBSecondaire = True
                gParametres.hasPPCSysMSecondaire = True
                gPPCTelvitia.sysDBNameSecondaire = dbPPCSysMSecondaire
                ' Example: with 4 primary families (indices 0 to 3), the secondary ones start at
                ' index 4.
                gPPCTelvitia.sysDBSecondaireIndex = UBound(Familles) + 1
            End If

        Else
            ' The arrays restart with one empty slot. Index 0 is overwritten by the first valid
            ' row, and stays empty if the table has none.
            ReDim Familles(0)
            ReDim TagFamilles(0)
            isSysDBSecondaire = False

            dbPPCSysMSecondaire = gPPCTelvitia.sysDBName
            gParametres.hasPPCSysMSecondaire = False
            gPPCTelvitia.sysDBNameSecondaire = ""
            gPPCTelvitia.sysDBSecondaireIndex = -1
        End If

        dSysDB = New SQLiteDBTools(dbPPCSysMSecondaire)
        If Not dSysDB.OpenConnexion() Then
            MsgBox("Connexion impossible à la base systeme " & dbPPCSysMSecondaire)
            MsgBox(dSysDB.DBError)
            dSysDB = Nothing
            Exit Sub
        End If


        Dim sSQLDQL As String = "SELECT [NOM],[TAG] FROM [FAMILLES] ORDER BY [NOM] ASC"

        If Not dSysDB.ExecuteSimpleSQL(sSQLDQL) Is Nothing Then
            If gPPCTelvitia.sysDBNameSecondaire <> "" Then
                ' sysDBNameSecondaire is cleared on a primary call and set on a secondary one, so
                ' this picks the first free index for the rows read.
                nbFamillesSecondaires = UBound(Familles) + 1
            Else
                nbFamillesSecondaires = 0
            End If
            While dSysDB.dr.Read
                ' Rows with a NULL name or tag are skipped without taking a slot, which keeps
                ' Familles and TagFamilles aligned by index.
                If Not (dSysDB.dr.IsDBNull(0) OrElse dSysDB.dr.IsDBNull(1)) Then
                    ReDim Preserve Familles(nbFamillesSecondaires)
                    ReDim Preserve TagFamilles(nbFamillesSecondaires)
                    Familles(nbFamillesSecondaires) = dSysDB.dr.Item("NOM").ToString()
                    TagFamilles(nbFamillesSecondaires) = dSysDB.dr.Item("TAG").ToString()
                    nbFamillesSecondaires += 1
                End If
            End While
            dSysDB.dr.Close()
        End If

        If isSysDBSecondaire Then
            ' A secondary load replaces newFamilles with "Point" followed by every known tag. A
            ' primary load fills it only when PARAMS gave no value.
            gParametres.newFamilles = "Point," & Join(TagFamilles, ",")
        ElseIf gParametres.newFamilles = "" Then
            gParametres.newFamilles = Join(TagFamilles, ",")
        End If

        ' Only an entity that parses as a Long is looked up. Anything else resets the button to
        ' "Entité" and disables it.
        If gParametres.entite <> "" Then
            'chargement entité
            If Long.TryParse(gParametres.entite, entiteNum) AndAlso Not dSysDB.ExecuteSimpleSQL("SELECT [NOM] FROM [ENTITELABELS] WHERE [NUM]=" & entiteNum.ToString()) Is Nothing Then
                If dSysDB.dr.Read Then
                    If Not Convert.IsDBNull(dSysDB.dr.Item("NOM")) Then
                        PCB_Entite.Text = CType(dSysDB.dr.Item("NOM"), String)
                    End If
                End If
                dSysDB.dr.Close()
                PCB_Entite.Enabled = True
            Else
                PCB_Entite.Text = "Entité"
                PCB_Entite.Enabled = False
            End If
        Else
            PCB_Entite.Enabled = False
        End If

        dSysDB.CloseConnexion()
        dSysDB = Nothing
        'Chargement des Images de familles
        Dim aTagFamillesNew() As String = Split(gParametres.newFamilles, ",")

        ' Images are rebuilt for every tag on each call, so the secondary call also reloads the
        ' primary images. Only tags listed in newFamilles get one: .bmp first, then .gif, then
        ' Defaut.bmp, else Nothing. The files are read through IO.File, which follows the
        ' backslash paths under Mono (GDI+ given a path opens it by itself and does not).
        ReDim ImageFamilles(TagFamilles.Length - 1)
        For j = 0 To TagFamilles.Length - 1

            If Array.IndexOf(aTagFamillesNew, TagFamilles(j), 0, aTagFamillesNew.Length) > -1 Then
                sImgName = (gPPCTelvitia.appDir & "images\" & TagFamilles(j))
                If IO.File.Exists(sImgName & ".bmp") Then
                    Dim bm As New System.Drawing.Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(sImgName & ".bmp")))
                    ImageFamilles(j) = bm
                ElseIf IO.File.Exists(sImgName & ".gif") Then
                    Dim bm As New System.Drawing.Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(sImgName & ".gif")))
                    ImageFamilles(j) = bm
                Else
                    If IO.File.Exists(gPPCTelvitia.appDir & "images\Defaut.bmp") Then
                        Dim bm As New System.Drawing.Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(gPPCTelvitia.appDir & "images\Defaut.bmp")))
                        ImageFamilles(j) = bm
                    Else
                        ImageFamilles(j) = Nothing
                    End If
                End If
            Else
                ImageFamilles(j) = Nothing
            End If
        Next
        ' Built from the primary system base even when this call loaded the secondary one.
        scanDbSysProp = New ScanDBProperties(gPPCTelvitia.sysDBName)
        scanDbSysProp.loadInfos()
    End Sub


    ''' <summary>
    ''' Loads every PARAMS row into gParametres after clearing it. The base counts as usable only
    ''' when the General parameter is non-empty. It also warns when the tour's version is newer than
    ''' the application.
    ''' </summary>
    Private Function loadDB() As Boolean
        Dim baseUtilisable As Boolean = False

        Dim dOpt As New SQLiteDBTools(gPPCTelvitia.dbName)

        'on recherche les paramètres de la base

        If Not dOpt.OpenConnexion() Then
            dOpt = Nothing
            MsgBox("Connexion impossible à la base de donnée ")
            Return False
        End If

        If Not dOpt.ExecuteSimpleSQL("SELECT [PARAM],[VALEUR] FROM [PARAMS] WHERE [PARAM] NOTNULL AND [VALEUR] NOTNULL") Is Nothing Then
            ' pour chaque enregistrement on verifie si le Paramètre est dans la liste des tags lisible
            gParametres.unload()
            While dOpt.dr.Read
                gParametres.load(CStr(dOpt.dr.Item("PARAM")), CStr(dOpt.dr.Item("VALEUR")))
            End While

            dOpt.dr.Close()
            ' Or evaluates both sides, so this relies on comparing Nothing with "" being True in
            ' VB. Either case marks the base unusable.
            If gParametres.General Is Nothing Or gParametres.General = "" Then
                baseUtilisable = False
            Else
                baseUtilisable = True
            End If

            'gestion version
            Dim Version As String = checkVersionDB()
            If Version <> "" Then
                ' Compares major numbers only. Example: tour version "14" with appVersion "12.3"
                ' compares 14 to 12 and shows the warning. Both CLng calls throw on non-numeric
                ' text.
                If CLng(Version) > CLng(gPPCTelvitia.appVersion.Substring(0, gPPCTelvitia.appVersion.IndexOf("."))) Then
                    MsgBox("Vous devez mettre à jour l'application PELVADOR car cette tournée est d'une version plus récente.")
                End If
            End If
        Else
            baseUtilisable = False
        End If
        dOpt.CloseConnexion()
        dOpt = Nothing
        Return baseUtilisable
    End Function         ' Charge la Table Parms  en cours par les informations
    ''' <summary>
    ''' Returns the cached version when PARAMS already had one. Otherwise it decides a value, stores
    ''' it in PARAMS and caches it, so later calls skip the database.
    ''' </summary>
    Private Function checkVersionDB() As String
        If gParametres.version <> "" Then Return gParametres.version

        ' A tour that already has validated elements is given version 10. A tour with none yet
        ' takes the application's major version, the text before the first dot.
        Dim Version As String = "10"

        Dim dOpt As New SQLiteDBTools(gPPCTelvitia.dbName)

        If Not dOpt.OpenConnexion() Then
            dOpt = Nothing
            MsgBox("Connexion impossible à la base de donnée ")
            Return ""
        End If

        If Not dOpt.ExecuteSimpleSQL("SELECT COUNT([VALID]) FROM [ELEMENTS] WHERE [VALID]='Y'") Is Nothing Then
            If dOpt.dr.Read Then
                If CLng(dOpt.dr.Item(0)) = 0 Then
                    Version = gPPCTelvitia.appVersion.Substring(0, gPPCTelvitia.appVersion.IndexOf("."))
                End If
            End If

            dOpt.dr.Close()

            ' Quotes are doubled so the value stays a single SQL string literal.
            dOpt.ExecuteSimpleSQL("INSERT INTO [PARAMS] (PARAM,VALEUR) VALUES ('VERSION','" & Version.Replace("'", "''") & "')")
            gParametres.version = Version
        End If
        dOpt.CloseConnexion()
        dOpt = Nothing
        Return Version
    End Function
    ''' <summary>
    ''' Asks for credentials only when the USERS table has at least one name. It first tries the
    ''' remembered UserLog and userPWD silently, then falls back to the login dialog. Cancelling the
    ''' dialog returns False.
    ''' </summary>
    Private Function login() As Boolean
        Dim dOpt As SQLiteDBTools
        Dim loginOK As Boolean
        Dim nmbUsers As Long = 0

        ' on vérifie si on est en mode SUpErvieur
        dOpt = New SQLiteDBTools(gPPCTelvitia.dbName)

        If Not dOpt.ExecuteSimpleSQL("SELECT COUNT(NOM) FROM USERS") Is Nothing Then
            If dOpt.dr.Read Then
                nmbUsers = CLng(dOpt.dr.Item(0))
            End If
            dOpt.dr.Close()
        End If
        dOpt.CloseConnexion()

        ' A table that cannot be read leaves nmbUsers at 0, which skips authentication.
        If nmbUsers > 0 Then
            Dim erreurLogin As Boolean = False
            fLogin = Nothing
            fLogin = New FrmLogin(UserLog, True)
            fLogin.MotPasse = False

            If UserLog <> "" Then
                ' A failed silent attempt shows "Login incorrect" and then opens the dialog. An
                ' empty UserLog opens the dialog with no message.
                If fLogin.TestLogin(UserLog, Me.userPWD) Then
                    Me.userLogin = UserLog
                    Me.userDROIT = fLogin.DROIT
                    loginOK = True
                Else
                    erreurLogin = True
                    MsgBox("Login incorrect")
                End If
            Else
                erreurLogin = True
            End If

            If erreurLogin Then
                loginOK = False
                If fLogin.ShowDialog = Windows.Forms.DialogResult.OK Then
                    UserLog = fLogin.TXT_Login.Text
                    Me.userLogin = UserLog
                    Me.userPWD = fLogin.TXT_PWD.Text
                    Me.userDROIT = fLogin.DROIT
                    loginOK = True
                End If
            End If
            fLogin = Nothing
        Else
            ' With no users defined, the current UserLog is accepted as is and no rights are read.
            Me.userLogin = UserLog
            loginOK = True
        End If
        Return loginOK
    End Function            ' control l'appel de FrmLogin  si un SUPERVISEur
    ''' <summary>
    ''' Shows all four navigation buttons, then hides them at the bounds. Example: with index equal
    ''' to minElement, Début and Précédent are hidden.
    ''' </summary>
    Private Sub GestionMainControl()
        PCB_Debut.Visible = True
        PCB_Precedent.Visible = True
        PCB_Fin.Visible = True
        PCB_Suivant.Visible = True


        If Me.index = minElement Then
            PCB_Debut.Visible = False
            PCB_Precedent.Visible = False
        End If

        If Me.index = maxElement Then
            PCB_Fin.Visible = False
            PCB_Suivant.Visible = False
        End If

        ' element must already hold the current record and contain a VALID column. Otherwise
        ' GetIndexOfChamps and CompareTo decide the outcome.
        If element(GetIndexOfChamps("VALID")).CompareTo("Y") = 0 Then
            Me.IMG_Valid.Visible = True
        Else
            Me.IMG_Valid.Visible = False
            ' In ordered mode, forward navigation stays hidden until the current element is
            ' validated.
            If gParametres.isOrdonner Then
                PCB_Fin.Visible = False
                PCB_Suivant.Visible = False
            End If
        End If

        CHK_Supprimer.Enabled = gParametres.isSupprimable

        ' The form title becomes the database file name without folder or extension.
        Me.Text = IO.Path.GetFileNameWithoutExtension(gPPCTelvitia.dbName)

    End Sub

End Class
