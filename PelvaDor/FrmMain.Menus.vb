' Menu, keyboard and RFID handlers of the main form, which work on the SQLite database named in
' gPPCTelvitia.dbName. The end-of-work handler moves rows whose VALID is 'Y' into a same-named
' archive file under gPPCTelvitia.dirRetour, or moves the whole file in total-dump mode. When no
' unvalidated rows remain, it deletes the working file and returns to the database explorer. Key
' and focus handlers steer typed or scanned input into TXT_Search. RFID actions pass through the
' shared timerAction string, which timerSCan_Tick reads and clears.
Imports VBNorvato
Imports System.Data.SQLite

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ends the work session in one of two modes. In total-dump mode the whole working file is
    ''' moved to the return directory. Otherwise validated rows are merged into an existing archive,
    ''' or into a new archive made from a copy of the working file. In both cases the working file
    ''' is deleted only when its count of unvalidated rows ends at zero.
    ''' </summary>
    Private Sub IMNU_FinTravail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IMNU_FinTravail.Click
        Dim fullDBName As String
        Dim currentDBName As String
        Dim currentbdd As SQLiteDBTools
        ' Starts at 1 so that if a count query fails or never runs, the working file is kept; only
        ' a count of exactly 0 leads to deletion.
        Dim valideFinal As Long = 1
        Dim valide As Boolean
        Dim EraseDB As Boolean
        Dim notValide As Boolean
        Dim NBELIGNE As Long


        If Not System.IO.File.Exists(gPPCTelvitia.dbName) Then
            MsgBox("la base actuelle n'existe plus.")
            Me.DBExplorateur()
            Exit Sub
        End If
        ' Logging happens before any confirmation, so a session end is logged even when the user
        ' then cancels.
        Me.logFinTravail()
        If gParametres.isVidageTotal Then
            If MsgBox("Cette action verrouille la base et la prépare pour une prochaine synchronisation. La base de donnée ne sera plus accessible. Voulez-vous continuer?", MsgBoxStyle.OkCancel, Nothing) = MsgBoxResult.Cancel Then Exit Sub
            If Not System.IO.Directory.Exists(gPPCTelvitia.dirRetour) Then System.IO.Directory.CreateDirectory(gPPCTelvitia.dirRetour)
            Try
                ' File.Move throws if the destination already exists; the message is shown and
                ' dbName stays unchanged, so the working file remains usable.
                System.IO.File.Move(gPPCTelvitia.dbName, gPPCTelvitia.dirRetour & (gPPCTelvitia.dbName.Replace(gPPCTelvitia.dirDB, "")))
            Catch ex As Exception
                MsgBox(ex.Message)
                Exit Sub
            End Try
            ' Clearing both the in-memory name and the saved lastDB entry stops the moved file
            ' from being reopened at the next start.
            gPPCTelvitia.dbName = ""
            gPPCTelvitia.save("general", "lastDB", "", "")
            Me.DBExplorateur()

            Exit Sub
        End If
        If MsgBox("Cette action verrouille définitivement toutes vos modifications et prépare la base pour une prochaine synchronisation. Les éléments modifiés ne seront plus accessibles. Voulez-vous continuer?", MsgBoxStyle.OkCancel, Nothing) = MsgBoxResult.Cancel Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        If Not System.IO.Directory.Exists(gPPCTelvitia.dirRetour) Then System.IO.Directory.CreateDirectory(gPPCTelvitia.dirRetour)
        'STOP ET ARCHIVE

        currentDBName = gPPCTelvitia.dbName
        ' The archive keeps the working file's name: dirDB is stripped from dbName and dirRetour
        ' is put in front. For example, dirDB & "site.db" becomes dirRetour & "site.db".
        fullDBName = gPPCTelvitia.dirRetour & (gPPCTelvitia.dbName.Replace(gPPCTelvitia.dirDB, ""))
        EraseDB = False

        ' An existing archive from an earlier session is merged into; otherwise a new archive is
        ' built from a copy of the working file.
        If System.IO.File.Exists(fullDBName) Then
            currentbdd = New SQLiteDBTools(fullDBName)
            If Not currentbdd.OpenConnexion() Then Exit Sub
            ' Déplacement des éléments modifiés dans la base ARCHIVE
            If Not currentbdd.ExecuteSimpleSQL("ATTACH DATABASE """ & IO.Path.GetFullPath(currentDBName) & """ AS DBSOURCE") Is Nothing Then
                ' Source rows are deleted only when the insert into the archive reports more than
                ' zero rows, so no row leaves the working file in this branch without first being
                ' inserted into the archive.
                If currentbdd.ExecuteSimpleSQL("INSERT INTO ELEMENTS (" & Join(DBChamps, ",") & ") SELECT " & Join(DBChamps, ",") & " FROM DBSOURCE.ELEMENTS WHERE (VALID='Y' AND VALID IS NOT NULL) ") > 0 Then
                    currentbdd.ExecuteSimpleSQL("DELETE FROM DBSOURCE.ELEMENTS WHERE (VALID='Y' AND VALID IS NOT NULL)")
                    ' This count decides the working file's fate: with 120 rows all validated, 120
                    ' are inserted and deleted, the count is 0 and the file is removed. If no rows
                    ' were validated, the insert reports 0, this count never runs and valideFinal
                    ' stays 1.
                    If Not currentbdd.ExecuteSimpleSQL("SELECT COUNT(NUM) FROM DBSOURCE.ELEMENTS WHERE (VALID<>'Y' OR VALID IS NULL)") Is Nothing Then
                        If currentbdd.dr.Read Then
                            valideFinal = CLng(currentbdd.dr(0))
                        End If
                        currentbdd.dr.Close()
                    End If
                End If
                currentbdd.ExecuteSimpleSQL("DETACH DATABASE DBSOURCE")
                ' The archive is compacted only when the working file is about to be deleted.
                If valideFinal <= 0 Then
                    If Not currentbdd.ExecuteSimpleSQL("VACUUM") Is Nothing Then
                    End If
                End If

            End If
            currentbdd.CloseConnexion()
            currentbdd = Nothing
            Cursor.Current = Cursors.Default
            If valideFinal = 0 Then
                Try
                    System.IO.File.Delete(currentDBName)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Exit Sub
                End Try
                gPPCTelvitia.dbName = ""
                gPPCTelvitia.save("general", "lastDB", "", "")
                Me.DBExplorateur()
            Else
                ' The working file still holds unvalidated rows, so the element count and display
                ' are reloaded from it.
                Me.getNBElement()
                Me.rafraichir(0)
            End If
        Else
            ' Création de la base archive
            valide = False
            notValide = True
            currentbdd = New SQLiteDBTools(currentDBName)
            ' Without at least one validated row there is nothing to archive, and no archive file
            ' is created.
            If Not currentbdd.ExecuteSimpleSQL("SELECT COUNT(NUM) FROM ELEMENTS WHERE (VALID='Y')") Is Nothing Then
                If currentbdd.dr.Read Then
                    If CLng(currentbdd.dr(0)) > 0 Then
                        valide = True
                    End If
                End If
                currentbdd.dr.Close()
            End If

            currentbdd.CloseConnexion()
            currentbdd = Nothing

            If Not valide Then
                MsgBox("Pas d'élément modifié trouvé!")
            Else

                ' The new archive starts as a full copy of the working file. No overwrite is
                ' needed because the branch is only reached when fullDBName does not exist.
                System.IO.File.Copy(currentDBName, fullDBName)

                ' On teste le nombres d'éléments
                currentbdd = New SQLiteDBTools(fullDBName)
                ' These two counts, taken on the copy, choose between pruning the copy and
                ' rebuilding its ELEMENTS table.
                If Not currentbdd.ExecuteSimpleSQL("SELECT COUNT(*) FROM ELEMENTS WHERE (VALID<>'Y' OR VALID IS NULL)") Is Nothing Then
                    If currentbdd.dr.Read Then
                        valideFinal = CLng(currentbdd.dr(0))
                    End If
                    currentbdd.dr.Close()
                    If Not currentbdd.ExecuteSimpleSQL("SELECT COUNT(*) FROM ELEMENTS") Is Nothing Then
                        If currentbdd.dr.Read Then
                            NBELIGNE = CLng(currentbdd.dr(0))
                        End If
                        currentbdd.dr.Close()
                    End If
                    ' The copy is pruned only when unvalidated rows exceed 200 and all rows exceed
                    ' 2.5 times that number. With 1000 rows and 300 unvalidated, 1000 > 750, so
                    ' the copy is kept and pruned. With 500 rows and 300 unvalidated, 500 ≤ 750,
                    ' so the table is rebuilt.
                    If NBELIGNE > (2.5 * valideFinal) And valideFinal > 200 Then
                        notValide = False
                    End If
                End If
                currentbdd.CloseConnexion()


                If notValide Then
                    currentbdd = New SQLiteDBTools(fullDBName)
                    If currentbdd.OpenConnexion() Then
                        ' The rebuild path drops the copied table and recreates it empty, then
                        ' fills it with validated rows from the working file. This CREATE
                        ' statement must keep every column named in DBChamps.
                        If Not currentbdd.ExecuteSimpleSQL("DROP TABLE ELEMENTS") Is Nothing Then
                            If Not currentbdd.ExecuteSimpleSQL("CREATE TABLE ELEMENTS (NUM INTEGER PRIMARY KEY AUTOINCREMENT,CODE VARCHAR(20),FAM VARCHAR(10),TYPE VARCHAR(12),SITE VARCHAR(80),BATIMENT VARCHAR(80),NIVEAU VARCHAR(80),ZONE VARCHAR(80),LIEU VARCHAR(80),INFOS VARCHAR(255),OPAUTOR VARCHAR(16),NCODE VARCHAR(20),DATE DATETIME,OBSN VARCHAR(4000),OBSA VARCHAR(32000),CARACT VARCHAR(255),TOUREFF VARCHAR(20),OPEFF VARCHAR(100),NUMOP VARCHAR(20),VALID VARCHAR(20),OPERA VARCHAR(100),ALERT VARCHAR(20),NBRE VARCHAR(8),ENTITE VARCHAR(250), IMAGES VARCHAR(255),DATE_PROVERIF DATETIME,DATE_PEREM DATETIME,DATE_PROCYCLE DATETIME,DATE_PROINTERNE DATETIME,DATE_PROCTRL DATETIME,DOCUMENT VARCHAR(255),OPAF VARCHAR(10),TOURAF VARCHAR(10),PUCE VARCHAR(255),DELAI VARCHAR(255))") Is Nothing Then
                                If Not currentbdd.ExecuteSimpleSQL("ATTACH DATABASE """ & IO.Path.GetFullPath(currentDBName) & """ AS DBSOURCE") Is Nothing Then
                                    If currentbdd.ExecuteSimpleSQL("INSERT INTO ELEMENTS (" & Join(DBChamps, ",") & ") SELECT " & Join(DBChamps, ",") & " FROM DBSOURCE.ELEMENTS WHERE (VALID='Y' AND VALID IS NOT NULL) ") > 0 Then
                                        currentbdd.ExecuteSimpleSQL("DELETE FROM DBSOURCE.ELEMENTS WHERE (VALID='Y' AND VALID IS NOT NULL)")
                                        ' EraseDB is set only when rows were actually inserted
                                        ' into the archive and removed from the source.
                                        EraseDB = True
                                    End If
                                    currentbdd.ExecuteSimpleSQL("DETACH DATABASE DBSOURCE")
                                End If
                            End If
                        End If
                        currentbdd.CloseConnexion()
                    End If
                Else
                    ' on efface directement les valides
                    currentbdd = New SQLiteDBTools(currentDBName)
                    ' In the prune path the copy already holds the validated rows, so they are
                    ' simply deleted from the working file.
                    If Not currentbdd.ExecuteSimpleSQL("DELETE FROM ELEMENTS WHERE (VALID='Y' AND VALID IS NOT NULL)") Is Nothing Then
                        EraseDB = True
                        If Not currentbdd.ExecuteSimpleSQL("SELECT COUNT(NUM) FROM ELEMENTS WHERE (VALID<>'Y' OR VALID IS NULL)") Is Nothing Then
                            If currentbdd.dr.Read Then
                                valideFinal = CLng(currentbdd.dr(0))
                            End If
                            currentbdd.dr.Close()
                        End If
                    End If
                    currentbdd.CloseConnexion()

                End If
                currentbdd = Nothing

                ' In the prune path the copy still holds the unvalidated rows, and they are
                ' removed here so that the archive keeps only validated ones. In the rebuild path
                ' the table holds only 'Y' rows, so this delete finds nothing.
                If EraseDB And valideFinal > 0 Then
                    currentbdd = New SQLiteDBTools(fullDBName)
                    If Not currentbdd.ExecuteSimpleSQL("DELETE FROM ELEMENTS WHERE (VALID<>'Y' OR VALID IS NULL)") Is Nothing Then
                        EraseDB = True
                    End If
                    currentbdd.CloseConnexion()
                    currentbdd = Nothing
                End If
                Cursor.Current = Cursors.Default
                ' In the rebuild path valideFinal is the unvalidated count read from the copy
                ' before the rebuild. That equals the working file's count at copy time.
                If valideFinal = 0 Then
                    Try
                        System.IO.File.Delete(currentDBName)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                        Exit Sub
                    End Try
                    gPPCTelvitia.dbName = ""
                    gPPCTelvitia.save("general", "lastDB", "", "")
                    Me.DBExplorateur()
                Else
                    Me.getNBElement()
                    Me.rafraichir(0)
                End If

            End If
        End If

        Return
    End Sub

    ''' <summary>
    ''' Lets the user pick a default location, starting from the values currently held in
    ''' gParametres. The fields are packed into an ExtraInfo, loaded into gParametres under
    ''' LOCALISATION, then stored as the single LOCALISATION row of PARAMS.
    ''' </summary>
    Private Sub IMNU_LocalDefaut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IMNU_LocalDefaut.Click
        Dim fLocalisation As FrmLocalisation
        Dim localTag As ExtraInfo
        Dim myCMD As SQLiteCommand
        Dim myParam As SQLiteParameter
        Dim sqlSTR As String
        Dim currentbdd As SQLiteDBTools

        If Not System.IO.File.Exists(gPPCTelvitia.dbName) Then
            MsgBox("la base actuelle n'existe plus.")
            Me.DBExplorateur()
            Exit Sub
        End If

        fLocalisation = New FrmLocalisation(gParametres.locSite, gParametres.locBatiment, gParametres.locNiveau, gParametres.locZone, gParametres.locLieu)
        fLocalisation.LBL_Titre.Text = "Localisation par défaut :"
        fLocalisation.SetlocalActif = False
        If fLocalisation.ShowDialog() = DialogResult.OK Then

            localTag = New ExtraInfo()
            localTag.Value("SITE") = fLocalisation.CBX_SITE.Text
            localTag.Value("BAT") = fLocalisation.CBX_Batiment.Text
            localTag.Value("NIV") = fLocalisation.CBX_Niveau.Text
            localTag.Value("ZONE") = fLocalisation.CBX_Zone.Text
            localTag.Value("LIEU") = fLocalisation.CBX_Lieu.Text
            ' The in-memory parameters are updated before the database write, so they hold the new
            ' location even if the insert below fails.
            gParametres.load("LOCALISATION", localTag.Total)
            sqlSTR = "INSERT INTO PARAMS (VALEUR,PARAM) values ($VALEUR,'LOCALISATION')"

            currentbdd = New SQLiteDBTools(gPPCTelvitia.dbName)
            If currentbdd.OpenConnexion() Then
                ' Deleting before inserting keeps one LOCALISATION row rather than piling up one
                ' per save.
                currentbdd.ExecuteSimpleSQL("DELETE FROM PARAMS WHERE PARAM='LOCALISATION'")
                myCMD = currentbdd.GetCommandSQL(sqlSTR)
                myParam = myCMD.CreateParameter
                myParam.ParameterName = "$VALEUR"
                myParam.DbType = DbType.String
                myParam.Direction = ParameterDirection.Input
                ' Total is read into the parameter before localTag is released on the next line.
                myParam.Value = localTag.Total
                localTag = Nothing
                myCMD.Parameters.Add(myParam)

                ' ExecuteNonQuery returns the number of rows affected; 0 means the insert stored
                ' nothing.
                If Not myCMD.ExecuteNonQuery() > 0 Then
                    currentbdd.CloseConnexion()
                    currentbdd = Nothing
                    MsgBox("Mise à jour impossible")
                    Exit Sub
                End If
                currentbdd.CloseConnexion()
                currentbdd = Nothing
            End If

            myCMD = Nothing
            myParam = Nothing

        End If

    End Sub

    Private Sub IMNU_Nouveau_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IMNU_Nouveau.Click
        ' The first-load routine runs only when loading a new database succeeds.
        If Methodes.ChargementNewDatabase Then PremierChargement()
    End Sub


    ''' <summary>
    ''' Any key pressed while focus is elsewhere moves focus to the search box and empties it, so a
    ''' scanned code lands there whole. Text already typed into the box is not cleared.
    ''' </summary>
    Private Sub FrmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Not TXT_Search.Focused Then
            TXT_Search.Focus()
            TXT_Search.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Gives the buttons, the checkbox and the family picker the same redirect as the form.
    ''' </summary>
    Private Sub PCB_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PCB_Maintenance.KeyDown, CHK_Supprimer.KeyDown, PCB_Debut.KeyDown, PCB_Precedent.KeyDown, PCB_Suivant.KeyDown, PCB_Fin.KeyDown, IMG_Valid.KeyDown, CtrlPBX_Familles.KeyDown
        If Not TXT_Search.Focused Then
            TXT_Search.Focus()
            TXT_Search.Text = ""
        End If
    End Sub
    Private Sub TXT_Search_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TXT_Search.KeyPress
        ' Only when the scanner helper accepts the key press does the search run, and the box is
        ' then emptied for the next code.
        If Methodes.gestionDuScannerKeyPress(e) Then
            TXTSearch(True, False)
            TXT_Search.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The pressed/released handlers swap between the resource named with a trailing "b" while
    ''' pressed and the plain one on release. The type test compares exact full names, so a class
    ''' derived from PictureBox is ignored rather than cast.
    ''' </summary>
    Private Sub Pic_Cancel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyPic As PictureBox
        If sender.GetType().FullName = "System.Windows.Forms.PictureBox" Then
            MyPic = DirectCast(sender, PictureBox)
            MyPic.Image = My.Resources.annulerb
        End If
    End Sub

    Private Sub Pic_Cancel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyPic As PictureBox
        If sender.GetType().FullName = "System.Windows.Forms.PictureBox" Then
            MyPic = DirectCast(sender, PictureBox)
            MyPic.Image = My.Resources.annuler
        End If
    End Sub
    Private Sub Pic_Valid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyPic As PictureBox
        If sender.GetType().FullName = "System.Windows.Forms.PictureBox" Then
            MyPic = DirectCast(sender, PictureBox)
            MyPic.Image = My.Resources.saveb
        End If
    End Sub
    Private Sub Pic_Valid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyPic As PictureBox
        If sender.GetType().FullName = "System.Windows.Forms.PictureBox" Then
            MyPic = DirectCast(sender, PictureBox)
            MyPic.Image = My.Resources.save
        End If
    End Sub
    Private Sub IMG_ADD_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyPic As PictureBox
        ' CompareTo returning 0 is the same exact-name test the other image handlers make with
        ' "=".
        If sender.GetType().FullName.CompareTo("System.Windows.Forms.PictureBox") = 0 Then
            MyPic = DirectCast(sender, PictureBox)
            MyPic.Image = My.Resources.ajouterb
        End If
    End Sub
    Private Sub IMG_ADD_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyPic As PictureBox
        If sender.GetType().FullName = "System.Windows.Forms.PictureBox" Then
            MyPic = DirectCast(sender, PictureBox)
            MyPic.Image = My.Resources.ajouter
        End If
    End Sub
    ''' <summary>
    ''' Code and location boxes never keep focus; it passes at once to the search box.
    ''' </summary>
    Private Sub TXT_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Code.GotFocus, TXT_Localisation.GotFocus
        TXT_Search.Focus()
    End Sub
    Private Sub PCB_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus, PCB_Maintenance.GotFocus, CHK_Supprimer.GotFocus, PCB_Debut.GotFocus, PCB_Precedent.GotFocus, PCB_Suivant.GotFocus, PCB_Fin.GotFocus, IMG_Valid.GotFocus, CtrlPBX_Familles.GotFocus
        ' The move to the search box is deferred to timerTxtSearchSetFocus instead of being made
        ' inside the focus event itself.
        Me.timerTxtSearchSetFocus.Enabled = True
    End Sub

    ''' <summary>
    ''' The three key handlers mark every key as handled, which stops keyboard edits to the code and
    ''' location boxes.
    ''' </summary>
    Private Sub TXT_ReadOnly_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TXT_Code.KeyDown, TXT_Localisation.KeyDown
        e.Handled = True
    End Sub
    Private Sub TXT_ReadOnly_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TXT_Code.KeyPress, TXT_Localisation.KeyPress
        e.Handled = True
    End Sub
    Private Sub TXT_ReadOnly_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TXT_Code.KeyUp, TXT_Localisation.KeyUp
        e.Handled = True
    End Sub

    Private Sub TXT_Code_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Code.TextChanged
        ' Any change is overwritten with the current element's CODE. The second TextChanged sees
        ' an equal value and does not fire again, so this does not loop.
        Me.TXT_Code.Text = Me.element(Methodes.GetIndexOfChamps("CODE"))
    End Sub

    Private Sub TXT_Localisation_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Localisation.GotFocus
        TXT_Search.Focus()
    End Sub
    Private Sub IMNU_Quitter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IMNU_Quitter.Click
        ' Setting DialogResult closes the form when it was shown with ShowDialog and returns No to
        ' the caller.
        Me.DialogResult = Windows.Forms.DialogResult.No
    End Sub


    Private Sub IMNU_Stats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IMNU_Stats.Click
        Dim fStats As FrmStats

        If Not System.IO.File.Exists(gPPCTelvitia.dbName) Then
            MsgBox("la base actuelle n'existe plus.")
            Me.DBExplorateur()
        Else
            fStats = New FrmStats()
            ' The statistics form receives the current element count and filter, so its figures
            ' match what the main form shows.
            fStats.NBElement = Me.NBElement
            fStats.ModeFiltre = Me.ModeFiltre
            fStats.actuelFiltre = Me.actuelFiltre
            fStats.ShowDialog()
            fStats = Nothing
            Me.Activate()
        End If


    End Sub


    ''' <summary>
    ''' Fills the family picker from ImageFamilles and Familles, which are indexed together, so the
    ''' two arrays must be the same length. With more than one image, "Tout" goes at index 0 and the
    ''' picker is enabled. With one image, that image is shown and the picker is disabled. With
    ''' none, the picker is hidden.
    ''' </summary>
    Public Sub loadImageFamilles()

        Dim imgi As Integer
        Dim TMPBMP As Bitmap

        ' Nothing is changed when TOUT.bmp is missing, so the picker keeps its earlier content.
        If System.IO.File.Exists(gPPCTelvitia.appDir & "images\" & "TOUT.bmp") Then

            ' The Bitmap is built from bytes read into memory, so the image file is not held open
            ' by the Bitmap.
            TMPBMP = New Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(gPPCTelvitia.appDir & "images\TOUT.bmp")))
        Else
            Return

        End If

        CtrlPBX_Familles.Clear()
        CtrlPBX_Familles.Visible = True
        If ImageFamilles.Length > 1 Then
            CtrlPBX_Familles.InsertAt(0, TMPBMP, "Tout")
            CtrlPBX_Familles.PIC_Selected.Image = TMPBMP
            For imgi = 0 To Familles.Length - 1
                If Not ImageFamilles(imgi) Is Nothing Then
                    CtrlPBX_Familles.Add(ImageFamilles(imgi), Familles(imgi))
                End If
            Next

            CtrlPBX_Familles.SendToBack()
            CtrlPBX_Familles.MiniSize()
            CtrlPBX_Familles.SelectedIndex = 0
            CtrlPBX_Familles.Enabled = True
        ElseIf ImageFamilles.Length = 1 Then
            For imgi = 0 To Familles.Length - 1
                If Not ImageFamilles(imgi) Is Nothing Then
                    CtrlPBX_Familles.Add(ImageFamilles(imgi), Familles(imgi))
                End If
            Next

            For imgi = 0 To ImageFamilles.Length - 1
                If Not ImageFamilles(imgi) Is Nothing Then
                    CtrlPBX_Familles.PIC_Selected.Image = ImageFamilles(imgi)
                    Exit For
                End If
            Next

            CtrlPBX_Familles.SendToBack()
            CtrlPBX_Familles.MiniSize()
            CtrlPBX_Familles.Enabled = False
            CtrlPBX_Familles.SelectedIndex = 0

        Else
            CtrlPBX_Familles.Visible = False
        End If

    End Sub

    Private Sub IMNU_Deconnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IMNU_Deconnection.Click
        ' Clearing the user name before opening the explorer means the next database opened starts
        ' without the previous user.
        UserLog = ""
        Me.DBExplorateur()
    End Sub

    Private Sub TXT_Search_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Search.TextChanged
        ' Setting Text raises TextChanged again, but the upper-cased text is then unchanged and no
        ' further event follows. The caret is moved to the end so typing continues after the last
        ' character.
        Me.TXT_Search.Text = Me.TXT_Search.Text.ToUpper
        Me.TXT_Search.SelectionStart = Me.TXT_Search.TextLength

        ' The joined gKeyPressSearch marker triggers a search only at an index above 0. Text "ABC"
        ' followed by the marker finds it at 3: the marker is removed, the text is filtered and
        ' the search runs. A marker at position 0 is ignored.
        If Me.TXT_Search.Text.IndexOf(Join(gKeyPressSearch, "")) > 0 Then
            Me.TXT_Search.Text = Methodes.StrOnlyAutorisedChar(Me.TXT_Search.Text.Replace(Join(gKeyPressSearch, ""), ""))
            Me.TXTSearch(True, False)
        End If

    End Sub

    Private Sub PCB_Entite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Entite.Click
        Dim tmpStr() As String
        Dim indexStr As Integer

        ' Shows the entity dialog for the current element's ENTITE value.
        fEntite = New FrmEntite(element(GetIndexOfChamps("ENTITE")))
        If fEntite.ShowDialog = DialogResult.OK Then
            ' Edits are made on a copy of element, so the current element is unchanged if
            ' MiseAJour fails.
            ReDim tmpStr(element.Length - 1)
            For indexStr = 0 To element.Length - 1
                tmpStr(indexStr) = element(indexStr)
            Next

            ' Clearing the selection stores an empty ENTITE rather than keeping the old one.
            If fEntite.CBX_Entites.SelectedIndex > -1 Then
                tmpStr(Methodes.GetIndexOfChamps("ENTITE")) = fEntite.CBX_Entites.SelectedItem.ToString
            Else
                tmpStr(Methodes.GetIndexOfChamps("ENTITE")) = ""
            End If


            ' "P" is appended to TOUREFF only if absent: "A" becomes "AP", and "AP" stays "AP".
            If tmpStr(Methodes.GetIndexOfChamps("TOUREFF")).IndexOf("P") <= -1 Then tmpStr(Methodes.GetIndexOfChamps("TOUREFF")) = tmpStr(Methodes.GetIndexOfChamps("TOUREFF")) & "P"

            If Not MiseAJour(tmpStr) Then
                MsgBox("Impossible de mettre à jour l'élément")
            Else
                Me.rafraichir(0)
            End If

            ReDim tmpStr(0)
            tmpStr = Nothing
        End If
        fEntite = Nothing
    End Sub
    Private Sub FrmMain_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' A key-up within two seconds of noDoubleKeyUp is swallowed, and the stamp is renewed only
        ' in this branch. A run of key-ups therefore keeps being swallowed while each comes within
        ' two seconds of the last swallowed one.
        If DateDiff("s", Me.noDoubleKeyUp, Now) < 2 Then
            noDoubleKeyUp = Now
            e.Handled = True
            Exit Sub
        End If

        Select Case e.KeyCode
            ' Keys.A Or Keys.F17 is 0xC1, the code of the first application key (hwb1).
            Case Keys.A Or Keys.F17
                e.Handled = False
                ' Selecting all the text lets the next scan replace the current search instead of
                ' being appended to it.
                Me.TXT_Search.Focus()
                Me.TXT_Search.SelectAll()
            Case Else
                TXT_Search.Focus()
        End Select

    End Sub

    Private Sub MNU_Affectation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MNU_Affectation.Click
        ' The check mark is flipped first and then may be undone below when password entry fails
        ' or is cancelled.
        Me.MNU_Affectation.Checked = Not Me.MNU_Affectation.Checked

        ModeAffectation = Me.MNU_Affectation.Checked
        If ModeAffectation Then
            ' The password is asked for only when one is set and has not yet been accepted;
            ' passwordOK then skips the prompt on later activations.
            If gParametres.password <> "" And Not gParametres.passwordOK Then

                fMsgBox = New FrmDialogBox()
                fMsgBox.Text = "RFID AFFECTATION"
                fMsgBox.LBL_Msg.Text = "Mot de passe requis pour activer le mode affectation"
                fMsgBox.TXT_Msg.Text = ""
                If fMsgBox.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    If fMsgBox.TXT_Msg.Text = gParametres.password Then
                        Me.MNU_Affectation.Checked = True
                        ModeAffectation = True
                        gParametres.passwordOK = True
                    Else
                        Me.MNU_Affectation.Checked = False
                        ModeAffectation = False
                        MsgBox("Mot de passe erroné")
                        gParametres.passwordOK = False
                    End If
                Else
                    ' Cancelling the dialog turns the mode off without changing passwordOK.
                    Me.MNU_Affectation.Checked = False
                    ModeAffectation = False
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the RFID assignment dialog with the current element's CODE. On OK the serial held in
    ''' gLastNSerialRFID is written to the element's PUCE field through MAJ_Element.
    ''' </summary>
    Public Function LaunchRFIDAffectation(Optional ByVal champs As String = "/CODE/") As Integer

        fRFIDAffectation = New RFIDAffectation
        fRFIDAffectation.BringToFront()
        fRFIDAffectation.lblCode.Text = element(GetIndexOfChamps("CODE"))
        If fRFIDAffectation.ShowDialog = DialogResult.OK Then
            MAJ_Element("PUCE", gLastNSerialRFID)
        End If
        fRFIDAffectation.Close()

    End Function
    ''' <summary>
    ''' Handles action strings of the form "SEARCHCODE-A-B", with the code to search for in Tag. A
    ''' Tag of Nothing makes ToString throw, and the handler then returns without acting.
    ''' </summary>
    Private Sub TxtAction_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtAction.TextChanged
        Dim CaraAction As String
        Dim sTag As String

        Try

            CaraAction = Me.TxtAction.Text
            sTag = Me.TxtAction.Tag.ToString

        Catch ex As Exception
            Return
        End Try

        If CaraAction = "" Then Exit Sub
        If Me.TxtAction.Text.IndexOf("-") < 0 Then Exit Sub
        Dim ActionName As String

        ActionName = Me.TxtAction.Text.Substring(0, Me.TxtAction.Text.IndexOf("-"))

        If ActionName = "SEARCHCODE" Then
            If Me.TxtAction.Tag.ToString <> "" Then
                Me.TXT_Search.Text = Me.TxtAction.Tag.ToString
                ' The two Substring steps strip two dash-separated parts: "SEARCHCODE-A-B" becomes
                ' "A-B", then "B". Each assignment re-enters this handler. "A-B" exits because "A"
                ' is not SEARCHCODE, "B" exits for lacking a dash, and "" exits as empty.
                Me.TxtAction.Text = CaraAction.Substring(CaraAction.IndexOf("-") + 1)
                Me.TxtAction.Text = Me.TxtAction.Text.Substring(Me.TxtAction.Text.IndexOf("-") + 1)
                ' The search result is kept in Tag, where the code that set the action can read it
                ' back.
                Me.TxtAction.Tag = Me.TXTSearch(True, True)
                Me.TxtAction.Text = ""
            End If
        End If
    End Sub
    Private Sub doRFIDScan()

    End Sub
    Private Sub doRFIDScanTimer()

    End Sub

    ''' <summary>
    ''' Runs the pending timerAction once: each listed action stops the timer, clears the action and
    ''' resets the counter before it acts. Values not listed, such as the DOECHANGE set by the
    ''' exchange button, only advance the counter until it reaches timerOnScanRepeatMax, which stops
    ''' the timer and clears the action.
    ''' </summary>
    Private Sub timerSCan_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerSCan.Tick
        If timerOnScanRepeat < timerOnScanRepeatMax Then

            Select Case timerAction
                Case "affectation"
                    timerSCan.Enabled = False
                    timerAction = ""
                    timerOnScanRepeat = 0
                    LaunchRFIDAffectation()
                Case "LOCALISATION"
                    timerSCan.Enabled = False
                    timerAction = ""
                    timerOnScanRepeat = 0

                    Methodes.RFIDControl.actionReadDataContinue(0, 48)
                Case "ECHANGE"
                    timerSCan.Enabled = False
                    timerAction = ""
                    timerOnScanRepeat = 0
                    Methodes.RFIDControl.actionReadDataContinue(0, 16)
                Case "ECHANGELIEU"
                    timerSCan.Enabled = False
                    timerAction = ""
                    timerOnScanRepeat = 0
                    Methodes.RFIDControl.actionReadDataContinue(0, 48)
                Case "lieuAffectation"
                    timerSCan.Enabled = False
                    timerAction = ""
                    timerOnScanRepeat = 0
                    ' Takes timerInfos as the argument and clears it afterwards, so a later
                    ' assignment does not reuse the old value.
                    LaunchRFIDAffectation(timerInfos)
                    timerInfos = ""
            End Select
            timerOnScanRepeat += 1
        Else
            timerOnScanRepeat = 0
            timerSCan.Enabled = False
            timerAction = ""
        End If
    End Sub


    Private Sub IMG_RFIDEchange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IMG_RFIDEchange.Click
        ' The action is set and the counter reset before the timer starts, so the first tick sees
        ' the new action.
        timerAction = "DOECHANGE"
        Me.timerOnScanRepeat = 0
        Me.timerSCan.Enabled = True
        Methodes.RFIDControl.actionReadDataContinue(0, 16)
    End Sub

    Private Sub IMG_RFIDEchange_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles IMG_RFIDEchange.MouseDown
        ' Shows the pressed image while the button is held; MouseUp restores the normal one.
        Me.IMG_RFIDEchange.Image = My.Resources.ScanEchangeb
    End Sub
    Private Sub IMG_RFIDEchange_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles IMG_RFIDEchange.MouseUp
        Me.IMG_RFIDEchange.Image = My.Resources.ScanEchange
    End Sub


    Private Sub APropos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles APropos.Click
        Dim idf As FrmIdentification
        ' The identification form is shown modally and closed once the user dismisses it.
        idf = New FrmIdentification()
        idf.ShowDialog()
        idf.Close()
        idf = Nothing
    End Sub


    Public WithEvents MNU_Affectation As System.Windows.Forms.MenuItem
    Public WithEvents TxtAction As System.Windows.Forms.TextBox
    Public WithEvents timerSCan As System.Windows.Forms.Timer
    ''' <summary>
    ''' Number of timerSCan ticks allowed before the pending action is dropped.
    ''' </summary>
    Private timerOnScanRepeatMax As Integer
    Private timerOnScanRepeat As Integer
    Public timerInfos As String
    ''' <summary>
    ''' Shared, so one pending action exists for all instances of the form, and code without a form
    ''' reference can set it.
    ''' </summary>
    Public Shared timerAction As String
End Class
