Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.ScanButton = New System.Windows.Forms.Button
        Me.PCB_Caract = New System.Windows.Forms.Button
        Me.PCB_OBSN = New System.Windows.Forms.Button
        Me.PCB_Anomalies = New System.Windows.Forms.Button
        Me.IMG_RFIDEchange = New System.Windows.Forms.PictureBox
        Me.TxtAction = New System.Windows.Forms.TextBox
        Me.myRFID = New RFIDControl.CtrlBelrorelRFID
        Me.PCB_Entite = New System.Windows.Forms.Button
        Me.TXT_Localisation = New System.Windows.Forms.TextBox
        Me.IMG_Valid = New System.Windows.Forms.PictureBox
        Me.PCB_Suivant = New System.Windows.Forms.Button
        Me.PCB_Fin = New System.Windows.Forms.Button
        Me.PCB_Precedent = New System.Windows.Forms.Button
        Me.PCB_Debut = New System.Windows.Forms.Button
        Me.CHK_Supprimer = New System.Windows.Forms.CheckBox
        Me.PCB_Maintenance = New System.Windows.Forms.Button
        Me.LBL_FamilleType = New System.Windows.Forms.Label
        Me.TXT_Code = New System.Windows.Forms.TextBox
        Me.TXT_Search = New System.Windows.Forms.TextBox
        Me.CtrlPBX_Familles = New PocketControl.CTRLPictureComboBox
        Me.MNU_main = New System.Windows.Forms.MainMenu
        Me.IMNU_Fichier = New System.Windows.Forms.MenuItem
        Me.IMNU_Nouveau = New System.Windows.Forms.MenuItem
        Me.IMNU_Ouvrir = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.IMNU_FinTravail = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.IMNU_Deconnection = New System.Windows.Forms.MenuItem
        Me.IMNU_Quitter = New System.Windows.Forms.MenuItem
        Me.APropos = New System.Windows.Forms.MenuItem
        Me.IMNU_Options = New System.Windows.Forms.MenuItem
        Me.IMNU_LocalDefaut = New System.Windows.Forms.MenuItem
        Me.MNUI_DateAlarmes = New System.Windows.Forms.MenuItem
        Me.IMNU_Actions = New System.Windows.Forms.MenuItem
        Me.IMNU_NextNoValid = New System.Windows.Forms.MenuItem
        Me.IMNU_PrevValid = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.IMNU_Stats = New System.Windows.Forms.MenuItem
        Me.MNU_Mode = New System.Windows.Forms.MenuItem
        Me.MNU_BigButton = New System.Windows.Forms.MenuItem
        Me.MNU_Affectation = New System.Windows.Forms.MenuItem
        Me.IMGL_Recherche = New System.Windows.Forms.ImageList
        Me.IMGL_Filtre = New System.Windows.Forms.ImageList
        Me.KBD_Main = New Microsoft.WindowsCE.Forms.InputPanel
        Me.timerSCan = New System.Windows.Forms.Timer
        Me.PCB_Operations = New System.Windows.Forms.Button
        Me.PCB_Stock = New System.Windows.Forms.Button
        Me.PCB_RechercheLoc = New System.Windows.Forms.Button
        Me.PCB_Move = New System.Windows.Forms.Button
        Me.PCB_FamilleType = New System.Windows.Forms.Button
        Me.PCB_Echange = New System.Windows.Forms.Button
        Me.PCB_Filtre = New System.Windows.Forms.Button
        Me.PCB_Recherche = New System.Windows.Forms.Button
        Me.PCB_Document = New System.Windows.Forms.Button
        Me.WEB_Document = New System.Windows.Forms.WebBrowser
        Me.PCB_Signature = New System.Windows.Forms.Button
        Me.MsgBox_Panel = New System.Windows.Forms.Panel
        Me.MsgBox_Titre = New System.Windows.Forms.Label
        Me.MsgBox_Text = New System.Windows.Forms.TextBox
        Me.MsgBox_OK = New System.Windows.Forms.Button
        Me.MsgBox_Cadre = New System.Windows.Forms.Panel
        Me.TimerConnexion = New System.Windows.Forms.Timer
        Me.MNU_Superviseur = New System.Windows.Forms.MenuItem
        Me.timerTxtSearchSetFocus = New System.Windows.Forms.Timer
        Me.MsgBox_Panel.SuspendLayout()
        Me.MsgBox_Cadre.SuspendLayout()
        Me.SuspendLayout()
        '
        'ScanButton
        '
        Me.ScanButton.Location = New System.Drawing.Point(18, 81)
        Me.ScanButton.Name = "ScanButton"
        Me.ScanButton.Size = New System.Drawing.Size(64, 32)
        Me.ScanButton.TabIndex = 1
        Me.ScanButton.Text = "Button1"
        Me.ScanButton.Visible = False
        '
        'PCB_Caract
        '
        Me.PCB_Caract.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_Caract.Location = New System.Drawing.Point(1, 216)
        Me.PCB_Caract.Name = "PCB_Caract"
        Me.PCB_Caract.Size = New System.Drawing.Size(77, 36)
        Me.PCB_Caract.TabIndex = 2
        Me.PCB_Caract.Text = "Caractéris.."
        '
        'PCB_OBSN
        '
        Me.PCB_OBSN.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_OBSN.Location = New System.Drawing.Point(80, 135)
        Me.PCB_OBSN.Name = "PCB_OBSN"
        Me.PCB_OBSN.Size = New System.Drawing.Size(77, 36)
        Me.PCB_OBSN.TabIndex = 90
        Me.PCB_OBSN.Text = "Notes"
        '
        'PCB_Anomalies
        '
        Me.PCB_Anomalies.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_Anomalies.Location = New System.Drawing.Point(1, 135)
        Me.PCB_Anomalies.Name = "PCB_Anomalies"
        Me.PCB_Anomalies.Size = New System.Drawing.Size(77, 36)
        Me.PCB_Anomalies.TabIndex = 2
        Me.PCB_Anomalies.Text = "Anomalies"
        '
        'IMG_RFIDEchange
        '
        Me.IMG_RFIDEchange.Location = New System.Drawing.Point(102, 51)
        Me.IMG_RFIDEchange.Name = "IMG_RFIDEchange"
        Me.IMG_RFIDEchange.Size = New System.Drawing.Size(26, 24)
        Me.IMG_RFIDEchange.Visible = False
        '
        'TxtAction
        '
        Me.TxtAction.Location = New System.Drawing.Point(20, 60)
        Me.TxtAction.Name = "TxtAction"
        Me.TxtAction.ReadOnly = True
        Me.TxtAction.Size = New System.Drawing.Size(14, 23)
        Me.TxtAction.TabIndex = 73
        Me.TxtAction.Visible = False
        '
        'myRFID
        '
        Me.myRFID.Location = New System.Drawing.Point(1, 240)
        Me.myRFID.Name = "myRFID"
        Me.myRFID.Size = New System.Drawing.Size(30, 23)
        Me.myRFID.TabIndex = 56
        Me.myRFID.Visible = False
        '
        'PCB_Entite
        '
        Me.PCB_Entite.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_Entite.Location = New System.Drawing.Point(160, 216)
        Me.PCB_Entite.Name = "PCB_Entite"
        Me.PCB_Entite.Size = New System.Drawing.Size(77, 36)
        Me.PCB_Entite.TabIndex = 39
        '
        'TXT_Localisation
        '
        Me.TXT_Localisation.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular)
        Me.TXT_Localisation.Location = New System.Drawing.Point(1, 106)
        Me.TXT_Localisation.Multiline = True
        Me.TXT_Localisation.Name = "TXT_Localisation"
        Me.TXT_Localisation.ReadOnly = True
        Me.TXT_Localisation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TXT_Localisation.Size = New System.Drawing.Size(236, 76)
        Me.TXT_Localisation.TabIndex = 24
        Me.TXT_Localisation.Visible = False
        '
        'IMG_Valid
        '
        Me.IMG_Valid.Image = CType(resources.GetObject("IMG_Valid.Image"), System.Drawing.Image)
        Me.IMG_Valid.Location = New System.Drawing.Point(46, 33)
        Me.IMG_Valid.Name = "IMG_Valid"
        Me.IMG_Valid.Size = New System.Drawing.Size(14, 14)
        Me.IMG_Valid.Visible = False
        '
        'PCB_Suivant
        '
        Me.PCB_Suivant.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.PCB_Suivant.Location = New System.Drawing.Point(120, 94)
        Me.PCB_Suivant.Name = "PCB_Suivant"
        Me.PCB_Suivant.Size = New System.Drawing.Size(54, 29)
        Me.PCB_Suivant.TabIndex = 2
        Me.PCB_Suivant.Text = ">>"
        '
        'PCB_Fin
        '
        Me.PCB_Fin.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.PCB_Fin.Location = New System.Drawing.Point(178, 94)
        Me.PCB_Fin.Name = "PCB_Fin"
        Me.PCB_Fin.Size = New System.Drawing.Size(54, 29)
        Me.PCB_Fin.TabIndex = 3
        Me.PCB_Fin.Text = ">|"
        '
        'PCB_Precedent
        '
        Me.PCB_Precedent.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.PCB_Precedent.Location = New System.Drawing.Point(62, 94)
        Me.PCB_Precedent.Name = "PCB_Precedent"
        Me.PCB_Precedent.Size = New System.Drawing.Size(54, 29)
        Me.PCB_Precedent.TabIndex = 4
        Me.PCB_Precedent.Text = "<<"
        '
        'PCB_Debut
        '
        Me.PCB_Debut.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.PCB_Debut.Location = New System.Drawing.Point(4, 94)
        Me.PCB_Debut.Name = "PCB_Debut"
        Me.PCB_Debut.Size = New System.Drawing.Size(54, 29)
        Me.PCB_Debut.TabIndex = 5
        Me.PCB_Debut.Text = "|<"
        '
        'CHK_Supprimer
        '
        Me.CHK_Supprimer.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.CHK_Supprimer.Location = New System.Drawing.Point(81, 264)
        Me.CHK_Supprimer.Name = "CHK_Supprimer"
        Me.CHK_Supprimer.Size = New System.Drawing.Size(75, 20)
        Me.CHK_Supprimer.TabIndex = 7
        Me.CHK_Supprimer.Text = "Supprimer"
        '
        'PCB_Maintenance
        '
        Me.PCB_Maintenance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_Maintenance.Location = New System.Drawing.Point(160, 135)
        Me.PCB_Maintenance.Name = "PCB_Maintenance"
        Me.PCB_Maintenance.Size = New System.Drawing.Size(77, 36)
        Me.PCB_Maintenance.TabIndex = 8
        Me.PCB_Maintenance.Text = "Maintenance"
        '
        'LBL_FamilleType
        '
        Me.LBL_FamilleType.Location = New System.Drawing.Point(4, 77)
        Me.LBL_FamilleType.Name = "LBL_FamilleType"
        Me.LBL_FamilleType.Size = New System.Drawing.Size(190, 16)
        Me.LBL_FamilleType.Text = "---"
        '
        'TXT_Code
        '
        Me.TXT_Code.BackColor = System.Drawing.Color.White
        Me.TXT_Code.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TXT_Code.ForeColor = System.Drawing.Color.Black
        Me.TXT_Code.Location = New System.Drawing.Point(2, 52)
        Me.TXT_Code.Name = "TXT_Code"
        Me.TXT_Code.Size = New System.Drawing.Size(96, 23)
        Me.TXT_Code.TabIndex = 10
        '
        'TXT_Search
        '
        Me.TXT_Search.AcceptsReturn = True
        Me.TXT_Search.Location = New System.Drawing.Point(60, 2)
        Me.TXT_Search.Name = "TXT_Search"
        Me.TXT_Search.Size = New System.Drawing.Size(96, 23)
        Me.TXT_Search.TabIndex = 6
        '
        'CtrlPBX_Familles
        '
        Me.CtrlPBX_Familles.BackColor = System.Drawing.Color.Transparent
        Me.CtrlPBX_Familles.Location = New System.Drawing.Point(1, 2)
        Me.CtrlPBX_Familles.Name = "CtrlPBX_Familles"
        Me.CtrlPBX_Familles.SelectedIndex = -1
        Me.CtrlPBX_Familles.SelectedValue = ""
        Me.CtrlPBX_Familles.Size = New System.Drawing.Size(235, 288)
        Me.CtrlPBX_Familles.TabIndex = 22
        '
        'MNU_main
        '
        Me.MNU_main.MenuItems.Add(Me.IMNU_Fichier)
        Me.MNU_main.MenuItems.Add(Me.IMNU_Options)
        Me.MNU_main.MenuItems.Add(Me.IMNU_Actions)
        Me.MNU_main.MenuItems.Add(Me.MNU_Mode)
        '
        'IMNU_Fichier
        '
        Me.IMNU_Fichier.MenuItems.Add(Me.IMNU_Nouveau)
        Me.IMNU_Fichier.MenuItems.Add(Me.IMNU_Ouvrir)
        Me.IMNU_Fichier.MenuItems.Add(Me.MenuItem3)
        Me.IMNU_Fichier.MenuItems.Add(Me.IMNU_FinTravail)
        Me.IMNU_Fichier.MenuItems.Add(Me.MenuItem2)
        Me.IMNU_Fichier.MenuItems.Add(Me.IMNU_Deconnection)
        Me.IMNU_Fichier.MenuItems.Add(Me.IMNU_Quitter)
        Me.IMNU_Fichier.MenuItems.Add(Me.APropos)
        Me.IMNU_Fichier.Text = "Fichier"
        '
        'IMNU_Nouveau
        '
        Me.IMNU_Nouveau.Text = "Nouveau..."
        '
        'IMNU_Ouvrir
        '
        Me.IMNU_Ouvrir.Text = "Ouvrir..."
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "-"
        '
        'IMNU_FinTravail
        '
        Me.IMNU_FinTravail.Text = "Fin de Travail"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "-"
        '
        'IMNU_Deconnection
        '
        Me.IMNU_Deconnection.Text = "Déconnection..."
        '
        'IMNU_Quitter
        '
        Me.IMNU_Quitter.Text = "Quitter"
        '
        'APropos
        '
        Me.APropos.Text = "A Propos..."
        '
        'IMNU_Options
        '
        Me.IMNU_Options.MenuItems.Add(Me.IMNU_LocalDefaut)
        Me.IMNU_Options.MenuItems.Add(Me.MNUI_DateAlarmes)
        Me.IMNU_Options.Text = "Options"
        '
        'IMNU_LocalDefaut
        '
        Me.IMNU_LocalDefaut.Text = "Localisation par défaut..."
        '
        'MNUI_DateAlarmes
        '
        Me.MNUI_DateAlarmes.Text = "Alarmes sur défauts"
        '
        'IMNU_Actions
        '
        Me.IMNU_Actions.MenuItems.Add(Me.IMNU_NextNoValid)
        Me.IMNU_Actions.MenuItems.Add(Me.IMNU_PrevValid)
        Me.IMNU_Actions.MenuItems.Add(Me.MenuItem4)
        Me.IMNU_Actions.MenuItems.Add(Me.IMNU_Stats)
        Me.IMNU_Actions.Text = "Actions"
        '
        'IMNU_NextNoValid
        '
        Me.IMNU_NextNoValid.Text = "Suivant non vu"
        '
        'IMNU_PrevValid
        '
        Me.IMNU_PrevValid.Text = "Précédent vu"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "-"
        '
        'IMNU_Stats
        '
        Me.IMNU_Stats.Text = "Stats"
        '
        'MNU_Mode
        '
        Me.MNU_Mode.MenuItems.Add(Me.MNU_BigButton)
        Me.MNU_Mode.MenuItems.Add(Me.MNU_Affectation)
        Me.MNU_Mode.Text = "Mode"
        '
        'MNU_BigButton
        '
        Me.MNU_BigButton.Text = "Boutons Larges"
        '
        'MNU_Affectation
        '
        Me.MNU_Affectation.Text = "Mode Affectation activé"
        '
        'IMGL_Recherche
        '
        Me.IMGL_Recherche.ImageSize = New System.Drawing.Size(20, 20)
        Me.IMGL_Recherche.Images.Clear()
        Me.IMGL_Recherche.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.IMGL_Recherche.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        '
        'IMGL_Filtre
        '
        Me.IMGL_Filtre.ImageSize = New System.Drawing.Size(20, 20)
        Me.IMGL_Filtre.Images.Clear()
        Me.IMGL_Filtre.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.IMGL_Filtre.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        Me.IMGL_Filtre.Images.Add(CType(resources.GetObject("resource4"), System.Drawing.Image))
        '
        'PCB_Operations
        '
        Me.PCB_Operations.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_Operations.Location = New System.Drawing.Point(160, 177)
        Me.PCB_Operations.Name = "PCB_Operations"
        Me.PCB_Operations.Size = New System.Drawing.Size(77, 36)
        Me.PCB_Operations.TabIndex = 2
        Me.PCB_Operations.Text = "Operations"
        '
        'PCB_Stock
        '
        Me.PCB_Stock.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_Stock.Location = New System.Drawing.Point(160, 254)
        Me.PCB_Stock.Name = "PCB_Stock"
        Me.PCB_Stock.Size = New System.Drawing.Size(77, 36)
        Me.PCB_Stock.TabIndex = 102
        Me.PCB_Stock.Text = "stock"
        '
        'PCB_RechercheLoc
        '
        Me.PCB_RechercheLoc.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_RechercheLoc.Location = New System.Drawing.Point(1, 254)
        Me.PCB_RechercheLoc.Name = "PCB_RechercheLoc"
        Me.PCB_RechercheLoc.Size = New System.Drawing.Size(77, 36)
        Me.PCB_RechercheLoc.TabIndex = 114
        Me.PCB_RechercheLoc.Text = "Scan. Lieu"
        '
        'PCB_Move
        '
        Me.PCB_Move.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_Move.Location = New System.Drawing.Point(1, 177)
        Me.PCB_Move.Name = "PCB_Move"
        Me.PCB_Move.Size = New System.Drawing.Size(77, 36)
        Me.PCB_Move.TabIndex = 126
        Me.PCB_Move.Text = "Déplacer"
        '
        'PCB_FamilleType
        '
        Me.PCB_FamilleType.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_FamilleType.Location = New System.Drawing.Point(80, 216)
        Me.PCB_FamilleType.Name = "PCB_FamilleType"
        Me.PCB_FamilleType.Size = New System.Drawing.Size(77, 36)
        Me.PCB_FamilleType.TabIndex = 137
        Me.PCB_FamilleType.Text = "Type"
        '
        'PCB_Echange
        '
        Me.PCB_Echange.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_Echange.Location = New System.Drawing.Point(80, 177)
        Me.PCB_Echange.Name = "PCB_Echange"
        Me.PCB_Echange.Size = New System.Drawing.Size(77, 36)
        Me.PCB_Echange.TabIndex = 147
        Me.PCB_Echange.Text = "Echanger"
        '
        'PCB_Filtre
        '
        Me.PCB_Filtre.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_Filtre.Location = New System.Drawing.Point(60, 25)
        Me.PCB_Filtre.Name = "PCB_Filtre"
        Me.PCB_Filtre.Size = New System.Drawing.Size(82, 26)
        Me.PCB_Filtre.TabIndex = 148
        Me.PCB_Filtre.Text = "Filtre"
        '
        'PCB_Recherche
        '
        Me.PCB_Recherche.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.PCB_Recherche.Location = New System.Drawing.Point(158, 3)
        Me.PCB_Recherche.Name = "PCB_Recherche"
        Me.PCB_Recherche.Size = New System.Drawing.Size(76, 36)
        Me.PCB_Recherche.TabIndex = 149
        Me.PCB_Recherche.Text = "Recherche"
        '
        'PCB_Document
        '
        Me.PCB_Document.Location = New System.Drawing.Point(158, 52)
        Me.PCB_Document.Name = "PCB_Document"
        Me.PCB_Document.Size = New System.Drawing.Size(74, 22)
        Me.PCB_Document.TabIndex = 153
        Me.PCB_Document.Text = "doc"
        '
        'WEB_Document
        '
        Me.WEB_Document.Location = New System.Drawing.Point(252, 18)
        Me.WEB_Document.Name = "WEB_Document"
        Me.WEB_Document.Size = New System.Drawing.Size(197, 230)
        Me.WEB_Document.Visible = False
        '
        'PCB_Signature
        '
        Me.PCB_Signature.Location = New System.Drawing.Point(252, 254)
        Me.PCB_Signature.Name = "PCB_Signature"
        Me.PCB_Signature.Size = New System.Drawing.Size(37, 15)
        Me.PCB_Signature.TabIndex = 158
        Me.PCB_Signature.Text = "Sign."
        Me.PCB_Signature.Visible = False
        '
        'MsgBox_Panel
        '
        Me.MsgBox_Panel.Controls.Add(Me.MsgBox_Titre)
        Me.MsgBox_Panel.Controls.Add(Me.MsgBox_Text)
        Me.MsgBox_Panel.Controls.Add(Me.MsgBox_OK)
        Me.MsgBox_Panel.Location = New System.Drawing.Point(6, 78)
        Me.MsgBox_Panel.Name = "MsgBox_Panel"
        Me.MsgBox_Panel.Size = New System.Drawing.Size(225, 136)
        '
        'MsgBox_Titre
        '
        Me.MsgBox_Titre.BackColor = System.Drawing.Color.Black
        Me.MsgBox_Titre.ForeColor = System.Drawing.Color.White
        Me.MsgBox_Titre.Location = New System.Drawing.Point(1, 1)
        Me.MsgBox_Titre.Name = "MsgBox_Titre"
        Me.MsgBox_Titre.Size = New System.Drawing.Size(223, 18)
        Me.MsgBox_Titre.Text = "Alerte :"
        '
        'MsgBox_Text
        '
        Me.MsgBox_Text.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MsgBox_Text.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MsgBox_Text.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular)
        Me.MsgBox_Text.Location = New System.Drawing.Point(2, 20)
        Me.MsgBox_Text.Multiline = True
        Me.MsgBox_Text.Name = "MsgBox_Text"
        Me.MsgBox_Text.Size = New System.Drawing.Size(221, 90)
        Me.MsgBox_Text.TabIndex = 1
        '
        'MsgBox_OK
        '
        Me.MsgBox_OK.Location = New System.Drawing.Point(76, 113)
        Me.MsgBox_OK.Name = "MsgBox_OK"
        Me.MsgBox_OK.Size = New System.Drawing.Size(72, 20)
        Me.MsgBox_OK.TabIndex = 0
        Me.MsgBox_OK.Text = "OK"
        '
        'MsgBox_Cadre
        '
        Me.MsgBox_Cadre.BackColor = System.Drawing.Color.Transparent
        Me.MsgBox_Cadre.Controls.Add(Me.MsgBox_Panel)
        Me.MsgBox_Cadre.Location = New System.Drawing.Point(353, 3)
        Me.MsgBox_Cadre.Name = "MsgBox_Cadre"
        Me.MsgBox_Cadre.Size = New System.Drawing.Size(237, 290)
        Me.MsgBox_Cadre.Visible = False
        '
        'TimerConnexion
        '
        Me.TimerConnexion.Enabled = True
        Me.TimerConnexion.Interval = 5000
        '
        'MNU_Superviseur
        '
        Me.MNU_Superviseur.Text = "Superviseur"
        '
        'timerTxtSearchSetFocus
        '
        Me.timerTxtSearchSetFocus.Interval = 500
        '
        'FrmMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(640, 480)
        Me.ControlBox = False
        Me.Controls.Add(Me.MsgBox_Cadre)
        Me.Controls.Add(Me.PCB_Signature)
        Me.Controls.Add(Me.WEB_Document)
        Me.Controls.Add(Me.PCB_Document)
        Me.Controls.Add(Me.PCB_Entite)
        Me.Controls.Add(Me.PCB_Caract)
        Me.Controls.Add(Me.CHK_Supprimer)
        Me.Controls.Add(Me.TXT_Code)
        Me.Controls.Add(Me.LBL_FamilleType)
        Me.Controls.Add(Me.PCB_Recherche)
        Me.Controls.Add(Me.PCB_Filtre)
        Me.Controls.Add(Me.PCB_Fin)
        Me.Controls.Add(Me.PCB_Echange)
        Me.Controls.Add(Me.PCB_FamilleType)
        Me.Controls.Add(Me.PCB_Move)
        Me.Controls.Add(Me.PCB_RechercheLoc)
        Me.Controls.Add(Me.PCB_Stock)
        Me.Controls.Add(Me.PCB_Operations)
        Me.Controls.Add(Me.PCB_OBSN)
        Me.Controls.Add(Me.PCB_Anomalies)
        Me.Controls.Add(Me.myRFID)
        Me.Controls.Add(Me.TXT_Search)
        Me.Controls.Add(Me.IMG_Valid)
        Me.Controls.Add(Me.PCB_Maintenance)
        Me.Controls.Add(Me.PCB_Suivant)
        Me.Controls.Add(Me.PCB_Debut)
        Me.Controls.Add(Me.PCB_Precedent)
        Me.Controls.Add(Me.ScanButton)
        Me.Controls.Add(Me.TxtAction)
        Me.Controls.Add(Me.IMG_RFIDEchange)
        Me.Controls.Add(Me.TXT_Localisation)
        Me.Controls.Add(Me.CtrlPBX_Familles)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.Menu = Me.MNU_main
        Me.MinimizeBox = False
        Me.Name = "FrmMain"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MsgBox_Panel.ResumeLayout(False)
        Me.MsgBox_Cadre.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#Region "Code généré par le Concepteur Windows Form "
    Public Shared Sub Main()
        If Demarrage(System.AppDomain.CurrentDomain.BaseDirectory) Then
            ' libérée avant la sortie : finalisée par Mono avec ses dialogues, elle fait tomber le processus
            Using f As New FrmMain()
                f.ShowDialog()
            End Using
        End If
    End Sub
#End Region


End Class
