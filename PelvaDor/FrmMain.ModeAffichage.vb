' Arranges the main form's controls in one of two layouts and handles a few of its buttons, menus
' and timers. affichageMode scales coordinates written for a 240x294 form to the current size and
' picks the layout from MNU_BigButton's Checked state, which the menu handler toggles before
' re-running it. Other handlers show the record's DOCUMENT file in the embedded browser, open
' modal dialogs and toggle a menu check. A timer reads the last CONNEXION entry from the SQLite
' log to colour the background. A second timer gives TXT_Search the focus once.
#Region "Imports"
Imports System.Data.SQLite

#End Region

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Declaration des variables"


    ''' <summary>
    ''' Declared WithEvents so that Handles clauses can bind to them; MNU_BigButton's Checked state
    ''' is the only input that selects the layout in affichageMode.
    ''' </summary>
    Friend WithEvents PCB_Recherche As System.Windows.Forms.Button
    Friend WithEvents MNU_BigButton As System.Windows.Forms.MenuItem
    Friend WithEvents WEB_Document As System.Windows.Forms.WebBrowser

#End Region

#Region "Procedures"


    ''' <summary>
    ''' Every position and size is a reference value for a 240x294 form multiplied by a scale
    ''' factor, and each Double product is narrowed to Integer by rounding. For example, a form 300
    ''' wide gives coeffL 1.25, so x 81 becomes 101.25 and ends up as 101.
    ''' </summary>
    Private Sub affichageMode()
        Dim coeffL As Double
        Dim coeffH As Double
        ' At the reference size of 240x294 both factors are 1, so the literal numbers below are
        ' then the exact pixel values.
        coeffL = Me.Width / 240
        coeffH = Me.Height / 294
        ' The compact layout keeps TXT_Localisation visible and puts 76x20 buttons in a
        ' three-column grid with rows at y 186, 212, 239 and 266, below the text area.
        If MNU_BigButton.Checked = False Then
            TXT_Localisation.Visible = True
            PCB_Anomalies.Size = New Size(76 * coeffL, 20 * coeffH)
            PCB_Anomalies.Location = New Point(1 * coeffL, 186 * coeffH)
            PCB_OBSN.Size = New Size(76 * coeffL, 20 * coeffH)
            PCB_OBSN.Location = New Point(81 * coeffL, 186 * coeffH)
            PCB_Maintenance.Size = New Size(76 * coeffL, 20 * coeffH)
            PCB_Maintenance.Location = New Point(161 * coeffL, 186 * coeffH)
            PCB_Move.Size = New Size(76 * coeffL, 20 * coeffH)
            PCB_Move.Location = New Point(1 * coeffL, 212 * coeffH)
            PCB_Echange.Size = New Size(76 * coeffL, 20 * coeffH)
            PCB_Echange.Location = New Point(81 * coeffL, 212 * coeffH)
            PCB_Operations.Size = New Size(76 * coeffL, 20 * coeffH)
            PCB_Operations.Location = New Point(161 * coeffL, 212 * coeffH)
            PCB_Caract.Size = New Size(76 * coeffL, 20 * coeffH)
            PCB_Caract.Location = New Point(1 * coeffL, 239 * coeffH)
            PCB_FamilleType.Size = New Size(76 * coeffL, 20 * coeffH)
            PCB_FamilleType.Location = New Point(81 * coeffL, 239 * coeffH)
            PCB_Entite.Size = New Size(76 * coeffL, 20 * coeffH)
            PCB_Entite.Location = New Point(161 * coeffL, 239 * coeffH)
            PCB_RechercheLoc.Size = New Size(76 * coeffL, 20 * coeffH)
            ' In the last row CHK_Supprimer, placed at x 81 just below, takes the middle column
            ' between RechercheLoc and Stock.
            PCB_RechercheLoc.Location = New Point(1 * coeffL, 266 * coeffH)
            PCB_Stock.Size = New Size(76 * coeffL, 20 * coeffH)
            PCB_Stock.Location = New Point(161 * coeffL, 266 * coeffH)
            PCB_Document.Size = New Size(74 * coeffL, 22 * coeffH)
            PCB_Document.Location = New Point(100 * coeffL, 81 * coeffH)
            CHK_Supprimer.Size = New Size(75 * coeffL, 20 * coeffH)
            CHK_Supprimer.Location = New Point(81 * coeffL, 264 * coeffH)
            TXT_Code.Size = New Size(89 * coeffL, 23 * coeffH)
            TXT_Code.Location = New Point(1 * coeffL, 81 * coeffH)
            PCB_Filtre.Size = New Size(72 * coeffL, 20 * coeffH)
            PCB_Filtre.Location = New Point(43 * coeffL, 29 * coeffH)
            PCB_Recherche.Size = New Size(72 * coeffL, 20 * coeffH)
            PCB_Recherche.Location = New Point(121 * coeffL, 29 * coeffH)
            LBL_FamilleType.Size = New Size(198 * coeffL, 16 * coeffH)
            LBL_FamilleType.Location = New Point(1 * coeffL, 60 * coeffH)
            TXT_Search.Size = New Size(129 * coeffL, 23 * coeffH)
            TXT_Search.Location = New Point(64 * coeffL, 1 * coeffH)
            ' Only IMG_Valid's position is scaled; it keeps whatever size it already has.
            IMG_Valid.Location = New Point(48 * coeffL, 4 * coeffH)
            ' The four navigation buttons form a vertical column at the right edge, beside the
            ' search box.
            PCB_Fin.Size = New Size(36 * coeffL, 24 * coeffH)
            PCB_Fin.Location = New Point(199 * coeffL, 3 * coeffH)
            PCB_Suivant.Size = New Size(36 * coeffL, 24 * coeffH)
            PCB_Suivant.Location = New Point(199 * coeffL, 28 * coeffH)
            PCB_Precedent.Size = New Size(36 * coeffL, 24 * coeffH)
            PCB_Precedent.Location = New Point(199 * coeffL, 54 * coeffH)
            PCB_Debut.Size = New Size(36 * coeffL, 24 * coeffH)
            PCB_Debut.Location = New Point(199 * coeffL, 80 * coeffH)
            IMG_RFIDEchange.Size = New Size(26 * coeffL, 24 * coeffH)
            IMG_RFIDEchange.Location = New Point(102 * coeffL, 51 * coeffH)


        Else

            ' The larger buttons start at y 135, inside the area TXT_Localisation covers (y 106 to
            ' 182), so it is hidden rather than overlapped.
            TXT_Localisation.Visible = False

            TXT_Search.Size = New Size(96 * coeffL, 23 * coeffH)
            TXT_Search.Location = New Point(60 * coeffL, 1 * coeffH)

            PCB_Recherche.Size = New Size(76 * coeffL, 36 * coeffH)
            PCB_Recherche.Location = New Point(158 * coeffL, 3 * coeffH)

            PCB_Filtre.Size = New Size(82 * coeffL, 26 * coeffH)
            PCB_Filtre.Location = New Point(60 * coeffL, 25 * coeffH)

            IMG_Valid.Location = New Point(46 * coeffL, 33 * coeffH)
            TXT_Code.Size = New Size(96 * coeffL, 23 * coeffH)
            TXT_Code.Location = New Point(4 * coeffL, 53 * coeffH)

            LBL_FamilleType.Size = New Size(228 * coeffL, 16 * coeffH)
            LBL_FamilleType.Location = New Point(4 * coeffL, 73 * coeffH)

            ' The navigation buttons become one horizontal row of four 54x29 buttons at y 94,
            ' spaced 58 apart.
            PCB_Debut.Size = New Size(54 * coeffL, 29 * coeffH)
            PCB_Debut.Location = New Point(4 * coeffL, 94 * coeffH)

            PCB_Precedent.Size = New Size(54 * coeffL, 29 * coeffH)
            PCB_Precedent.Location = New Point(62 * coeffL, 94 * coeffH)

            PCB_Suivant.Size = New Size(54 * coeffL, 29 * coeffH)
            PCB_Suivant.Location = New Point(120 * coeffL, 94 * coeffH)

            PCB_Fin.Size = New Size(54 * coeffL, 29 * coeffH)
            PCB_Fin.Location = New Point(178 * coeffL, 94 * coeffH)

            ' The grid now uses 77x36 buttons with rows at y 135, 177, 216 and 254.
            PCB_Anomalies.Size = New Size(77 * coeffL, 36 * coeffH)
            PCB_Anomalies.Location = New Point(1 * coeffL, 135 * coeffH)

            PCB_OBSN.Size = New Size(77 * coeffL, 36 * coeffH)
            PCB_OBSN.Location = New Point(81 * coeffL, 135 * coeffH)

            PCB_Maintenance.Size = New Size(77 * coeffL, 36 * coeffH)
            PCB_Maintenance.Location = New Point(161 * coeffL, 135 * coeffH)

            PCB_Move.Size = New Size(77 * coeffL, 36 * coeffH)
            PCB_Move.Location = New Point(1 * coeffL, 177 * coeffH)

            PCB_Echange.Size = New Size(77 * coeffL, 36 * coeffH)
            PCB_Echange.Location = New Point(81 * coeffL, 177 * coeffH)

            PCB_Operations.Size = New Size(77 * coeffL, 36 * coeffH)
            PCB_Operations.Location = New Point(161 * coeffL, 177 * coeffH)

            PCB_Caract.Size = New Size(77 * coeffL, 36 * coeffH)
            PCB_Caract.Location = New Point(1 * coeffL, 216 * coeffH)

            PCB_FamilleType.Size = New Size(77 * coeffL, 36 * coeffH)
            PCB_FamilleType.Location = New Point(81 * coeffL, 216 * coeffH)

            PCB_Entite.Size = New Size(77 * coeffL, 36 * coeffH)
            PCB_Entite.Location = New Point(161 * coeffL, 216 * coeffH)

            PCB_RechercheLoc.Size = New Size(77 * coeffL, 36 * coeffH)
            PCB_RechercheLoc.Location = New Point(1 * coeffL, 254 * coeffH)

            PCB_Stock.Size = New Size(77 * coeffL, 36 * coeffH)
            PCB_Stock.Location = New Point(161 * coeffL, 254 * coeffH)

            PCB_Document.Size = New Size(74 * coeffL, 22 * coeffH)
            PCB_Document.Location = New Point(146 * coeffL, 52 * coeffH)

            CHK_Supprimer.Size = New Size(75 * coeffL, 20 * coeffH)
            CHK_Supprimer.Location = New Point(81 * coeffL, 264 * coeffH)

            ' The RFID image grows to 62x33 and moves into the middle slot of the last row.
            IMG_RFIDEchange.Size = New Size(62 * coeffL, 33 * coeffH)
            IMG_RFIDEchange.Location = New Point(80 * coeffL, 255 * coeffH)

        End If
        ' Set after the branch so the text area has the same geometry in both modes. When compact
        ' mode shows it again, it is already in place.
        TXT_Localisation.Location = New Point(1 * coeffL, 106 * coeffH)
        TXT_Localisation.Size = New Size(236 * coeffL, 76 * coeffH)

    End Sub

#End Region

#Region "Menus"
    ''' <summary>
    ''' Checked is flipped before affichageMode runs because that method reads it to choose the
    ''' layout.
    ''' </summary>
    Private Sub MNU_BigButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MNU_BigButton.Click
        MNU_BigButton.Checked = Not MNU_BigButton.Checked
        affichageMode()
    End Sub

#End Region


    Private Sub PCB_Document_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Document.Click
        ' An empty DOCUMENT field leaves the browser unchanged. Otherwise the URL joins the
        ' documents directory, with backslashes turned into forward slashes, to the file name. No
        ' separator is added, so the directory value must end with one.
        If element(GetIndexOfChamps("DOCUMENT")) <> "" Then
            WEB_Document.Url = New System.Uri("file://" & gPPCTelvitia.dirDocuments.Replace("\", "/") & element(GetIndexOfChamps("DOCUMENT")))
        End If
    End Sub

    ''' <summary>
    ''' ShowDialog is modal, so this handler returns only after the signature form closes.
    ''' </summary>
    Private Sub PCB_Signature_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Signature.Click
        Dim fSignature As New FrmSignature
        fSignature.ShowDialog()
    End Sub

    ''' <summary>
    ''' Only toggles the check mark; nothing in this class reads it.
    ''' </summary>
    Private Sub MNUI_DateAlarmes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MNUI_DateAlarmes.Click
        If MNUI_DateAlarmes.Checked = False Then
            MNUI_DateAlarmes.Checked = True
        Else
            MNUI_DateAlarmes.Checked = False
        End If
    End Sub

    Private Sub MsgBox_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MsgBox_OK.Click
        MsgBoxPerso_OK()
    End Sub


    ''' <summary>
    ''' A new log object is opened and closed on every tick. The form counts as disconnected when
    ''' the latest CONNEXION row has a null VALEUR, a VALEUR of "0", or when no row or reader comes
    ''' back. Disconnection turns the background yellow only when superviseurActif is "1"; every
    ''' other outcome gives white.
    ''' </summary>
    Private Sub TimerConnexion_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerConnexion.Tick
        Dim DbLog As New VBNorvato.DbLog(gPPCTelvitia.dbLogFileName)
        Dim bConnect As Boolean


        Dim reader As SQLiteDataReader
        bConnect = False
        If DbLog.dblog_Open Then
            reader = DbLog.dblog_SysReadLastAction("CONNEXION")
            If Not reader Is Nothing Then
                If reader.Read() Then
                    ' The null test comes first because comparing a DBNull value with "0" would
                    ' throw.
                    If reader.IsDBNull(reader.GetOrdinal("VALEUR")) Then
                        bConnect = False
                    ElseIf (reader.Item("VALEUR") = "0") Then
                        bConnect = False
                    Else
                        bConnect = True
                    End If

                End If
                ' The reader is closed before the database is closed.
                reader.Close()
            End If
            DbLog.dblog_Close()
        Else
            ' If the log cannot be opened, the form is treated as connected, so a missing log
            ' never turns the background yellow.
            bConnect = True
        End If
        If bConnect = True Then
            Me.BackColor = Color.White
        Else
            If gPPCTelvitia.superviseurActif = "1" Then
                Me.BackColor = Color.Yellow
            Else
                Me.BackColor = Color.White
            End If

        End If
    End Sub

    Private Sub MNU_Superviseur_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MNU_Superviseur.Click
        Dim fSuperviseur As New FrmSuperviseur
        ' The mode is set before ShowDialog so that it is already in place when the supervisor
        ' form opens.
        fSuperviseur.mode = FrmSuperviseur.cModeSuperviseur
        fSuperviseur.ShowDialog()
    End Sub

    Private Sub CMsgBox_Main_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub FrmMain_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

    End Sub


    ''' <summary>
    ''' The timer disables itself after the first tick, so focus is set once each time it is
    ''' enabled. This gives the form time to finish whatever was running before TXT_Search receives
    ''' the focus.
    ''' </summary>
    Private Sub timerTxtSearchSetFocus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerTxtSearchSetFocus.Tick
        TXT_Search.Focus()
        timerTxtSearchSetFocus.Enabled = False
    End Sub

End Class
