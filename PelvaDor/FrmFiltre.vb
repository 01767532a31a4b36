' Shows a filter dialog over the ELEMENTS table of the SQLite database named by
' gPPCTelvitia.dbName, and turns the user's choices into SQL WHERE fragments. Load fills the
' family and site lists once per isLoaded cycle. Each selection in the chain site, building,
' level, zone, place clears every lower list and requeries it, constrained by the selections above
' it. getFiltre builds LIKE conditions from the typed text plus the validity check boxes, and
' getFiltreSelection builds exact conditions from selected indices. OK closes the dialog only when
' the getFiltre conditions match at least one row; Clean and Cancel reset isLoaded so the next
' Load rebuilds the lists.
Imports VBNorvato

Public Class FrmFiltre

    ''' <summary>
    ''' While False, Load rebuilds every list; Load sets it True at its end, and Clean and both
    ''' cancel handlers set it back to False.
    ''' </summary>
    Public isLoaded As Boolean = False
    ''' <summary>
    ''' Family tag given to the constructor; Load compares each family tag read from the database
    ''' against it.
    ''' </summary>
    Public dTagFamille As String
    ''' <summary>
    ''' Default site, building and level; PIC_SetLocal_Click copies them into the combo texts. There
    ''' is no default for zone or place.
    ''' </summary>
    Public dSite As String
    Public dBatiment As String
    Public dNiveau As String

    'permet de verifier si la variable gStartBar est defini pour eviter une erreur quand on arrive sur l'ecran de saisie avant l'ecran de choix
    Private sdBatiment As Boolean
    Private sdNiveau As Boolean

    ''' <summary>
    ''' When True, every query in the form adds [VALID]='Y' and Load hides both validity check
    ''' boxes.
    ''' </summary>
    Private ValidOnly As Boolean

    ''' <summary>
    ''' Set True by the constructor so initialControlSize scales the controls only once per
    ''' instance; scaling twice would multiply sizes and positions again.
    ''' </summary>
    Private firstTimeResize As Boolean


    ''' <summary>
    ''' Only stores the defaults; the database is first read in the Load handler. ValideUniquement
    ''' defaults to False.
    ''' </summary>
    Sub New(ByVal defTagFamille As String, ByVal defSite As String, ByVal defBatiment As String, ByVal defNiveau As String, Optional ByVal ValideUniquement As Boolean = False)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        dTagFamille = defTagFamille
        dSite = defSite
        dBatiment = defBatiment
        dNiveau = defNiveau
        Me.ValidOnly = ValideUniquement
        Me.firstTimeResize = True

    End Sub

    ' {*************************************************************************
    ' Procédure.............: resizeControl
    ' Date de création......: 08/09/2010
    ' Modifiée par..........:
    ' Date de modification..:
    ' Description...........: Redimensionne les contrôles.
    '
    '*************************************************************************}
    Private Function resizeControl(ByVal ctrl As Control) As Boolean
        Try
            ' Scale factors against a 240 by 294 design size. On a 480 by 588 form both factors
            ' are 2, so a 100 by 20 control at (10, 30) becomes 200 by 40 at (20, 60).
            Dim ResParX As Double = Me.Width / 240
            Dim ResParY As Double = Me.Height / 294
            ' CInt rounds to the nearest integer, so factors that are not whole numbers can shift
            ' sizes by a pixel.
            ctrl.Size = New Size(CInt(ctrl.Width * ResParX), CInt(ctrl.Height * ResParY))
            ctrl.Location = New Point(CInt(ctrl.Left * ResParX), CInt(ctrl.Top * ResParY))
        Catch ex As Exception
            ' Any exception yields False and leaves the control as it was; initialControlSize
            ' ignores the result.
            Return False
        End Try
        Return True
    End Function

    ' {*************************************************************************
    ' Procédure.............: initialControlSize
    ' Date de création......: 08/09/2010
    ' Modifiée par..........:
    ' Date de modification..:
    ' Description...........: initialisation des tailles de contrôle du formulaire.
    '
    '*************************************************************************}
    Private Function initialControlSize() As Boolean
        ' Each listed control is scaled exactly once, on the first Load of this instance.
        If Me.firstTimeResize Then
            resizeControl(LBL_Title)
            resizeControl(LBL_Famille)
            resizeControl(LBL_TYPE)
            resizeControl(LBL_Site)
            resizeControl(LBL_Batiment)
            resizeControl(LBL_Niveau)
            resizeControl(LBL_Zone)
            resizeControl(LBL_Lieu)

            resizeControl(LBL_Element)

            resizeControl(CBX_Famille)
            resizeControl(CBX_Type)
            resizeControl(CBX_Site)
            resizeControl(CBX_Batiment)
            resizeControl(CBX_Niveau)
            resizeControl(CBX_Zone)
            resizeControl(CBX_Lieu)

            resizeControl(CHK_NonVu)
            resizeControl(CHK_vu)

            resizeControl(PIC_SetLocal)
            resizeControl(PCB_Cancel)
            resizeControl(PCB_Clean)
            resizeControl(PCB_OK)

        End If
        ' Cleared outside the If, so every later Load skips the scaling.
        Me.firstTimeResize = False
    End Function

    Private Sub FrmFiltre_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Sets the global interface marker and hides the start bar while this form is active;
        ' Deactivate shows the bar again.
        InterfaceActive = "FILTRE"
        gStartBar.HideStartBar("")
    End Sub

    Private Sub FrmFiltre_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        gStartBar.ShowStartBar()
    End Sub

    Private Sub FrmFiltre_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Runs on every Load, even when the lists are kept, so the button always starts with its
        ' normal image, the same one MouseUp restores.
        PIC_SetLocal.Image = CType(My.Resources.rependreloc.Clone, System.Drawing.Image)

        ' The lists are rebuilt only on the first Load or after Clean or Cancel.
        If isLoaded = False Then

            ' Captures the current choices so they can be put back once the lists are refilled. If
            ' reading fails, the Try swallows it: AncTagfam keeps 0 and the strings stay empty.
            Dim AncTagfam As Integer
            Dim ancType As String = ""
            Dim ancSite As String = ""
            Dim AncBat As String = ""
            Dim ancNiv As String = ""
            Dim ancZone As String = ""
            Dim ancLieu As String = ""

            Try
                AncTagfam = CBX_Famille.SelectedIndex
                ancType = CBX_Type.Text
                ancSite = CBX_Site.Text
                AncBat = CBX_Batiment.Text
                ancNiv = CBX_Niveau.Text
                ancZone = CBX_Zone.Text
                ancLieu = CBX_Lieu.Text
            Catch ex As Exception
            End Try

            ' Only the site list is refilled here; the lower location lists are filled later by
            ' the selection handlers.
            CBX_Site.Items.Clear()
            ' The blank first entry means "no site". Selecting index 0 clears the lower levels,
            ' and getFiltreSelection only filters on an index above 0.
            CBX_Site.Items.Add("")

            CBX_Famille.Items.Clear()
            CBX_Type.Items.Clear()

            ' If the connection fails, the Sub exits before isLoaded is set and before
            ' initialControlSize, so the next Load tries again.
            Dim db As New SQLiteDBTools(gPPCTelvitia.dbName)
            If db.OpenConnexion = False Then
                MsgBox("Connexion impossible à la base")
                Exit Sub
            End If

            Dim strQuery As String
            Dim infoSelected As ExtraInfo

            'on verifie si l'utilisateur a demandé uniquement les elements validés
            If ValidOnly Then
                ' Distinct non-null family tags in ascending order; the second query differs only
                ' by the validity constraint.
                strQuery = "SELECT DISTINCT [FAM] FROM [ELEMENTS] WHERE [VALID]='Y' AND [FAM] NOT NULL ORDER BY [FAM] ASC"
            Else
                strQuery = "SELECT DISTINCT [FAM] FROM [ELEMENTS] WHERE [FAM] NOT NULL ORDER BY [FAM] ASC"
            End If

            If db.ExecuteSimpleSQL(strQuery) IsNot Nothing Then
                Dim field As String
                Dim infoValue As ExtraInfo
                Dim index As Integer
                Do While db.dr.Read
                    field = CStr(db.dr.Item(0))
                    ' Tags not found in TagFamilles are skipped, so the list holds only known
                    ' families.
                    index = Array.IndexOf(TagFamilles, field, 0, TagFamilles.Length)
                    If index >= 0 Then
                        ' The entry keeps the display name from Familles at the same index under
                        ' "NOM" and the raw tag under "TAG"; later queries read "TAG".
                        infoValue = New ExtraInfo
                        infoValue.ID = "NOM"
                        infoValue.Value("NOM") = Familles(index)
                        infoValue.Value("TAG") = field
                        CBX_Famille.Items.Add(infoValue)
                        ' A tag equal to dTagFamille is remembered in infoSelected.
                        If field.CompareTo(dTagFamille) = 0 Then
                            infoSelected = infoValue
                        End If
                    End If
                Loop
                db.dr.Close()
            End If

            ' More than one family gets a blank entry at index 0, meaning no family, and it is
            ' selected. Exactly one family is selected directly and its types are loaded here.
            ' None hides both the family and type combos.
            If CBX_Famille.Items.Count > 1 Then
                CBX_Famille.Items.Insert(0, "")
                ' Selecting index 0 raises SelectedIndexChanged; with more than one item, that
                ' handler empties CBX_Type.
                CBX_Famille.SelectedIndex = 0
            ElseIf CBX_Famille.Items.Count = 1 Then
                ' With a single family, index 0 is a real family. Both filter builders test
                ' SelectedIndex > 0, so they add no family condition in this case.
                CBX_Famille.SelectedIndex = 0
                infoSelected = CType(CBX_Famille.SelectedItem, ExtraInfo)
                Dim strQueryTypes As String

                If ValidOnly Then
                    ' Single quotes are doubled so a tag such as L'A becomes L''A inside the SQL
                    ' literal. In this path no blank entry is put at the head of CBX_Type.
                    strQueryTypes = "SELECT DISTINCT [TYPE] FROM [ELEMENTS] WHERE [TYPE] NOT NULL AND [VALID]='Y' AND [FAM]='" & Replace(infoSelected.Value("TAG"), "'", "''") & "' ORDER BY [TYPE] ASC"
                Else
                    strQueryTypes = "SELECT DISTINCT [TYPE] FROM [ELEMENTS] WHERE [TYPE] NOT NULL AND [FAM]='" & Replace(infoSelected.Value("TAG"), "'", "''") & "' ORDER BY [TYPE] ASC"
                End If

                If db.ExecuteSimpleSQL(strQueryTypes) IsNot Nothing Then

                    Do While db.dr.Read
                        CBX_Type.Items.Add(CStr(db.dr.Item(0)))
                    Loop

                    db.dr.Close()
                End If
            Else
                CBX_Famille.Visible = False
                CBX_Type.Visible = False
            End If

            Dim strQuerySites As String

            If ValidOnly Then
                ' NOTNULL is SQLite's postfix form of NOT NULL, so both site queries keep only
                ' non-null sites.
                strQuerySites = "SELECT DISTINCT [SITE] FROM [ELEMENTS] WHERE [VALID]='Y' AND [SITE] NOTNULL ORDER BY [SITE] ASC"
            Else
                strQuerySites = "SELECT DISTINCT [SITE] FROM [ELEMENTS] WHERE [SITE] NOT NULL ORDER BY [SITE] ASC"
            End If

            If db.ExecuteSimpleSQL(strQuerySites) IsNot Nothing Then

                Do While db.dr.Read
                    CBX_Site.Items.Add(CStr(db.dr.Item(0)))
                Loop

                db.dr.Close()
            End If

            db.CloseConnexion()

            ' Set before the choices are restored, so later Loads skip the whole rebuild.
            isLoaded = True
            ' A value of -1 means no family was selected before the rebuild.
            If AncTagfam > -1 Then
                CBX_Famille.SelectedIndex = AncTagfam
            End If

            ' Text is restored for the other combos; on a fresh instance all of these are empty
            ' strings.
            CBX_Type.Text = ancType
            CBX_Site.Text = ancSite
            CBX_Batiment.Text = AncBat
            CBX_Niveau.Text = ancNiv
            CBX_Zone.Text = ancZone
            CBX_Lieu.Text = ancLieu

            If ValidOnly Then
                CHK_NonVu.Visible = False
                CHK_vu.Visible = False
            End If

        End If
        ' Called on every Load; only the first call changes anything.
        initialControlSize()
    End Sub

    ''' <summary>
    ''' Builds exact equality conditions from selected list entries only; typed text that selects no
    ''' entry is ignored. A type is considered only when a family is chosen. Conditions are joined
    ''' with AND and have no WHERE keyword. Example: family tag EL and site S1 give " [FAM] = 'EL'
    ''' AND [SITE] = 'S1' ". With nothing chosen it returns "".
    ''' </summary>
    Function getFiltreSelection() As String
        Dim valideFiltre As String = ""

        'verifie si une famille de type est renseigné
        If CBX_Famille.SelectedIndex > 0 Then
            Dim infoSelec As ExtraInfo = CType(CBX_Famille.SelectedItem, ExtraInfo)
            If valideFiltre <> "" Then
                valideFiltre &= " AND [FAM] = '" & Replace(infoSelec.Value("TAG"), "'", "''") & "' "
            Else
                valideFiltre = " [FAM] = '" & Replace(infoSelec.Value("TAG"), "'", "''") & "' "
            End If
            If CBX_Type.SelectedIndex > 0 Then
                If valideFiltre <> "" Then
                    valideFiltre &= " AND [TYPE] = '" & Replace(CBX_Type.SelectedItem.ToString, "'", "''") & "' "
                Else
                    valideFiltre = " [TYPE] = '" & Replace(CBX_Type.SelectedItem.ToString, "'", "''") & "' "
                End If
            End If
        End If

        ' verifie si une ou plusieurs autres elements de localisations sont renseignes
        If CBX_Site.SelectedIndex > 0 Then
            If valideFiltre <> "" Then
                valideFiltre &= " AND [SITE] = '" & Replace(CBX_Site.SelectedItem.ToString, "'", "''") & "' "
            Else
                valideFiltre = " [SITE] = '" & Replace(CBX_Site.SelectedItem.ToString, "'", "''") & "' "
            End If
        End If
        ' Verification de Batiment
        If CBX_Batiment.SelectedIndex > 0 Then

            If valideFiltre <> "" Then
                valideFiltre &= " AND [BATIMENT] = '" & Replace(CBX_Batiment.SelectedItem.ToString, "'", "''") & "' "
            Else
                valideFiltre = " [BATIMENT] = '" & Replace(CBX_Batiment.SelectedItem.ToString, "'", "''") & "' "
            End If


        End If

        ' verification niveau
        If CBX_Niveau.SelectedIndex > 0 Then

            If valideFiltre <> "" Then
                valideFiltre &= " AND [NIVEAU] = '" & Replace(CBX_Niveau.SelectedItem.ToString, "'", "''") & "' "
            Else
                valideFiltre = " [NIVEAU] = '" & Replace(CBX_Niveau.SelectedItem.ToString, "'", "''") & "' "
            End If


        End If

        ' verification Zone
        If CBX_Zone.SelectedIndex > 0 Then

            If valideFiltre <> "" Then
                valideFiltre &= " AND [ZONE] = '" & Replace(CBX_Zone.SelectedItem.ToString, "'", "''") & "' "
            Else
                valideFiltre = " [ZONE] = '" & Replace(CBX_Zone.SelectedItem.ToString, "'", "''") & "' "
            End If


        End If


        ' Place, the last level of the location chain.
        If CBX_Lieu.SelectedIndex > 0 Then

            If valideFiltre <> "" Then
                valideFiltre &= " AND [LIEU] = '" & Replace(CBX_Lieu.SelectedItem.ToString, "'", "''") & "' "
            Else
                valideFiltre = " [LIEU] = '" & Replace(CBX_Lieu.SelectedItem.ToString, "'", "''") & "' "
            End If

        End If


        ' The caller must add the WHERE keyword, and any other condition, in front of this text.
        Return valideFiltre

    End Function

    ''' <summary>
    ''' Builds LIKE conditions from the text of each combo, so typed values count as well as
    ''' selected ones. In typed text, * becomes % and ? becomes _. Example: building text B* gives "
    ''' ([BATIMENT] LIKE 'B%' AND [BATIMENT] IS NOT NULL ) ". The type condition is added even with
    ''' no family chosen. Quotes are doubled after the wildcard replacement. Returns "" when nothing
    ''' is set.
    ''' </summary>
    Function getFiltre() As String

        Dim valideFiltre As String = ""
        Dim strValid As String = ""

        'vérification validité
        If CHK_NonVu.Checked Then
            If valideFiltre <> "" Then
                valideFiltre &= " AND ([VALID] <>'Y' OR [VALID] IS NULL) "
            Else
                valideFiltre = " ([VALID] <>'Y' OR [VALID] IS NULL) "
            End If
        ElseIf CHK_vu.Checked Then
            If valideFiltre <> "" Then
                valideFiltre &= " AND [VALID] ='Y' "
            Else
                valideFiltre = " [VALID] ='Y' "
            End If
        End If

        'verifie si une famille de type est renseigné
        If CBX_Famille.SelectedIndex > 0 Then
            ' The family is matched on its stored tag without wildcard translation, and only when
            ' a real entry above index 0 is selected.
            Dim infoSelec As ExtraInfo = CType(CBX_Famille.SelectedItem, ExtraInfo)
            strValid = infoSelec.Value("TAG").Replace("'", "''")
            If valideFiltre <> "" Then
                valideFiltre &= " AND ([FAM] LIKE '" & strValid & "' AND [FAM] IS NOT NULL) "
            Else
                valideFiltre = " ([FAM] LIKE '" & strValid & "' AND [FAM] IS NOT NULL) "
            End If
        End If

        ' Typed type text is used as is, even if it does not appear in the list.
        If CBX_Type.Text <> "" Then
            strValid = CBX_Type.Text.Replace("*", "%")
            strValid = strValid.Replace("?", "_")
            strValid = strValid.Replace("'", "''")
            If valideFiltre <> "" Then
                valideFiltre &= " AND ([TYPE] LIKE '" & strValid & "' AND [TYPE] IS NOT NULL) "
            Else
                valideFiltre = " ([TYPE] LIKE '" & strValid & "' AND [TYPE] IS NOT NULL) "
            End If
        End If

        ' verifie si une ou plusieurs autres elements de localisations sont renseignes
        If CBX_Site.Text.Length > 0 Then
            strValid = CBX_Site.Text.Replace("*", "%")
            strValid = strValid.Replace("?", "_")
            strValid = strValid.Replace("'", "''")
            If valideFiltre <> "" Then
                valideFiltre &= " AND ([SITE] LIKE '" & strValid & "' AND [SITE] IS NOT NULL ) "
            Else
                valideFiltre = " ([SITE] LIKE '" & strValid & "' AND [SITE] IS NOT NULL ) "
            End If
        End If

        ' Verification de Batiment
        If CBX_Batiment.Text.Length > 0 Then
            strValid = CBX_Batiment.Text.Replace("*", "%")
            strValid = strValid.Replace("?", "_")
            strValid = strValid.Replace("'", "''")
            If valideFiltre <> "" Then
                valideFiltre &= " AND ([BATIMENT] LIKE '" & strValid & "' AND [BATIMENT] IS NOT NULL ) "
            Else
                valideFiltre = " ([BATIMENT] LIKE '" & strValid & "' AND [BATIMENT] IS NOT NULL ) "
            End If
        End If

        ' verification niveau
        If CBX_Niveau.Text.Length > 0 Then
            strValid = CBX_Niveau.Text.Replace("*", "%")
            strValid = strValid.Replace("?", "_")
            strValid = strValid.Replace("'", "''")
            If valideFiltre <> "" Then
                valideFiltre &= " AND ([NIVEAU] LIKE '" & strValid & "' AND [NIVEAU] IS NOT NULL ) "
            Else
                valideFiltre = " ([NIVEAU] LIKE '" & strValid & "' AND [NIVEAU] IS NOT NULL ) "
            End If
        End If

        ' verification Zone
        If CBX_Zone.Text.Length > 0 Then
            strValid = CBX_Zone.Text.Replace("*", "%")
            strValid = strValid.Replace("?", "_")
            strValid = strValid.Replace("'", "''")
            If valideFiltre <> "" Then
                valideFiltre &= " AND ([ZONE] LIKE '" & strValid & "' AND [ZONE] IS NOT NULL ) "
            Else
                valideFiltre = " ([ZONE] LIKE '" & strValid & "' AND [ZONE] IS NOT NULL ) "
            End If
        End If

        ' verification Lieu
        If CBX_Lieu.Text.Length > 0 Then
            strValid = CBX_Lieu.Text.Replace("*", "%")
            strValid = strValid.Replace("?", "_")
            strValid = strValid.Replace("'", "''")
            If valideFiltre <> "" Then
                valideFiltre &= " AND ([LIEU] LIKE '" & strValid & "' AND [LIEU] IS NOT NULL ) "
            Else
                valideFiltre = " ([LIEU] LIKE '" & strValid & "' AND [LIEU] IS NOT NULL ) "
            End If
        End If

        ' PCB_OK_Click treats "" as no filter and returns without closing the dialog.
        Return valideFiltre

    End Function

    ''' <summary>
    ''' Follows the same sequence as PCB_OK_Click: check the file, build the filter, count the
    ''' matching rows, then close or warn.
    ''' </summary>
    Private Sub PIC_Valid_Click(ByVal sender As Object, ByVal e As System.EventArgs)



        'saisie annotation si la base actuelle n'existe pas on envoie un message
        If System.IO.File.Exists(gPPCTelvitia.dbName) = False Then
            MsgBox("la base actuelle est introuvable")
            Exit Sub
        End If

        Dim elementsTrouves As Boolean = False

        Dim valideFiltre As String
        valideFiltre = getFiltre()
        If valideFiltre = "" Then Exit Sub

        Dim db As New SQLiteDBTools(gPPCTelvitia.dbName)
        If db.OpenConnexion = False Then
            MsgBox("connexion impossible")
            Exit Sub
        End If

        'on verifie si l'utilisateur a demandé uniquement les elements validés
        If ValidOnly Then
            valideFiltre = "SELECT COUNT([NUM]) FROM [ELEMENTS] WHERE [VALID]='Y' AND " & valideFiltre
        Else
            valideFiltre = "SELECT COUNT([NUM]) FROM [ELEMENTS] WHERE " & valideFiltre
        End If

        If db.ExecuteSimpleSQL(valideFiltre) IsNot Nothing Then


            If db.dr.Read Then
                If CInt(db.dr.Item(0)) > 0 Then
                    elementsTrouves = True
                End If
            End If
            db.dr.Close()
        End If

        db.CloseConnexion()
        db = Nothing

        If elementsTrouves Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            MsgBox("Aucun élément de la base ne répond à ce filtre.", MsgBoxStyle.OkOnly, "Filtre trop fort!")
        End If

    End Sub

    Private Sub PIC_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Same reset as PCB_Cancel_Click: clear every choice, then close with Cancel.
        isLoaded = False
        Clean()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub CBX_Famille_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CBX_Famille.KeyPress
        ' Family key presses go straight to gestionDuScannerKeyPress; the "/" key is not blocked
        ' here.
        gestionDuScannerKeyPress(e)
    End Sub

    ''' <summary>
    ''' Runs only when there are several families. The blank entry empties the type list. A real
    ''' family rebuilds the type list as a blank entry followed by that family's distinct types.
    ''' With a single family neither branch runs, so the types loaded by Load stay.
    ''' </summary>
    Private Sub CBX_Famille_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_Famille.SelectedIndexChanged

        ' vérifie si la famille est choisie
        If CBX_Famille.SelectedIndex = 0 And CBX_Famille.Items.Count > 1 Then
            CBX_Type.Items.Clear()
        ElseIf CBX_Famille.SelectedIndex > 0 And CBX_Famille.Items.Count > 1 Then

            Dim db As New SQLiteDBTools(gPPCTelvitia.dbName)

            ' If the connection fails, the type list keeps its old contents.
            If db.OpenConnexion = False Then
                MsgBox("connexion impossible")
                Exit Sub
            End If

            ' on retire tout les types qui ne sont pas issus de la famille 
            CBX_Type.Items.Clear()
            ' The blank first entry means "no type", consistent with getFiltreSelection testing
            ' SelectedIndex > 0.
            CBX_Type.Items.Add("")

            ' The query uses the stored tag, not the displayed name.
            Dim infoSelect As ExtraInfo = CType(CBX_Famille.SelectedItem, ExtraInfo)
            Dim strQuery As String

            If ValidOnly Then
                strQuery = "SELECT DISTINCT [TYPE] FROM [ELEMENTS] WHERE [TYPE] NOTNULL AND [VALID]='Y' AND [FAM]='" & Replace(infoSelect.Value("TAG"), "'", "''") & "' ORDER BY [TYPE] ASC"
            Else
                strQuery = "SELECT DISTINCT [TYPE] FROM [ELEMENTS] WHERE [TYPE] NOTNULL AND [FAM]='" & Replace(infoSelect.Value("TAG"), "'", "''") & "' ORDER BY [TYPE] ASC"
            End If

            If db.ExecuteSimpleSQL(strQuery) IsNot Nothing Then

                Do While db.dr.Read
                    CBX_Type.Items.Add(CStr(db.dr.Item(0)))
                Loop

                db.dr.Close()
            End If

            db.CloseConnexion()
            db = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The "/" key is swallowed in the location combos; every other key goes to
    ''' gestionDuScannerKeyPress.
    ''' </summary>
    Private Sub CBX_Site_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CBX_Site.KeyPress
        If e.KeyChar = "/" Then
            e.Handled = True
        Else
            gestionDuScannerKeyPress(e)
        End If

    End Sub

    ''' <summary>
    ''' Both branches empty the items and text of the four lower combos, so a building from an
    ''' earlier site cannot remain. The second branch then reloads buildings for the chosen site,
    ''' with a blank entry first. An index of -1 changes nothing.
    ''' </summary>
    Private Sub CBX_Site_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_Site.SelectedIndexChanged

        If CBX_Site.SelectedIndex = 0 Then
            CBX_Batiment.Items.Clear()
            CBX_Niveau.Items.Clear()
            CBX_Zone.Items.Clear()
            CBX_Lieu.Items.Clear()

            CBX_Batiment.Text = ""
            CBX_Niveau.Text = ""
            CBX_Zone.Text = ""
            CBX_Lieu.Text = ""

        ElseIf CBX_Site.SelectedIndex > 0 Then

            CBX_Batiment.Items.Clear()
            CBX_Niveau.Items.Clear()
            CBX_Zone.Items.Clear()
            CBX_Lieu.Items.Clear()

            CBX_Batiment.Text = ""
            CBX_Niveau.Text = ""
            CBX_Zone.Text = ""
            CBX_Lieu.Text = ""

            ' The blank entry takes index 0, which the building handler and getFiltreSelection
            ' treat as no building.
            CBX_Batiment.Items.Add("")

            Dim db As New SQLiteDBTools(gPPCTelvitia.dbName)
            ' If the connection fails, the building list holds only the blank entry.
            If db.OpenConnexion = False Then
                MsgBox("connexion impossible")
                Exit Sub
            End If

            Dim strQuery As String

            If ValidOnly Then
                strQuery = "SELECT DISTINCT [BATIMENT] FROM [ELEMENTS] WHERE [BATIMENT] NOTNULL AND [VALID]='Y' AND [SITE]='" & Replace(CStr(CBX_Site.SelectedItem), "'", "''") & "' ORDER BY [BATIMENT] ASC"
            Else
                strQuery = "SELECT DISTINCT [BATIMENT] FROM [ELEMENTS] WHERE [BATIMENT] NOTNULL AND [SITE]='" & Replace(CStr(CBX_Site.SelectedItem), "'", "''") & "' ORDER BY [BATIMENT] ASC"
            End If

            If db.ExecuteSimpleSQL(strQuery) IsNot Nothing Then

                Do While db.dr.Read
                    CBX_Batiment.Items.Add(CStr(db.dr.Item(0)))
                Loop

                db.dr.Close()
            End If

            db.CloseConnexion()
        End If
    End Sub

    Private Sub CBX_Batiment_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CBX_Batiment.KeyPress
        If e.KeyChar = "/" Then
            e.Handled = True
        Else
            gestionDuScannerKeyPress(e)
        End If
    End Sub

    Private Sub CBX_Batiment_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_Batiment.SelectedIndexChanged

        ' Index 0 is the blank entry; it clears the levels below without querying.
        If CBX_Batiment.SelectedIndex = 0 Then
            CBX_Niveau.Items.Clear()
            CBX_Zone.Items.Clear()
            CBX_Lieu.Items.Clear()

            CBX_Niveau.Text = ""
            CBX_Zone.Text = ""
            CBX_Lieu.Text = ""
        ElseIf CBX_Batiment.SelectedIndex > -1 Then

            CBX_Niveau.Items.Clear()
            CBX_Zone.Items.Clear()
            CBX_Lieu.Items.Clear()

            CBX_Niveau.Text = ""
            CBX_Zone.Text = ""
            CBX_Lieu.Text = ""
            CBX_Niveau.Items.Add("")

            Dim db As New SQLiteDBTools(gPPCTelvitia.dbName)
            If db.OpenConnexion = False Then
                MsgBox("connexion impossible")
                Exit Sub
            End If

            Dim strQuery As String

            If ValidOnly Then
                ' The query filters on both the selected site and the selected building. With no
                ' site entry selected, CStr of Nothing gives "", so the query looks for SITE=''.
                strQuery = "SELECT DISTINCT [NIVEAU] FROM [ELEMENTS] WHERE [NIVEAU] NOTNULL AND [VALID]='Y' AND [SITE]='" & Replace(CStr(CBX_Site.SelectedItem), "'", "''") & "' AND [BATIMENT]='" & Replace(CStr(CBX_Batiment.SelectedItem), "'", "''") & "' ORDER BY [NIVEAU] ASC"
            Else
                strQuery = "SELECT DISTINCT [NIVEAU] FROM [ELEMENTS] WHERE [NIVEAU] NOTNULL AND [SITE]='" & Replace(CStr(CBX_Site.SelectedItem), "'", "''") & "' AND [BATIMENT]='" & Replace(CStr(CBX_Batiment.SelectedItem), "'", "''") & "' ORDER BY [NIVEAU] ASC"
            End If
            If db.ExecuteSimpleSQL(strQuery) IsNot Nothing Then

                Do While db.dr.Read
                    CBX_Niveau.Items.Add(CStr(db.dr.Item(0)))
                Loop

                db.dr.Close()
            End If

            db.CloseConnexion()

        End If
    End Sub

    Private Sub CBX_Niveau_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CBX_Niveau.KeyPress
        If e.KeyChar = "/" Then
            e.Handled = True
        Else
            gestionDuScannerKeyPress(e)
        End If
    End Sub

    Private Sub CBX_Niveau_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_Niveau.SelectedIndexChanged


        ' Same pattern one level down: a blank level clears zone and place, and a real level
        ' reloads the zones.
        If CBX_Niveau.SelectedIndex = 0 Then
            CBX_Zone.Items.Clear()
            CBX_Lieu.Items.Clear()

            CBX_Zone.Text = ""
            CBX_Lieu.Text = ""
        ElseIf CBX_Niveau.SelectedIndex > -1 Then

            CBX_Zone.Items.Clear()
            CBX_Lieu.Items.Clear()

            CBX_Zone.Text = ""
            CBX_Lieu.Text = ""
            CBX_Zone.Items.Add("")

            Dim db As New SQLiteDBTools(gPPCTelvitia.dbName)
            If db.OpenConnexion = False Then
                MsgBox("connexion impossible")
                Exit Sub
            End If

            Dim strQuery As String

            If ValidOnly Then
                ' All three upper selections constrain the zones, so only zones under that site,
                ' building and level are listed.
                strQuery = "SELECT DISTINCT [ZONE] FROM [ELEMENTS] WHERE [ZONE] NOTNULL AND [VALID]='Y' AND [SITE]='" & Replace(CStr(CBX_Site.SelectedItem), "'", "''") & "' AND [BATIMENT]='" & Replace(CStr(CBX_Batiment.SelectedItem), "'", "''") & "' AND [NIVEAU]='" & Replace(CStr(CBX_Niveau.SelectedItem), "'", "''") & "' ORDER BY [ZONE] ASC"
            Else
                strQuery = "SELECT DISTINCT [ZONE] FROM [ELEMENTS] WHERE [ZONE] NOTNULL AND  [SITE]='" & Replace(CStr(CBX_Site.SelectedItem), "'", "''") & "' AND [BATIMENT]='" & Replace(CStr(CBX_Batiment.SelectedItem), "'", "''") & "' AND [NIVEAU]='" & Replace(CStr(CBX_Niveau.SelectedItem), "'", "''") & "' ORDER BY [ZONE] ASC"
            End If
            If db.ExecuteSimpleSQL(strQuery) IsNot Nothing Then

                Do While db.dr.Read
                    CBX_Zone.Items.Add(CStr(db.dr.Item(0)))
                Loop

                db.dr.Close()
            End If

            db.CloseConnexion()

        End If
    End Sub

    Private Sub CBX_Zone_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CBX_Zone.KeyPress
        If e.KeyChar = "/" Then
            e.Handled = True
        Else
            gestionDuScannerKeyPress(e)
        End If
    End Sub

    Private Sub CBX_Zone_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_Zone.SelectedIndexChanged

        ' A blank zone clears only the place list.
        If CBX_Zone.SelectedIndex = 0 Then
            CBX_Lieu.Items.Clear()
            CBX_Lieu.Text = ""

        ElseIf CBX_Zone.SelectedIndex > -1 Then
            CBX_Lieu.Items.Clear()
            CBX_Lieu.Text = ""
            CBX_Lieu.Items.Add("")

            Dim db As New SQLiteDBTools(gPPCTelvitia.dbName)
            If db.OpenConnexion = False Then
                MsgBox("connexion impossible")
                Exit Sub
            End If

            Dim strQuery As String

            If ValidOnly Then
                ' The place query is constrained by all four upper selections.
                strQuery = "SELECT DISTINCT [LIEU] FROM [ELEMENTS] WHERE [LIEU] NOTNULL AND [VALID]='Y' AND [SITE]='" & Replace(CStr(CBX_Site.SelectedItem), "'", "''") & "' AND [BATIMENT]='" & Replace(CStr(CBX_Batiment.SelectedItem), "'", "''") & "' AND [NIVEAU]='" & Replace(CStr(CBX_Niveau.SelectedItem), "'", "''") & "' AND [ZONE]='" & Replace(CStr(CBX_Zone.SelectedItem), "'", "''") & "' ORDER BY [LIEU] ASC"
            Else
                strQuery = "SELECT DISTINCT [LIEU] FROM [ELEMENTS] WHERE [LIEU] NOTNULL AND [SITE]='" & Replace(CStr(CBX_Site.SelectedItem), "'", "''") & "' AND [BATIMENT]='" & Replace(CStr(CBX_Batiment.SelectedItem), "'", "''") & "' AND [NIVEAU]='" & Replace(CStr(CBX_Niveau.SelectedItem), "'", "''") & "' AND [ZONE]='" & Replace(CStr(CBX_Zone.SelectedItem), "'", "''") & "' ORDER BY [LIEU] ASC"
            End If

            If db.ExecuteSimpleSQL(strQuery) IsNot Nothing Then

                Do While db.dr.Read
                    CBX_Lieu.Items.Add(CStr(db.dr.Item(0)))
                Loop

                db.dr.Close()
            End If

            db.CloseConnexion()
        End If

    End Sub

    ''' <summary>
    ''' Clears family and type, then the location, unchecks both validity boxes and resets isLoaded
    ''' so the next Load refills the lists.
    ''' </summary>
    Public Sub Clean()
        CleanFamilleType()
        CleanLocalisation()

        Me.CHK_NonVu.Checked = False
        Me.CHK_vu.Checked = False

        isLoaded = False
    End Sub

    ''' <summary>
    ''' With several families the family text is emptied and the type list cleared. Otherwise the
    ''' family is left alone and only the type choice is cleared; the type items are kept because
    ''' they belong to the only family.
    ''' </summary>
    Private Sub CleanFamilleType()
        ' verifie si la famille existe
        If CBX_Famille.Items.Count > 1 Then
            CBX_Famille.Text = ""
            CBX_Famille.SelectedItem = -1

            CBX_Type.Items.Clear()
            CBX_Type.Text = ""
        Else
            CBX_Type.SelectedIndex = -1
            CBX_Type.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' The site items are kept because Load fills them once. The lower lists are emptied because
    ''' they depend on the site chosen.
    ''' </summary>
    Private Sub CleanLocalisation()

        ' supprime les filtres sur site, batiemnt, nieau, ....
        CBX_Site.Text = ""
        CBX_Site.SelectedItem = -1
        CBX_Batiment.Text = ""
        CBX_Niveau.Text = ""
        CBX_Zone.Text = ""
        CBX_Lieu.Text = ""

        ' Verifie si la mise ? jour des zones deja faites n'ont pas toutes ete supprimées
        CBX_Batiment.Items.Clear()
        CBX_Niveau.Items.Clear()
        CBX_Zone.Items.Clear()
        CBX_Lieu.Items.Clear()

    End Sub


    ''' <summary>
    ''' After CleanLocalisation, sets only the text of site, building and level from the constructor
    ''' defaults; zone and place stay empty.
    ''' </summary>
    Private Sub PIC_SetLocal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PIC_SetLocal.Click

        CleanLocalisation()
        CBX_Site.Text = dSite
        CBX_Batiment.Text = dBatiment
        CBX_Niveau.Text = dNiveau
    End Sub

    Private Sub PIC_SetLocal_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PIC_SetLocal.MouseDown
        ' Pressed image while the mouse button is down; MouseUp puts back the normal image.
        PIC_SetLocal.Image = CType(My.Resources.rependrelocb.Clone, System.Drawing.Image)
    End Sub

    Private Sub PIC_SetLocal_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PIC_SetLocal.MouseUp
        PIC_SetLocal.Image = CType(My.Resources.rependreloc.Clone, System.Drawing.Image)
    End Sub

    Private Sub PICLieu_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' The check boxes are kept exclusive by the Click handlers below, not by these.
    ''' </summary>
    Private Sub CHK_NonVu_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_NonVu.CheckStateChanged
    End Sub

    Private Sub CHK_vu_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_vu.CheckStateChanged
    End Sub

    ''' <summary>
    ''' Checking one box unchecks the other. Unchecking leaves the other alone, so both can be off,
    ''' and then getFiltre adds no validity condition.
    ''' </summary>
    Private Sub CHK_NonVu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_NonVu.Click
        If CHK_NonVu.Checked Then CHK_vu.Checked = Not CHK_NonVu.Checked
    End Sub

    Private Sub CHK_vu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_vu.Click
        If CHK_vu.Checked Then CHK_NonVu.Checked = Not CHK_vu.Checked
    End Sub

    ''' <summary>
    ''' The type combo does not block "/", unlike the location combos.
    ''' </summary>
    Private Sub CBX_Type_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CBX_Type.KeyPress
        gestionDuScannerKeyPress(e)
    End Sub

    Private Sub CBX_Lieu_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CBX_Lieu.KeyPress
        If e.KeyChar = "/" Then
            e.Handled = True
        Else
            gestionDuScannerKeyPress(e)
        End If
    End Sub

    Private Sub PCB_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Cancel.Click
        ' Clean also resets isLoaded, so the next showing starts from empty, rebuilt lists.
        Me.isLoaded = False
        Me.Clean()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' The database file is checked first because SQLiteDBTools is given the path directly. The dialog
    ''' closes with OK only when the count is above 0; otherwise a message is shown and the form
    ''' stays open.
    ''' </summary>
    Private Sub PCB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_OK.Click

        'saisie annotation si la base actuelle n'existe pas on envoie un message
        If System.IO.File.Exists(gPPCTelvitia.dbName) = False Then
            ' Checked before SQLiteDBTools is created, so a missing file gives its own message
            ' instead of a connection failure.
            MsgBox("la base actuelle est introuvable")
            Exit Sub
        End If

        Dim elementsTrouves As Boolean = False

        Dim valideFiltre As String
        valideFiltre = getFiltre()
        ' With no condition at all, the Sub returns silently and the form stays open.
        If valideFiltre = "" Then Exit Sub

        Dim db As New SQLiteDBTools(gPPCTelvitia.dbName)
        If db.OpenConnexion = False Then
            MsgBox("connexion impossible")
            Exit Sub
        End If

        'on verifie si l'utilisateur a demandé uniquement les elements validés
        If ValidOnly Then
            ' The validity constraint comes first. Example: with ValidOnly off and only CHK_vu
            ' checked, the query is "SELECT COUNT([NUM]) FROM [ELEMENTS] WHERE  [VALID] ='Y' ".
            valideFiltre = "SELECT COUNT([NUM]) FROM [ELEMENTS] WHERE [VALID]='Y' AND " & valideFiltre
        Else
            valideFiltre = "SELECT COUNT([NUM]) FROM [ELEMENTS] WHERE " & valideFiltre
        End If

        ' If the query fails, elementsTrouves stays False and the "no element" message is shown.
        If db.ExecuteSimpleSQL(valideFiltre) IsNot Nothing Then


            ' COUNT always returns one row; only a count above 0 marks elements as found.
            If db.dr.Read Then
                If CInt(db.dr.Item(0)) > 0 Then
                    elementsTrouves = True
                End If
            End If
            db.dr.Close()
        End If

        ' Closed before the result is acted on, so no connection stays open while the message box
        ' is shown.
        db.CloseConnexion()
        db = Nothing

        If elementsTrouves Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            MsgBox("Aucun élément de la base ne répond à ce filtre.", MsgBoxStyle.OkOnly, "Filtre trop fort!")
        End If


    End Sub

    Private Sub PCB_Clean_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Clean.Click
        ' Resets every choice without closing the dialog.
        Me.Clean()
    End Sub

    Private Sub CBX_Lieu_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_Lieu.TextChanged
        ' A single leading "/" is removed from the place text; "/" typed from the keyboard is
        ' already blocked in KeyPress.
        If CType(sender, ComboBox).Text.Length > 0 AndAlso CType(sender, ComboBox).Text.Substring(0, 1) = "/" Then
            CType(sender, ComboBox).Text = CType(sender, ComboBox).Text.Substring(1)
        End If
        ' Join turns gKeyPressSearch into one string, which is removed only where it appears
        ' whole; StrOnlyAutorisedChar then filters the rest.
        CType(sender, ComboBox).Text = StrOnlyAutorisedChar(CType(sender, ComboBox).Text.Replace(Join(gKeyPressSearch, ""), ""))
    End Sub

    ' Gestion du caractère interdit ou de la fin de la chaine
    Private Sub CBX_Type_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_Type.TextChanged, CBX_Famille.TextChanged, CBX_Site.TextChanged, CBX_Batiment.TextChanged, CBX_Niveau.TextChanged, CBX_Zone.TextChanged
        ' Same cleanup for the other six combos, without the leading "/" removal.
        CType(sender, ComboBox).Text = StrOnlyAutorisedChar(CType(sender, ComboBox).Text.Replace(Join(gKeyPressSearch, ""), ""))
    End Sub

End Class
