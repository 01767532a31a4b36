' Implements element lookup and navigation over the ELEMENTS table of the current SQLite database
' for the main form, along with stock editing, database selection and end-of-work logging.
' RechercheElement turns a searched value into an element NUM through a chain of progressively
' wider queries, and reports special cases with negative codes. SuivantNonVu and PrecedentVu step
' from the current index to the next unseen or previous seen element; the menu handlers then move
' index and call rafraichir(0) on success. These methods share the form state element, index,
' actuelFiltre, ModeFiltre and monFiltre. RechercheElement filters with actuelFiltre while the
' navigation pair goes through getFiltre, and AnnulerFiltre and DBExplorateur reset that state.
Imports PocketControl
Imports VBNorvato
Imports RFIDControl
Imports SymbolControl
Imports System.Data.SQLite

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' retourne l'index de l'élément recherché dans la DB
    ''' </summary>
    Public Function RechercheElement(ByVal valeur As String, Optional ByVal col As String = "CODE") As Integer

        ' Returns the NUM of the matching element, or a code: -1 when nothing matches, and -2 when
        ' a match exists only outside the active filter or the first unseen element is outside it.
        ' -3 means that in ordered mode an unseen match exists but is not the first unseen
        ' element. 0 comes back when the database file is missing or the connection fails, since
        ' Exit Function leaves the Integer default.
        Dim sqlCmd As SQLiteCommand
        Dim sqlDr As SQLiteDataReader
        Dim sqlrq As String
        Dim ElementTrouve As Integer

        Dim sqlparam As SQLiteParameter

        Dim filtreValue As String

        Dim filtreIndex As Int32

        Dim tagFilterValue As String = ""

        'Recherche le code element et rempli la valeur elementensours avec le code element trouvé
        filtreValue = CtrlPBX_Familles.SelectedValue

        If System.IO.File.Exists(gPPCTelvitia.dbName) = False Then Exit Function

        'L'élément en cours correspond déjà au code recherché
        If gParametres.newFamilles.IndexOf(",") = -1 And element(GetIndexOfChamps(col)).CompareTo(valeur) = 0 Then
            ' When newFamilles holds no comma and the loaded element already has valeur in col,
            ' its own NUM is returned without any query. And evaluates both operands, so element
            ' is indexed even when newFamilles contains a comma.
            RechercheElement = element(GetIndexOfChamps("NUM"))
            Exit Function
        End If

        ElementTrouve = -1
        'On souhaite un elem suivant, même si VU ou non

        'Il reste des elem a rechercher
        If NBElement <= 0 Then
            ' An empty element set ends the search with -1 before any connection is opened.
            RechercheElement = -1
            Exit Function
        End If

        Dim DB As SQLiteDBTools
        DB = New SQLiteDBTools(gPPCTelvitia.dbName)

        ' On failure the user is told and the function returns 0, not -1.
        If DB.OpenConnexion() = False Then
            MsgBox("Problème de connexion à la base")
            Exit Function
        End If

        'Donc on recherche a partir de l'element en  cours la suivant
        sqlrq = "SELECT [NUM] FROM [ELEMENTS] WHERE [" & col & "] LIKE $" & col & " AND [NUM]> " & element(GetIndexOfChamps("NUM"))

        'Recherche du filtre actuel
        If Not actuelFiltre = "" Then
            ' The first pass looks for the nearest match strictly after the current NUM, so
            ' repeated searches for one value move forward through duplicates. col is written into
            ' the SQL text both as the bracketed column and as the parameter name, and LIKE lets
            ' valeur carry % or _ wildcards. actuelFiltre is a raw SQL condition appended as is.
            sqlrq = sqlrq & " AND " & actuelFiltre
        End If

        'Recherche filtre familles
        If Not (filtreValue.ToLower() = "tout" Or filtreValue = "") And gParametres.isRonde() = False Then
            ' The family filter applies unless the combo shows "tout" in any case or nothing, or a
            ' round (isRonde) is in progress. The displayed name is mapped to its stored tag by
            ' position in Familles and TagFamilles; if the name is absent, tagFilterValue stays
            ' empty.
            filtreIndex = Array.IndexOf(Familles, CtrlPBX_Familles.SelectedValue, 0, Familles.Length)

            If filtreIndex > -1 Then tagFilterValue = TagFamilles(filtreIndex)
            sqlrq = sqlrq & " AND [FAM] LIKE $TAGFAM "
        End If

        'Seulement ceux qui sont ordonnés si en cours d'inventaire
        If gParametres.isOrdonner() = True Then
            ' In ordered mode only validated elements (VALID='Y') are candidates in these passes;
            ' unseen elements are handled by the NUMMin block further down.
            sqlrq = sqlrq & " AND ([VALID]='Y' AND [VALID] IS NOT NULL) "
        End If

        sqlrq = sqlrq & " ORDER BY [NUM] ASC LIMIT 1"

        sqlCmd = DB.GetCommandSQL(sqlrq)

        ' A fixed-length string parameter, sized from DBSizes for this column, is bound to the
        ' $col placeholder written into the query.
        sqlparam = sqlCmd.CreateParameter()
        sqlparam.DbType = DbType.StringFixedLength
        sqlparam.Direction = ParameterDirection.Input
        sqlparam.ParameterName = "$" & col
        sqlparam.Size = DBSizes(GetIndexOfChamps(col))
        sqlparam.Value = valeur
        sqlCmd.Parameters.Add(sqlparam)
        ' $TAGFAM is bound only when the family clause was appended to the query text.
        If sqlrq.Contains("$TAGFAM") Then sqlCmd.Parameters.AddWithValue("$TAGFAM", tagFilterValue)

        sqlDr = sqlCmd.ExecuteReader(CommandBehavior.Default)

        If Not sqlDr Is Nothing Then
            If sqlDr.Read() Then
                ElementTrouve = sqlDr.Item(0)
            End If
            sqlDr.Close()
        End If

        sqlDr = Nothing
        sqlCmd = Nothing

        'Si il n'y a pas de suivant, recherche sans ordre actuel (continue en arrière)
        If ElementTrouve = -1 Then

            ' The second pass repeats the search from the lowest NUM, wrapping around when nothing
            ' follows the current element. Example: matches at NUM 3 and 8 with current NUM 9 give
            ' an empty first pass, and this returns 3. Here the family filter is used only when
            ' actuelFiltre is empty.
            sqlrq = "SELECT [NUM] FROM [ELEMENTS] WHERE [" & col & "] LIKE $" & col

            'Recherche du filtre actuel
            If Not actuelFiltre = "" Then
                sqlrq = sqlrq & " AND " & actuelFiltre
            ElseIf Not (filtreValue.ToLower() = "tout" Or filtreValue = "") And gParametres.isRonde() = False Then
                'Si pas de filtre, recherche filtre familles
                filtreIndex = Array.IndexOf(Familles, CtrlPBX_Familles.SelectedValue, 0, Familles.Length)

                If filtreIndex > -1 Then tagFilterValue = TagFamilles(filtreIndex)
                sqlrq = sqlrq & " AND [FAM] LIKE $TAGFAM "
            End If

            'Seulement ceux qui sont ordonnés si en cours d'inventaire
            If gParametres.isOrdonner() = True Then
                sqlrq = sqlrq & " AND ([VALID]='Y' AND [VALID] IS NOT NULL) "
            End If

            sqlrq = sqlrq & " ORDER BY [NUM] ASC LIMIT 1"

            sqlCmd = DB.GetCommandSQL(sqlrq)

            sqlparam = sqlCmd.CreateParameter()
            sqlparam.DbType = DbType.StringFixedLength
            sqlparam.Direction = ParameterDirection.Input
            sqlparam.ParameterName = "$" & col
            sqlparam.Size = DBSizes(GetIndexOfChamps(col))
            sqlparam.Value = valeur
            sqlCmd.Parameters.Add(sqlparam)
            If sqlrq.Contains("$TAGFAM") Then sqlCmd.Parameters.AddWithValue("$TAGFAM", tagFilterValue)

            sqlDr = sqlCmd.ExecuteReader(CommandBehavior.Default)

            If Not sqlDr Is Nothing Then
                If sqlDr.Read() Then
                    ElementTrouve = sqlDr.Item(0)
                End If
                sqlDr.Close()
            End If

            sqlDr = Nothing
            sqlCmd = Nothing

        End If

        'Ce bloc doit être appelé uniquement si InOrder=True. Il est traîté de A-Z si le fichier est rempli, mais si l'inventaire est en cours
        If ElementTrouve = -1 And gParametres.isOrdonner() = True Then
            ' In ordered mode with no validated match, the next expected element is the lowest
            ' unseen NUM, taken without any filter. The search succeeds only if that element
            ' itself holds valeur. Example: unseen NUMs 12 and 20 with valeur stored in 20 means
            ' 12 does not match, and the duplicate check below yields -3.
            Dim NUMMin As Integer
            NUMMin = -1

            'recherche NUM Min pas yet VU
            sqlrq = "SELECT MIN([NUM]) FROM [ELEMENTS] WHERE [VALID]!='Y' OR [VALID] IS NULL"

            sqlCmd = DB.GetCommandSQL(sqlrq)

            sqlDr = sqlCmd.ExecuteReader(CommandBehavior.Default)
            If Not sqlDr Is Nothing Then
                If sqlDr.Read() Then
                    ' MIN over no rows yields one NULL row, hence the IsDBNull test; NUMMin stays
                    ' -1 when every element is validated.
                    If Not sqlDr.IsDBNull(0) Then NUMMin = sqlDr.Item(0)
                End If
                sqlDr.Close()

                sqlCmd = Nothing
                sqlDr = Nothing

                If NUMMin > -1 Then

                    'recherche l'élément à partir du premier élément 
                    sqlrq = "SELECT NUM," & col & " FROM [ELEMENTS] WHERE [" & col & "] LIKE $" & col & " AND NUM=" & NUMMin

                    sqlCmd = DB.GetCommandSQL(sqlrq)

                    sqlparam = sqlCmd.CreateParameter()
                    sqlparam.DbType = DbType.StringFixedLength
                    sqlparam.Direction = ParameterDirection.Input
                    sqlparam.ParameterName = "$" & col
                    sqlparam.Size = DBSizes(GetIndexOfChamps(col))
                    sqlparam.Value = valeur
                    sqlCmd.Parameters.Add(sqlparam)

                    sqlDr = sqlCmd.ExecuteReader(CommandBehavior.Default)

                    If Not sqlDr Is Nothing Then
                        If sqlDr.Read() Then
                            ElementTrouve = sqlDr.Item(0)

                        End If
                        sqlDr.Close()
                        sqlCmd = Nothing
                        sqlDr = Nothing
                    End If

                    'Integrer filtre en cours ?
                    If ElementTrouve > -1 And Not actuelFiltre = "" Then
                        ' The matching first unseen element is re-checked against actuelFiltre; if
                        ' the filter excludes it, the result becomes -2.
                        Dim ElemHorsFiltre As Boolean = False
                        sqlrq = "SELECT NUM FROM [ELEMENTS] WHERE NUM=" & ElementTrouve & " AND " & actuelFiltre
                        sqlCmd = DB.GetCommandSQL(sqlrq)

                        sqlDr = sqlCmd.ExecuteReader(CommandBehavior.Default)

                        If Not sqlDr Is Nothing Then
                            If sqlDr.Read() Then
                                ElementTrouve = sqlDr.Item(0)
                            Else
                                ElemHorsFiltre = True

                            End If
                            sqlDr.Close()
                            sqlCmd = Nothing
                            sqlDr = Nothing
                        End If

                        If ElemHorsFiltre = True Then ElementTrouve = -2
                    Else

                        'Avant de traiter le cas -3, vérifier dans l'ensemble des non vus qu'il existe un doublon
                        If ElementTrouve = -1 Then

                            ' Reached when the first unseen element does not hold valeur: any
                            ' other unseen element holding it means the value was scanned out of
                            ' order, reported as -3.
                            Dim element_nonvu_double As Boolean
                            element_nonvu_double = False

                            sqlrq = "SELECT [NUM] FROM [ELEMENTS] WHERE [" & col & "] LIKE $" & col & " AND ([VALID]!='Y' OR [VALID] IS NULL)"

                            sqlCmd = DB.GetCommandSQL(sqlrq)

                            sqlparam = sqlCmd.CreateParameter()
                            sqlparam.DbType = DbType.StringFixedLength
                            sqlparam.Direction = ParameterDirection.Input
                            sqlparam.ParameterName = "$" & col
                            sqlparam.Size = DBSizes(GetIndexOfChamps(col))
                            sqlparam.Value = valeur
                            sqlCmd.Parameters.Add(sqlparam)

                            sqlDr = sqlCmd.ExecuteReader(CommandBehavior.Default)

                            If Not sqlDr Is Nothing Then
                                If sqlDr.Read() Then
                                    element_nonvu_double = True

                                End If
                                sqlDr.Close()
                            End If

                            sqlCmd = Nothing
                            sqlDr = Nothing

                            If element_nonvu_double = True Then ElementTrouve = -3

                        End If
                    End If
                End If
            End If

            'Si toujours -1, il reste un dernier cas possible:
            'un autre element existe mais il est en dehors du filtre 
            'et est déjà traité (VALID=Y)

            If ElementTrouve = -1 And Not actuelFiltre = "" Then
                ' The filtered passes found nothing, so a validated match found here lies outside
                ' actuelFiltre. If the user drops the filter, its NUM is returned; otherwise the
                ' result is -2.
                sqlrq = "SELECT [NUM] FROM [ELEMENTS] WHERE [" & col & "] LIKE $" & col & " AND [VALID]='Y'"

                sqlCmd = DB.GetCommandSQL(sqlrq)

                sqlparam = sqlCmd.CreateParameter()
                sqlparam.DbType = DbType.StringFixedLength
                sqlparam.Direction = ParameterDirection.Input
                sqlparam.ParameterName = "$" & col
                sqlparam.Size = DBSizes(GetIndexOfChamps(col))
                sqlparam.Value = valeur
                sqlCmd.Parameters.Add(sqlparam)

                sqlDr = sqlCmd.ExecuteReader(CommandBehavior.Default)

                If Not sqlDr Is Nothing Then
                    If sqlDr.Read() Then
                        ElementTrouve = sqlDr.Item(0)
                    End If
                    sqlDr.Close()
                End If

                sqlDr = Nothing
                sqlCmd = Nothing

                If ElementTrouve > -1 Then
                    If (MsgBox("Element trouvé mais en dehors du filtre. Voulez-vous annuler le filtre?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes) Then

                        ' AnnulerFiltre clears actuelFiltre and ModeFiltre, and the found NUM then
                        ' falls through to the normal return below.
                        AnnulerFiltre()

                    Else
                        DB.CloseConnexion()
                        RechercheElement = -2
                        Exit Function
                    End If
                End If

            End If

            DB.CloseConnexion()
            RechercheElement = ElementTrouve

        Else

            ' In unordered mode, or once a match is found: when the filtered passes failed, an
            ' unfiltered search that finds the value returns -2 without asking the user.
            If ElementTrouve = -1 And Not actuelFiltre = "" Then
                sqlrq = "SELECT [NUM] FROM [ELEMENTS] WHERE [" & col & "] LIKE $" & col

                sqlCmd = DB.GetCommandSQL(sqlrq)

                sqlparam = sqlCmd.CreateParameter()
                sqlparam.DbType = DbType.StringFixedLength
                sqlparam.Direction = ParameterDirection.Input
                sqlparam.ParameterName = "$" & col
                sqlparam.Size = DBSizes(GetIndexOfChamps(col))
                sqlparam.Value = valeur
                sqlCmd.Parameters.Add(sqlparam)

                sqlDr = sqlCmd.ExecuteReader(CommandBehavior.Default)

                If Not sqlDr Is Nothing Then
                    If sqlDr.Read() Then
                        ElementTrouve = sqlDr.Item(0)
                    End If
                    sqlDr.Close()
                End If

                sqlDr = Nothing
                sqlCmd = Nothing

                If ElementTrouve > -1 Then

                    DB.CloseConnexion()
                    RechercheElement = -2
                    Exit Function
                End If


            End If

            DB.CloseConnexion()
            RechercheElement = ElementTrouve
        End If

    End Function

    Public Sub AnnulerFiltre()

        ' Clears all filter state so that getFiltre and RechercheElement stop filtering; nbVu is
        ' set to -1 before getNBElement is called.
        If Not monFiltre Is Nothing Then monFiltre.isLoaded = False

        ModeFiltre = False
        actuelFiltre = ""
        nbVu = -1

        getNBElement()
    End Sub

    Private Sub IMG_Filtre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Function getFiltre() As String

        ' Gives the filter text appended as SQL by the navigation queries. It is empty unless
        ' ModeFiltre is set and a monFiltre object exists.
        If ModeFiltre = False Then Return ""
        If Me.monFiltre Is Nothing Then
            Return ""
        Else
            Return Me.monFiltre.getFiltre

        End If

    End Function


    Private Sub FrmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' On closing, the sound object is released and the start bar is shown again.
        pSound = Nothing
        gStartBar.ShowStartBar()


    End Sub

    Private Sub FrmMain_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Losing activation turns the barcode reader off, moves focus to the search box and shows
        ' the start bar.
        monLecteurCodeBar.Desactivation()
        TXT_Search.Focus()
        gStartBar.ShowStartBar()

    End Sub
#Region "Acquisition image"

    Private Sub PIC_STOCK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The stock dialog works on the current element, so a vanished database file sends the
        ' user to the database chooser instead.
        If System.IO.File.Exists(gPPCTelvitia.dbName) = False Then
            MsgBox("la base actuelle n'existe plus.")
            DBExplorateur()
            Exit Sub
        End If

        Dim pStock As FrmStock

        pStock = New FrmStock

        Try
            ' The stored FAM tag is shown as its family name. When the tag is not in TagFamilles,
            ' IndexOf gives -1, indexing Familles throws, and the raw tag is shown instead.
            pStock.eFamille = "FAMILLE : " & Familles(Array.IndexOf(TagFamilles, element(GetIndexOfChamps("FAM")), 0, TagFamilles.Length))
        Catch ex As Exception
            pStock.eFamille = "FAMILLE : " & element(GetIndexOfChamps("FAM"))
        End Try
        pStock.eType = "TYPE : " & element(GetIndexOfChamps("TYPE"))
        pStock.eCode = "CODE : " & element(GetIndexOfChamps("CODE"))

        Try
            ' A NBRE value that cannot be assigned falls back to a stock of 0.
            pStock.eStock = element(GetIndexOfChamps("NBRE"))
        Catch ex As Exception
            pStock.eStock = 0
        End Try

        If pStock.ShowDialog() = DialogResult.OK Then


            Dim i As Int32
            Dim monTmp() As String

            ' The update is built on a copy of element whose NBRE field holds the edited stock, so
            ' element is not changed here. The view is refreshed only when MiseAJour reports
            ' success.
            ReDim monTmp(element.Length - 1)

            For i = 0 To element.Length - 1
                monTmp(i) = element(i)
            Next

            monTmp(GetIndexOfChamps("NBRE")) = pStock.eStock.ToString

            If (MiseAJour(monTmp) = False) Then
                MsgBox("Impossible de mettre à jour l'élément")
            Else
                rafraichir(0)
            End If

            ReDim monTmp(0)
            monTmp = Nothing
        End If


    End Sub
#End Region


    Public Function SuivantNonVu() As Int32

        'recherche du prochain ou index>index
        Dim DB As SQLiteDBTools
        Dim sql As String

        ' Returns the NUM of the next unseen element after index. It returns -2 when index is
        ' already at maxElement or beyond, -1 when none is found or the connection fails, and 0
        ' when the database file is missing.
        If System.IO.File.Exists(gPPCTelvitia.dbName) = False Then Exit Function

        'recherche a partir du prochain élément
        If Not index < maxElement Then
            SuivantNonVu = -2
            Exit Function
        End If

        Dim ElementTrouve As Integer
        ElementTrouve = -1

        ' Unseen means VALID other than 'Y', or NULL. The filter comes from getFiltre, and
        ' ascending order with LIMIT 1 picks the nearest following NUM. Example: index 7 with
        ' unseen NUMs 4, 9 and 15 gives 9.
        sql = "SELECT [NUM] FROM [ELEMENTS] WHERE [NUM]>" & index & " AND ([VALID]<>'Y' OR [VALID] is NULL) "

        If Not getFiltre() = "" Then sql = sql & " AND " & getFiltre()

        sql = sql & " ORDER BY [NUM] ASC LIMIT 1"

        DB = New SQLiteDBTools(gPPCTelvitia.dbName)

        If DB.OpenConnexion = False Then
            DB = Nothing
            SuivantNonVu = -1

            Exit Function
        End If

        ' The result is read from the reader left in DB.dr by ExecuteSimpleSQL, which is closed
        ' after the single read.
        If (DB.ExecuteSimpleSQL(sql) Is Nothing) = False Then
            If DB.dr.Read() Then
                ElementTrouve = DB.dr.Item(0)
            End If
            DB.dr.Close()
        End If

        DB.CloseConnexion()

        SuivantNonVu = ElementTrouve

    End Function
    Public Function PrecedentVu() As Int32

        Dim DB As SQLiteDBTools
        Dim sql As String
        Dim ElementTrouve As Int32

        ' Mirror of SuivantNonVu: it returns the nearest validated NUM below index. It returns -2
        ' when index is at minElement or below, -1 when none is found or on connection failure,
        ' and 0 when the file is missing.
        If System.IO.File.Exists(gPPCTelvitia.dbName) = False Then Exit Function

        If Not index > minElement Then
            PrecedentVu = -2
            Exit Function
        End If

        ElementTrouve = -1
        ' Example: index 7 with validated NUMs 2, 5 and 9; descending order with LIMIT 1 returns
        ' 5.
        sql = "SELECT NUM FROM ELEMENTS WHERE NUM<" & index & " AND VALID='Y' "

        If Not getFiltre() = "" Then sql = sql & " AND " & getFiltre()
        sql = sql & " ORDER BY [NUM] DESC LIMIT 1"

        DB = New SQLiteDBTools(gPPCTelvitia.dbName)

        If DB.OpenConnexion = False Then
            DB = Nothing
            PrecedentVu = -1

            Exit Function
        End If

        If (DB.ExecuteSimpleSQL(sql) Is Nothing) = False Then
            If DB.dr.Read() Then
                ElementTrouve = DB.dr.Item(0)
            End If
            DB.dr.Close()
        End If

        DB.CloseConnexion()

        PrecedentVu = ElementTrouve

    End Function

    Private Sub IMNU_NextNoValid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IMNU_NextNoValid.Click
        Dim newElement As Int32

        If System.IO.File.Exists(gPPCTelvitia.dbName) = False Then
            MsgBox("la base actuelle n'existe plus.")
            DBExplorateur()
            Exit Sub
        End If

        ' Only a positive result moves index and refreshes the view. -1 gets a message that
        ' depends on whether a filter is active, and -2 (already at the last element) is silent.
        newElement = SuivantNonVu()

        If newElement > 0 Then

            index = newElement
            rafraichir(0)
            Exit Sub
        ElseIf newElement = -1 Then

            If (Not getFiltre() = "") Then
                MsgBox("aucun élément non vu trouvé dans les éléments suivants avec le filtre actuel.")
            Else
                MsgBox("Pas d'élément non vu dans les éléments qui suivent.")
            End If
            Exit Sub
        ElseIf newElement = -2 Then
            Exit Sub
        End If
    End Sub

    Private Sub IMNU_PrevValid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IMNU_PrevValid.Click
        Dim newElement As Int32

        If System.IO.File.Exists(gPPCTelvitia.dbName) = False Then
            MsgBox("la base actuelle n'existe plus.")
            DBExplorateur()
            Exit Sub
        End If

        ' Same handling as the next-unseen command, applied to the previous seen element.
        newElement = PrecedentVu()

        If newElement > 0 Then
            index = newElement
            rafraichir(0)
            Exit Sub
        ElseIf newElement = -1 Then
            If (Not getFiltre() = "") Then
                MsgBox("Aucun élément vu trouvé dans les éléments précédents avec le filtre actuel.")
            Else
                MsgBox("Aucun élément vu dans les éléments qui précèdent.")
            End If


            Exit Sub
        ElseIf newElement = -2 Then
            Exit Sub
        End If
    End Sub
    Private Sub IMNU_Ouvrir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IMNU_Ouvrir.Click
        DBExplorateur()
    End Sub

    Private Sub DBExplorateur()
        Dim FrmDB As FrmDatabases
        Dim rt As DialogResult
        Dim ei As ExtraInfo

        FrmDB = New FrmDatabases

        ' Filter state is dropped before the chooser opens, so the database loaded afterwards
        ' starts unfiltered.
        ModeFiltre = False
        actuelFiltre = ""
        Me.monFiltre = Nothing

        rt = FrmDB.ShowDialog()
        If rt = DialogResult.OK Then
            If Not FrmDB.NewDB Then
                ' For an existing database, the selected list item's ExtraInfo gives the path to
                ' open and the file name remembered as lastDB, so a selection must exist here. A
                ' new database skips this step and goes straight to PremierChargement.
                ei = DirectCast(FrmDB.LVW_DB.Items(FrmDB.LVW_DB.SelectedIndices(0)).Tag, ExtraInfo)
                gPPCTelvitia.dbName = ei.Value("PATH")
                gPPCTelvitia.save("general", "lastDB", ei.Value("FILENAME"), "1")
            End If
            PremierChargement()

        ElseIf rt = DialogResult.No Then
            ' No from the chooser is passed on as this form's DialogResult.
            Me.DialogResult = DialogResult.No
        End If

    End Sub

    Private Sub logFinTravail()
        ' Writes a FINTRAVAIL record to the log database only when the supervisor setting is "1".
        ' The entry carries the current database name without extension, userLogin and
        ' gParametres.General, and the log is closed only if it opened.
        If gPPCTelvitia.superviseurActif = "1" Then
            Dim DbLog As DbLog
            Dim Resultat As Boolean
            DbLog = New DbLog(gPPCTelvitia.dbLogFileName)

            Resultat = DbLog.dblog_Open

            If Resultat = True Then
                Resultat = DbLog.dblog_write(IO.Path.GetFileNameWithoutExtension(gPPCTelvitia.dbName), "", "", "", "", "", "", "", "FINTRAVAIL", "", userLogin, gParametres.General, "")
                Resultat = DbLog.dblog_Close()
            End If
        End If
    End Sub

End Class
