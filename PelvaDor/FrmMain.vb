#Region "Imports"
Imports System.Threading
#End Region

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents MNUI_DateAlarmes As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' MsgBox_Panel, MsgBox_Cadre, MsgBox_Titre, MsgBox_Text and MsgBox_OK are form controls only;
    ''' no member is named MsgBox, so the MsgBox calls elsewhere in FrmMain go to the Visual Basic
    ''' MsgBox function and not to these controls.
    ''' </summary>
    Friend WithEvents MsgBox_Panel As System.Windows.Forms.Panel
    Friend WithEvents MsgBox_OK As System.Windows.Forms.Button
    Friend WithEvents MsgBox_Titre As System.Windows.Forms.Label
    Friend WithEvents MsgBox_Text As System.Windows.Forms.TextBox
    Friend WithEvents MsgBox_Cadre As System.Windows.Forms.Panel
    Friend WithEvents TimerConnexion As System.Windows.Forms.Timer
    Friend WithEvents MNU_Superviseur As System.Windows.Forms.MenuItem
    Friend WithEvents timerTxtSearchSetFocus As System.Windows.Forms.Timer

    ''' <summary>
    ''' Every field is given its starting value before InitializeComponent, so the controls are
    ''' built with these values already in place.
    ''' </summary>
    Public Sub New()
        ' Empty means no filter: RechercheElement adds actuelFiltre to its SQL with AND only when
        ' it is not "".
        actuelFiltre = ""
        actuelOrder = ""
        ' While monFiltre is Nothing, getFiltre returns "" and AnnulerFiltre skips resetting
        ' isLoaded.
        monFiltre = Nothing
        reloadFilter = False
        lastEchangeFamille = ""
        caractLoaded = False
        OperationsLoaded = False
        ' An upper bound of 9 gives ten slots, indexes 0 to 9, each Nothing until filled.
        SuperCTRLcaract = New PocketControl.CTRLcaract(9) {}
        ' AnnulerFiltre also puts nbVu back to -1, so start-up and a cancelled filter leave the
        ' same value.
        nbVu = -1
        firstLoad = False
        ' The repeat counter starts at zero under a ceiling of 60.
        timerOnScanRepeatMax = 60
        timerOnScanRepeat = 0
        timerInfos = ""
        lastTextToSearch = ""
        debugMsg = ""
        InitializeComponent()
        ' This runs after InitializeComponent, so every control on the form already exists when it
        ' is called.
        ConfigHWButton()
        ' Set last, so Methodes.RFIDControl gets whatever myRFID holds after InitializeComponent
        ' and ConfigHWButton have run.
        Methodes.RFIDControl = Me.myRFID
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The disposing flag goes straight to the base Form, which disposes the form and its child
        ' controls.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' With WithEvents, Handles clauses follow whatever instance the field holds, so assigning a
    ''' new control here moves its handlers onto that control.
    ''' </summary>
    Public WithEvents ScanButton As System.Windows.Forms.Button
    Public WithEvents TXT_Code As System.Windows.Forms.TextBox
    Public WithEvents PCB_Maintenance As System.Windows.Forms.Button
    Public WithEvents CHK_Supprimer As System.Windows.Forms.CheckBox
    Public WithEvents PCB_Debut As System.Windows.Forms.Button
    Public WithEvents PCB_Precedent As System.Windows.Forms.Button
    Public WithEvents PCB_Suivant As System.Windows.Forms.Button
    Public WithEvents PCB_Fin As System.Windows.Forms.Button
    ''' <summary>
    ''' FrmMain_Deactivate puts focus back here each time the form loses focus.
    ''' </summary>
    Public WithEvents TXT_Search As System.Windows.Forms.TextBox
    Public WithEvents MNU_main As System.Windows.Forms.MainMenu
    Public WithEvents IMNU_Fichier As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Its handler calls DBExplorateur, which drops any active filter before the database list
    ''' opens.
    ''' </summary>
    Public WithEvents IMNU_Ouvrir As System.Windows.Forms.MenuItem
    Public WithEvents IMNU_Options As System.Windows.Forms.MenuItem
    Public WithEvents IMGL_Filtre As System.Windows.Forms.ImageList
    Public WithEvents IMG_Valid As System.Windows.Forms.PictureBox
    Public WithEvents KBD_Main As Microsoft.WindowsCE.Forms.InputPanel
    Public WithEvents IMNU_FinTravail As System.Windows.Forms.MenuItem
    Public WithEvents IMNU_Actions As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Its handler moves index to the NUM from SuivantNonVu, but only when that NUM is positive.
    ''' </summary>
    Public WithEvents IMNU_NextNoValid As System.Windows.Forms.MenuItem
    Public WithEvents IMNU_PrevValid As System.Windows.Forms.MenuItem
    Public WithEvents IMNU_LocalDefaut As System.Windows.Forms.MenuItem
    Public WithEvents IMNU_Nouveau As System.Windows.Forms.MenuItem
    Public WithEvents LBL_FamilleType As System.Windows.Forms.Label
    Public WithEvents IMNU_Quitter As System.Windows.Forms.MenuItem
    Public WithEvents IMNU_Stats As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' RechercheElement reads SelectedValue as a family label and maps it through Familles to
    ''' TagFamilles; "tout" or "" means no family clause.
    ''' </summary>
    Public WithEvents CtrlPBX_Familles As PocketControl.CTRLPictureComboBox
    Public WithEvents TXT_Localisation As System.Windows.Forms.TextBox
    Public WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Public WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Public WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Public WithEvents IMNU_Deconnection As System.Windows.Forms.MenuItem
    Public WithEvents IMGL_Recherche As System.Windows.Forms.ImageList

End Class
