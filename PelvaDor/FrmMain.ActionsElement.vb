' Event handlers of the main form that act on the element currently shown, whose field values sit
' in the string array element and are located by name through GetIndexOfChamps. Each button opens
' a modal dialog prefilled from those fields. On OK, the change is written back in one of two
' ways: through MAJ_Element or MAJ_Anomalie, or by copying element into a new array, changing some
' fields, passing the copy to MiseAJour and redrawing with rafraichir(0). loadCaracteristiques and
' loadOperations read SQLite rows for the element's family into lstCaracts and lstOperations and
' enable the matching buttons, and the click handlers later read those lists, so the loads must
' run first. Most handlers first check that the working database file still exists and open
' DBExplorateur when it is gone.
Imports System.Data.SQLite
Imports VBNorvato

Imports PocketControl

Partial Public Class FrmMain

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaced by PCB_RechercheLoc_Click with the match returned by RechercheElement, just before
    ''' rafraichir(0) redisplays.
    ''' </summary>
    Private index% 'index dans la base de donnée de l'élément actuel
    ''' <summary>
    ''' One value per database column. Handlers read it only through GetIndexOfChamps, and the
    ''' update handlers build a modified copy of it for MiseAJour instead of editing it in place.
    ''' </summary>
    Private element$() 'Stock les données de l'élément actuel

    ''' <summary>
    ''' Points at the ten characteristic controls of the FrmCaract being shown. Slot i displays
    ''' lstCaracts(i), and PCB_Caract_Click writes indexes 0 to 9, so the array must hold at least
    ''' ten slots.
    ''' </summary>
    Private SuperCTRLcaract As CTRLcaract() 'Conteneurs
    ''' <summary>
    ''' Up to ten packed records with CARACT, TYPE, OBLIGATOIRE, VALEURS, INITIALE and POSITION,
    ''' filled by loadCaracteristiques. Empty entries are unused slots.
    ''' </summary>
    Private lstCaracts() As String 'Valeurs
    ''' <summary>
    ''' Packed OPE/NUM records filled by loadOperations: the operations shared by the whole family
    ''' come first, then the operations specific to the element's type.
    ''' </summary>
    Private lstOperations() As String 'Valeurs

#Region "SelectOperation"
    ''' <summary>
    ''' Edits the OBSA anomaly text in FrmAnoObs, together with a removal checkbox and, when the
    ''' schema has them, images. On OK, MAJ_Anomalie receives both the text and the checkbox state.
    ''' </summary>
    Private Sub PCB_Anomalies_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Anomalies.Click
        fAnomalie = New FrmAnoObs()
        Me.OBSERVATION_ANOMALIE("OBSA", fAnomalie.LBX_Ano)  'Affichage des anomalies
        fAnomalie.TXT_Ano.Text = Me.element(GetIndexOfChamps("OBSA")) 'Remplissage des anomalies s'il y en avait
        fAnomalie.Width = 170
        fAnomalie.LBL_Anomalies.Text = "Préciser les anomalies :"
        fAnomalie.CHK_SupAno.Visible = True
        fAnomalie.isAnomalie = True
        ' IMAGES is optional in the schema: a negative index from GetIndexOfChamps skips it both
        ' here and when saving.
        If GetIndexOfChamps("IMAGES") > -1 Then fAnomalie.imgElement = Me.element(GetIndexOfChamps("IMAGES"))
        ' The checkbox starts ticked when TOUREFF already contains an X. For example, "QX" ticks
        ' it and "Q" leaves it clear.
        If Me.element(GetIndexOfChamps("TOUREFF")).IndexOf("X") >= 0 Then fAnomalie.CHK_SupAno.Checked = True Else fAnomalie.CHK_SupAno.Checked = False
        If fAnomalie.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.MAJ_Anomalie("OBSA", fAnomalie.TXT_Ano.Text, fAnomalie.CHK_SupAno.Checked)
            If GetIndexOfChamps("IMAGES") > -1 Then Me.MAJ_Element("IMAGES", fAnomalie.imgElement)
        End If
        fAnomalie = Nothing
    End Sub

    ''' <summary>
    ''' Reuses the same dialog for free notes in OBSN. The anomaly checkbox and the images are
    ''' hidden, and OK saves only the text, through MAJ_Element rather than MAJ_Anomalie.
    ''' </summary>
    Private Sub PCB_OBSN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_OBSN.Click
        fAnomalie = New FrmAnoObs()
        Me.OBSERVATION_ANOMALIE("OBSN", fAnomalie.LBX_Ano)  'Affichage des anomalies
        fAnomalie.TXT_Ano.Text = Me.element(GetIndexOfChamps("OBSN")) 'Remplissage des anomalies s'il y en avait
        fAnomalie.LBL_Anomalies.Text = "Préciser vos notes :"
        fAnomalie.isAnomalie = False
        fAnomalie.CHK_SupAno.Visible = False
        fAnomalie.PCB_Images.Visible = False
        If fAnomalie.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.MAJ_Element("OBSN", fAnomalie.TXT_Ano.Text)
        End If
        fAnomalie = Nothing
    End Sub

    'recherche les caractéristiques existantes en base pour la famille choisie
    Private Sub loadCaracteristiques()
        ' Runs only when OPAUTOR contains C; otherwise the characteristics button is disabled. The
        ' button is disabled during loading and re-enabled only if at least one row is read.
        If Me.element(GetIndexOfChamps("OPAUTOR")).IndexOf("C") > -1 Then
            Dim cmd As SQLiteCommand
            Dim dr As SQLiteDataReader
            ' Characteristics are read from the system database named by sysDBName.
            Dim dbT As SQLiteDBTools = New SQLiteDBTools(gPPCTelvitia.sysDBName)
            Me.PCB_Caract.Enabled = False
            If Not dbT.OpenConnexion() Then
                dbT = Nothing
                ' Without a connection the method returns, and the button keeps the disabled state
                ' set just above.
                Exit Sub : End If 'Ouverture impossible ?? base inexistante => bug
            'caract limitee
            If ("," & scanDbSysProp.getTableColumns("TYPES") & ",").IndexOf(",CARACTS,") > -1 Then
                ' Wrapping the column list in commas makes the name match exact. For columns
                ' "FAM,CARACTS" the test finds ",CARACTS," inside ",FAM,CARACTS,", whereas a
                ' column named CARACTS2 would not match.
                Dim cmdLIM As SQLiteCommand
                ' TYPES.CARACTS holds a comma-separated list of the characteristic names allowed
                ' for this family and type. FAM and TYPE are trimmed before binding.
                cmdLIM = dbT.GetCommandSQL("SELECT CARACTS FROM TYPES WHERE [FAM]=$FAM AND [TYPE]=$TYPE")
                Dim P1 As SQLiteParameter = cmdLIM.CreateParameter
                P1.DbType = DbType.StringFixedLength
                P1.Direction = ParameterDirection.Input
                P1.ParameterName = "$FAM"
                ' Each parameter size is taken from DBSizes at the same index as the field, so the
                ' fixed-length binding follows that column's width.
                P1.Size = DBSizes(GetIndexOfChamps("FAM"))
                P1.Value = Me.element(GetIndexOfChamps("FAM")).Trim
                cmdLIM.Parameters.Add(P1)
                P1 = cmdLIM.CreateParameter
                P1.DbType = DbType.StringFixedLength
                P1.Direction = ParameterDirection.Input
                P1.ParameterName = "$TYPE"
                P1.Size = DBSizes(GetIndexOfChamps("TYPE"))
                P1.Value = Me.element(GetIndexOfChamps("TYPE")).Trim
                cmdLIM.Parameters.Add(P1)
                dr = cmdLIM.ExecuteReader(CommandBehavior.Default)
                Dim strLIM As String = ""
                If Not dr Is Nothing Then
                    If dr.Read Then
                        ' PasNull turns a NULL list into an empty string. Quotes are doubled
                        ' because the list is spliced into the next statement as string literals.
                        strLIM = dbT.PasNull(dr.Item(0), "")
                        strLIM = strLIM.Replace("'", "''")
                    End If
                    dr.Close()
                    dr = Nothing
                End If
                ' The list A,B becomes IN ('A','B'), and an empty list becomes IN (''). Rows come
                ' back in POSITION order.
                cmd = dbT.GetCommandSQL("SELECT * FROM CARACTERISTIQUES WHERE [FAM]=$FAM AND [CARACT] NOTNULL AND [TYPE] NOTNULL AND NOM IN ('" & strLIM.Replace(",", "','") & "')  ORDER BY [POSITION] asc")
            Else 'toutes les caracteristiques
                cmd = dbT.GetCommandSQL("SELECT * FROM CARACTERISTIQUES WHERE [FAM]=$FAM AND [CARACT] NOTNULL AND [TYPE] NOTNULL  ORDER BY [POSITION] asc")
            End If
            ' Both statements use the same $FAM parameter, so it is bound once here for whichever
            ' statement was built.
            Dim P As SQLiteParameter = cmd.CreateParameter
            P.DbType = DbType.StringFixedLength
            P.Direction = ParameterDirection.Input
            P.ParameterName = "$FAM"
            P.Size = DBSizes(GetIndexOfChamps("FAM"))
            P.Value = Me.element(GetIndexOfChamps("FAM"))
            cmd.Parameters.Add(P)
            dr = cmd.ExecuteReader(CommandBehavior.Default)
            If Not dr Is Nothing Then
                ' Always ten slots, whatever the row count. The loop stops filling after the tenth
                ' row, matching the ten controls of FrmCaract.
                ReDim Me.lstCaracts(9)
                Dim i As Integer
                Dim isCaract As Boolean = False
                Dim val As New ExtraInfo()
                With val
                    Do While dr.Read And i < 10
                        isCaract = True
                        ' Resetting Total drops the previous row's values, so each slot holds only
                        ' its own fields.
                        .Total = ""
                        .Value("CARACT") = dr.Item("CARACT")
                        .Value("TYPE") = dr.Item("TYPE")
                        ' OBLIGATOIRE and POSITION default to "0" because PCB_Caract_Click
                        ' converts them with CInt. The text columns default to an empty string.
                        If Not Convert.IsDBNull(dr.Item("OBLIGATOIRE")) Then .Value("OBLIGATOIRE") = dr.Item("OBLIGATOIRE") Else .Value("OBLIGATOIRE") = "0"
                        If Not Convert.IsDBNull(dr.Item("VALEURS")) Then .Value("VALEURS") = dr.Item("VALEURS") Else .Value("VALEURS") = ""
                        If Not Convert.IsDBNull(dr.Item("INITIALE")) Then .Value("INITIALE") = dr.Item("INITIALE") Else .Value("INITIALE") = ""
                        If Not Convert.IsDBNull(dr.Item("POSITION")) Then .Value("POSITION") = dr.Item("POSITION") Else .Value("POSITION") = "0"
                        Me.lstCaracts(i) = .Total
                        i += 1
                    Loop
                End With
                ' The button is enabled only when at least one row was read.
                Me.PCB_Caract.Enabled = isCaract
                dr.Close()
            Else
                Me.PCB_Caract.Enabled = False
            End If
            dbT.CloseConnexion()
        Else
            Me.PCB_Caract.Enabled = False
        End If
    End Sub

    'Permet de remplir les caractéristiques
    Private Sub PCB_Caract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Caract.Click
        ' Builds FrmCaract, binds its ten controls to SuperCTRLcaract and initialises each control
        ' from lstCaracts(i). Values already stored in the element's CARACT field are pre-filled.
        fCaracteristiques = New FrmCaract()
        'gestion du cas où la base n'existe plus / et une appli tiers l'a renommée
        If Not System.IO.File.Exists(gPPCTelvitia.dbName) Then
            ' When the working database file is missing, DBExplorateur is opened and nothing else
            ' runs. The same check guards the handlers below.
            MsgBox("la base actuelle n'existe plus.")
            Me.DBExplorateur()
            Exit Sub
        End If
        'liaison des contrôles
        Me.SuperCTRLcaract(0) = fCaracteristiques.CTRLcaract1
        Me.SuperCTRLcaract(1) = fCaracteristiques.CtrLcaract2
        Me.SuperCTRLcaract(2) = fCaracteristiques.CtrLcaract3
        Me.SuperCTRLcaract(3) = fCaracteristiques.CtrLcaract4
        Me.SuperCTRLcaract(4) = fCaracteristiques.CtrLcaract5
        Me.SuperCTRLcaract(5) = fCaracteristiques.CtrLcaract6
        Me.SuperCTRLcaract(6) = fCaracteristiques.CtrLcaract7
        Me.SuperCTRLcaract(7) = fCaracteristiques.CtrLcaract8
        Me.SuperCTRLcaract(8) = fCaracteristiques.CtrLcaract9
        Me.SuperCTRLcaract(9) = fCaracteristiques.CtrLcaract10

        Dim caract As String, initiale As String
        Dim oblig As Boolean, Pos As Integer, acttype As String, actval As String
        Dim i As Integer, isOblig As Boolean = False
        Dim val As New ExtraInfo(), lstval As New ExtraInfo
        With val
            ' CARACT holds ';'-separated values keyed by position number, so a characteristic with
            ' POSITION 3 reads its stored value under the key "3".
            .Separator = ";"
            .Total = Me.element(GetIndexOfChamps("CARACT"))
            ' The current string is handed to the form. On OK, the form's Caracteristiques
            ' property is what MAJ_Element saves.
            fCaracteristiques.Caracteristiques = .Total 'sauvegarde pour la mise à jour
            For i = 0 To 9
                ' Empty slots, left when fewer than ten rows were loaded, are skipped, so their
                ' controls are not made visible here.
                If Me.lstCaracts(i) <> "" Then
                    lstval.Total = Me.lstCaracts(i)
                    caract = lstval.Value("CARACT")
                    acttype = lstval.Value("TYPE")
                    actval = lstval.Value("VALEURS")
                    initiale = lstval.Value("INITIALE")
                    ' Any positive OBLIGATOIRE counts as mandatory. The value must be numeric for
                    ' CInt, which the "0" default in loadCaracteristiques provides for NULLs.
                    If CInt(lstval.Value("OBLIGATOIRE")) > 0 Then oblig = True Else oblig = False
                    Pos = CInt(lstval.Value("POSITION"))
                    Me.SuperCTRLcaract(i).Initialise(caract, acttype, actval, oblig, initiale, Pos)
                    If .Value(Pos.ToString) <> "" Then
                        ' Only non-empty stored values are pushed into the control, together with
                        ' the "DD/MM/YY" pattern.
                        Me.SuperCTRLcaract(i).SetValue(.Value(Pos.ToString), "DD/MM/YY")
                    End If
                    Me.SuperCTRLcaract(i).Visible = True
                    ' Records whether any characteristic shown is mandatory; that flag controls
                    ' the legend's visibility below.
                    isOblig = oblig Or isOblig
                End If
            Next
        End With
        ' legend
        fCaracteristiques.LBL_Legend.Visible = isOblig

        If fCaracteristiques.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.MAJ_Element("CARACT", fCaracteristiques.Caracteristiques)
        End If
        fCaracteristiques = Nothing
    End Sub

    ''' <summary>
    ''' When OPAUTOR contains O, fills lstOperations from the working database in two passes. The
    ''' first pass reads family operations whose name has no ';', and the second reads operations
    ''' prefixed with the element's type and ';'. The button is enabled only if either pass returned
    ''' a row.
    ''' </summary>
    Private Sub loadOperations()
        Dim res As Boolean = False
        ' Starts with one empty entry, so lstOperations is never Nothing and has a length of at
        ' least 1 even when nothing loads.
        ReDim Me.lstOperations(0)
        If Me.element(GetIndexOfChamps("OPAUTOR")).IndexOf("O") > -1 Then
            Dim cmd As SQLiteCommand
            Dim dr As SQLiteDataReader
            Dim dbT As New SQLiteDBTools(gPPCTelvitia.dbName)
            Dim isCaract As Boolean = False, i As Integer = 0
            Dim Val As New ExtraInfo
            If Not dbT.OpenConnexion() Then
                dbT = Nothing
                Me.PCB_Operations.Enabled = False
                Exit Sub
            End If
            cmd = dbT.GetCommandSQL("SELECT * FROM OPERATIONS WHERE [FAM]=$FAM AND [OPERATION] NOTNULL  AND [OPERATION] NOT LIKE '%;%'  ORDER BY [NUMOP] asc")
            Dim P As SQLiteParameter = cmd.CreateParameter
            P.DbType = DbType.StringFixedLength
            P.Direction = ParameterDirection.Input
            P.ParameterName = "$FAM"
            P.Size = DBSizes(GetIndexOfChamps("FAM"))
            P.Value = Me.element(GetIndexOfChamps("FAM"))
            cmd.Parameters.Add(P)
            dr = cmd.ExecuteReader(CommandBehavior.Default)
            If Not dr Is Nothing Then
                Do While dr.Read
                    ' Augmente l'espace du tableau à 1
                    ReDim Preserve Me.lstOperations(i)
                    ' Each row grows the array by one and becomes a packed OPE/NUM record. i keeps
                    ' counting into the second pass, so the type-specific rows are appended after
                    ' the shared ones.
                    Val.Total = ""
                    Val.Value("OPE") = dr.Item("OPERATION")
                    Val.Value("NUM") = dr.Item("NUMOP")
                    Me.lstOperations(i) = Val.Total
                    i += 1
                    res = True
                Loop
                dr.Close()
            End If
            ' Matches the type prefix case-insensitively. For TYPE "Pompe" (length 5), substr
            ' takes 6 characters and compares them with "pompe;".
            cmd = dbT.GetCommandSQL("SELECT * FROM OPERATIONS WHERE [FAM]=$FAM AND [OPERATION] NOTNULL AND lower(substr([OPERATION],1," & Me.element(GetIndexOfChamps("TYPE")).Length + 1 & ")) = lower($TYPE || ';') ORDER BY [NUMOP] asc")
            Dim P1 As SQLiteParameter = cmd.CreateParameter
            P1.DbType = DbType.StringFixedLength
            P1.Direction = ParameterDirection.Input
            P1.ParameterName = "$FAM"
            P1.Size = DBSizes(GetIndexOfChamps("FAM"))
            P1.Value = Me.element(GetIndexOfChamps("FAM"))
            cmd.Parameters.Add(P1)
            Dim P2 As SQLiteParameter = cmd.CreateParameter
            ' $TYPE is bound as a plain string because the statement appends ';' to it before
            ' comparing.
            P2.DbType = DbType.String
            P2.Direction = ParameterDirection.Input
            P2.ParameterName = "$TYPE"
            P2.Value = Me.element(GetIndexOfChamps("TYPE"))
            cmd.Parameters.Add(P2)
            dr = cmd.ExecuteReader(CommandBehavior.Default)
            If Not dr Is Nothing Then
                Do While dr.Read
                    ' Augmente l'espace du tableau à 1
                    ReDim Preserve Me.lstOperations(i)
                    Val.Total = ""
                    ' The "TYPE;" prefix is cut off, so "Pompe;Vidange" is listed as "Vidange".
                    Val.Value("OPE") = CStr(dr.Item("OPERATION")).Substring(Me.element(GetIndexOfChamps("TYPE")).Length + 1)
                    Val.Value("NUM") = dr.Item("NUMOP")
                    Me.lstOperations(i) = Val.Total
                    res = True
                    i += 1
                Loop
                dr.Close()
            End If
            dbT.CloseConnexion()
            Val = Nothing
        End If
        ' The net effect is that the button is enabled exactly when res is True.
        If res Then Me.PCB_Operations.Enabled = True Else Me.PCB_Operations.Enabled = res
    End Sub

    ''' <summary>
    ''' Shows every loaded operation as a checkbox in FrmOperations. OPERA holds one '1'/'0' flag
    ''' per checkbox in panel order; it is used to pre-check the boxes, and on OK it is rebuilt from
    ''' them and saved.
    ''' </summary>
    Private Sub PCB_Operations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Operations.Click
        If Me.lstOperations.Length <= 0 Then Exit Sub
        Dim val As New ExtraInfo
        Dim i As Integer, newOP As String
        fOperations = New FrmOperations
        fOperations.CtrlCBL.Clear()
        For i = i To Me.lstOperations.Length - 1
            ' Blank entries are not added, including the placeholder left when nothing loaded.
            If Me.lstOperations(i) <> "" Then
                val.Total = Me.lstOperations(i)
                fOperations.CtrlCBL.Add(val.Value("OPE"), val.Value("NUM"), False)
            End If
        Next
        ' The loop leaves i equal to lstOperations.Length, and that number is what LBL_NB
        ' displays.
        fOperations.LBL_NB.Text = i.ToString
        val = Nothing

        If Me.element(GetIndexOfChamps("OPERA")) <> "" Then
            Dim j As Integer, lenOpera As Integer
            j = GetIndexOfChamps("OPERA")
            ' Only as many flags as there are checkboxes are applied. For OPERA "1011" with three
            ' checkboxes, the first three characters set the boxes and the fourth is ignored.
            lenOpera = Me.element(j).Length - 1
            If lenOpera > fOperations.CtrlCBL.PNL.Controls.Count - 1 Then lenOpera = fOperations.CtrlCBL.PNL.Controls.Count - 1
            ' Character i maps to checkbox i, and any character other than '1' clears that
            ' checkbox.
            For i = 0 To lenOpera
                If Me.element(j).Substring(i, 1) = "1" Then
                    CType(fOperations.CtrlCBL.PNL.Controls.Item(i), CheckBox).Checked = True
                Else
                    CType(fOperations.CtrlCBL.PNL.Controls.Item(i), CheckBox).Checked = False
                End If
            Next
        End If
        fOperations.CtrlCBL.Refresh()
        If fOperations.ShowDialog() = Windows.Forms.DialogResult.OK Then
            newOP = ""
            ' The new string has exactly one character per checkbox. With four boxes of which the
            ' first and third are checked, it becomes "1010".
            For i = 0 To fOperations.CtrlCBL.PNL.Controls.Count - 1
                If CType(fOperations.CtrlCBL.PNL.Controls.Item(i), CheckBox).Checked = True Then
                    newOP = newOP & "1"
                Else
                    newOP = newOP & "0"
                End If
            Next
            Me.MAJ_Element("OPERA", newOP)
        End If
    End Sub

    ''' <summary>
    ''' Opens FrmStock with the family label, type, code and quantity. On OK, it writes the new
    ''' quantity to NBRE in a copy of element, appends Q to TOUREFF once, saves through MiseAJour
    ''' and refreshes the display.
    ''' </summary>
    Private Sub PCB_Stock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Stock.Click
        'gestion du cas où la base n'existe plus / et une appli tiers l'a renommée
        If Not System.IO.File.Exists(gPPCTelvitia.dbName) Then
            MsgBox("la base actuelle n'existe plus.")
            Me.DBExplorateur()
            Exit Sub
        End If

        Dim fStock As New FrmStock()
        Try
            ' The display name is taken from Familles at the position of the FAM tag in
            ' TagFamilles. An absent tag gives index -1, so the lookup throws and the raw tag is
            ' shown instead.
            fStock.eFamille = "FAMILLE : " & Familles(Array.IndexOf(TagFamilles, element(GetIndexOfChamps("FAM")), 0, TagFamilles.Length))
        Catch ex As Exception
            fStock.eFamille = "FAMILLE : " & element(GetIndexOfChamps("FAM"))
        End Try
        fStock.eType = "TYPE : " & element(GetIndexOfChamps("TYPE"))
        fStock.eCode = "CODE : " & element(GetIndexOfChamps("CODE"))
        Try
            ' A non-numeric NBRE falls back to 0 instead of stopping the dialog.
            fStock.eStock = CInt(element(GetIndexOfChamps("NBRE")))
        Catch ex As Exception
            fStock.eStock = 0
        End Try
        If fStock.ShowDialog = Windows.Forms.DialogResult.OK Then
            'Mise à jour de l'élément
            Dim i%, newELEMENT$()
            ' The changes go into a copy, and element itself is not written by this handler.
            ReDim newELEMENT(element.Length - 1)
            For i = 0 To element.Length - 1
                newELEMENT(i) = element(i)
            Next
            newELEMENT(GetIndexOfChamps("NBRE")) = fStock.eStock.ToString
            ' Q is appended only when absent. For example, TOUREFF "D" becomes "DQ", and "DQ"
            ' stays as it is.
            If newELEMENT(GetIndexOfChamps("TOUREFF")).IndexOf("Q") <= -1 Then _
                newELEMENT(GetIndexOfChamps("TOUREFF")) = newELEMENT(GetIndexOfChamps("TOUREFF")) & "Q"
            If Not Me.MiseAJour(newELEMENT) Then
                MsgBox("Impossible de mettre à jour l'élément")
            Else
                Me.rafraichir(0)
            End If
            ReDim newELEMENT(0)
            newELEMENT = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Asks for a location code through FrmEchange and strips one leading '/'. It then moves to the
    ''' element that RechercheElement finds on the LIEU field.
    ''' </summary>
    Private Sub PCB_RechercheLoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_RechercheLoc.Click
        'gestion du cas où la base n'existe plus / et une appli tiers l'a renommée
        If Not System.IO.File.Exists(gPPCTelvitia.dbName) Then
            MsgBox("la base actuelle n'existe plus.")
            Me.DBExplorateur()
            Exit Sub
        End If
        'saisie du lieu
        fEchange = New FrmEchange("", "")
        fEchange.LBL_Echange.Text = "du lieu :"
        fEchange.LBL_Echange.Visible = True
        If fEchange.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' A code such as "/A12" is searched for as "A12".
            If fEchange.newCode.Substring(0, 1) = "/" Then _
                fEchange.newCode = fEchange.newCode.Substring(1)
            'recherche du lieu
            Dim newActuel% = Me.RechercheElement(fEchange.newCode, "LIEU")
            ' A negative result means nothing was found, and index is then left unchanged.
            If newActuel >= 0 Then
                Me.index = newActuel
                Me.rafraichir(0)
            Else
                MsgBox("Localisation introuvable")
            End If
        End If
        fEchange = Nothing
    End Sub

    ''' <summary>
    ''' Opens FrmLocalisation prefilled with SITE, BATIMENT, NIVEAU, ZONE and LIEU. On OK, the five
    ''' combo texts replace those fields in a copy, D is appended to TOUREFF once, and the copy is
    ''' saved and redisplayed.
    ''' </summary>
    Private Sub PCB_Move_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Move.Click
        'gestion du cas où la base n'existe plus / et une appli tiers l'a renommée
        If Not System.IO.File.Exists(gPPCTelvitia.dbName) Then
            MsgBox("la base actuelle n'existe plus.")
            Me.DBExplorateur()
            Exit Sub
        End If
        fLocalisation = New FrmLocalisation(Me.element(GetIndexOfChamps("SITE")), Me.element(GetIndexOfChamps("BATIMENT")), Me.element(GetIndexOfChamps("NIVEAU")), Me.element(GetIndexOfChamps("ZONE")), Me.element(GetIndexOfChamps("LIEU")))
        fLocalisation.LBL_Titre.Text = "Changer la localisation :"
        If fLocalisation.ShowDialog() = Windows.Forms.DialogResult.OK Then
            'Mise à jour de l'élément
            Dim i%, newELEMENT$()
            ReDim newELEMENT(element.Length - 1)
            For i = 0 To newELEMENT.Length - 1
                newELEMENT(i) = element(i)
            Next
            newELEMENT(GetIndexOfChamps("SITE")) = fLocalisation.CBX_SITE.Text
            newELEMENT(GetIndexOfChamps("BATIMENT")) = fLocalisation.CBX_Batiment.Text
            newELEMENT(GetIndexOfChamps("NIVEAU")) = fLocalisation.CBX_Niveau.Text
            newELEMENT(GetIndexOfChamps("ZONE")) = fLocalisation.CBX_Zone.Text
            newELEMENT(GetIndexOfChamps("LIEU")) = fLocalisation.CBX_Lieu.Text
            ' D is appended only when absent, in the same way as Q in the stock handler.
            If newELEMENT(GetIndexOfChamps("TOUREFF")).IndexOf("D") <= -1 Then _
                newELEMENT(GetIndexOfChamps("TOUREFF")) = newELEMENT(GetIndexOfChamps("TOUREFF")) & "D"
            If Not Me.MiseAJour(newELEMENT) Then
                MsgBox("Mise à jour impossible")
            Else
                Me.rafraichir(0)
            End If
            ReDim newELEMENT(0)
            newELEMENT = Nothing
        End If
        fLocalisation = Nothing
    End Sub

    ''' <summary>
    ''' Lets the user pick a new type for the element's family and code in FrmTypeChange. Only TYPE
    ''' changes in the saved copy, and TOUREFF is not marked.
    ''' </summary>
    Private Sub PCB_FamilleType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_FamilleType.Click
        'gestion du cas où la base n'existe plus / et une appli tiers l'a renommée
        If Not System.IO.File.Exists(gPPCTelvitia.dbName) Then
            MsgBox("la base actuelle n'existe plus.")
            Me.DBExplorateur()
            Exit Sub
        End If
        Dim fTypeChange As FrmTypeChange = New FrmTypeChange
        fTypeChange.eTagFamille = Me.element(GetIndexOfChamps("FAM"))
        fTypeChange.eCode = Me.element(GetIndexOfChamps("CODE"))
        fTypeChange.eType = Me.element(GetIndexOfChamps("TYPE"))
        If fTypeChange.ShowDialog = Windows.Forms.DialogResult.OK Then
            'Mise à jour de l'élément
            Dim i%, newELEMENT$()
            ReDim newELEMENT(element.Length - 1)
            For i = 0 To element.Length - 1
                newELEMENT(i) = element(i)
            Next
            newELEMENT(GetIndexOfChamps("TYPE")) = CStr(fTypeChange.CBX_Type.SelectedItem)
            If Not Me.MiseAJour(newELEMENT) Then
                MsgBox("Impossible de mettre à jour l'élément")
            Else
                Me.rafraichir(0)
            End If
            ReDim newELEMENT(0)
            newELEMENT = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Stores a replacement code in NCODE. The dialog is seeded with the current CODE and NCODE,
    ''' and the result is saved through MiseAJour.
    ''' </summary>
    Private Sub PCB_Echange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Echange.Click
        'gestion du cas où la base n'existe plus / et une appli tiers l'a renommée
        If Not System.IO.File.Exists(gPPCTelvitia.dbName) Then
            MsgBox("la base actuelle n'existe plus.")
            Me.DBExplorateur()
            Exit Sub
        End If
        fEchange = New FrmEchange(Me.element(GetIndexOfChamps("CODE")), Me.element(GetIndexOfChamps("NCODE")))
        fEchange.LBL_Echange.Text = "du remplaçant :"
        fEchange.LBL_Echange.Visible = True
        If fEchange.ShowDialog = Windows.Forms.DialogResult.OK Then
            'Mise à jour de l'élément
            Dim i%, newELEMENT$()
            ReDim newELEMENT(element.Length - 1)
            For i = 0 To element.Length - 1
                newELEMENT(i) = element(i)
            Next
            newELEMENT(GetIndexOfChamps("NCODE")) = fEchange.newCode
            fEchange = Nothing
            If Not Me.MiseAJour(newELEMENT) Then
                MsgBox("Impossible de mettre à jour l'élément")
            End If
            ReDim newELEMENT(0)
            newELEMENT = Nothing
        End If
        fEchange = Nothing
    End Sub

    ''' <summary>
    ''' Shows the filter dialog, which is created once and then reused with site, building and level
    ''' taken from the current element. OK turns filter mode on and stores getFiltre; any other
    ''' result turns filter mode off.
    ''' </summary>
    Private Sub PCB_Filtre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Filtre.Click
        'gestion du cas où la base n'existe plus / et une appli tiers l'a renommée
        If Not System.IO.File.Exists(gPPCTelvitia.dbName) Then
            MsgBox("la base actuelle n'existe plus.")
            Me.DBExplorateur()
            Exit Sub
        End If
        Dim oldFilter As Boolean = Me.ModeFiltre
        Dim oldActuelFiltre As String
        If Me.monFiltre Is Nothing Then
            ' On first use there is no previous filter, so the comparison at the end uses an empty
            ' string.
            Me.monFiltre = New FrmFiltre(Me.element(GetIndexOfChamps("FAM")), Me.element(GetIndexOfChamps("SITE")), Me.element(GetIndexOfChamps("BATIMENT")), Me.element(GetIndexOfChamps("NIVEAU")), gParametres.isOrdonner)
            oldActuelFiltre = ""
        Else
            'Changement du site & batiment & niveau depuis le dernier élément scanné
            Me.monFiltre.dSite = Me.element(GetIndexOfChamps("SITE"))
            Me.monFiltre.dBatiment = Me.element(GetIndexOfChamps("BATIMENT"))
            Me.monFiltre.dNiveau = Me.element(GetIndexOfChamps("NIVEAU"))
            oldActuelFiltre = Me.getFiltre
        End If
        ' isLoaded is cleared before each showing when gParametres.isOrdonner is set.
        If gParametres.isOrdonner Then Me.monFiltre.isLoaded = False
        If Me.monFiltre.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.ModeFiltre = True
            Me.actuelFiltre = Me.getFiltre
            ' Index 0 is treated as no family. A chosen family with a NOM locks the family
            ' selector on that value.
            If Me.monFiltre.CBX_Famille.SelectedIndex > 0 Then 'Une famille est choisie
                Dim item As ExtraInfo
                item = CType(Me.monFiltre.CBX_Famille.SelectedItem, ExtraInfo)
                If item.Value("NOM") <> "" Then
                    Me.CtrlPBX_Familles.SelectedValue = item.Value("NOM")
                    Me.CtrlPBX_Familles.Enabled = False
                End If
            Else
                Me.CtrlPBX_Familles.Enabled = True
            End If
            Me.PCB_Filtre.BackColor = Color.Red
        Else
            Me.DesactivationFiltre()
        End If
        ' The count and display are recomputed only when the mode or the filter text changed; nbVu
        ' is set to -1 before getNBElement recounts. An unchanged filter just reactivates the
        ' form.
        If oldFilter <> Me.ModeFiltre OrElse oldActuelFiltre.CompareTo(Me.actuelFiltre) <> 0 Then
            Me.nbVu = -1
            Me.getNBElement()
            Me.rafraichir(0)
        Else : Me.Activate()
        End If
    End Sub

    ''' <summary>
    ''' Leaves filter mode, clears the filter text and restores the button's default colour. The
    ''' family selector is re-enabled only when it holds more than one entry.
    ''' </summary>
    Private Sub DesactivationFiltre()
        Me.ModeFiltre = False
        Me.actuelFiltre = ""
        If Me.CtrlPBX_Familles.GetNBElement > 1 Then Me.CtrlPBX_Familles.Enabled = True
        Me.PCB_Filtre.BackColor = Me.defColorButton
    End Sub

    ''' <summary>
    ''' After the database check, hands over to TXTSearch with both flags False.
    ''' </summary>
    Private Sub PCB_Recherche_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Recherche.Click
        'gestion du cas où la base n'existe plus / et une appli tiers l'a renommée
        If Not System.IO.File.Exists(gPPCTelvitia.dbName) Then
            MsgBox("la base actuelle n'existe plus.")
            Me.DBExplorateur()
            Exit Sub
        End If
        Me.TXTSearch(False, False)
    End Sub

#End Region

End Class
