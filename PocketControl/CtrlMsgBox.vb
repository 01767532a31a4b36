''' <summary>
''' A dialog-style control that shows a message and a title in two labels and takes a value in a
''' text box. Clicking OK or Cancel hides the control first, then raises the matching event, so a
''' handler can still read valeur and launcher.
''' </summary>
Public Class CtrlMsgBox
    ' diférents launcher
    ' commencer par donner le nom du formulaire exemple
    Public Const cLauncher_RfidAffectation As Integer = &H1


    ' évènement tratés par le formulaire appellant
    Public Event OK_Click As System.EventHandler
    Public Event CANCEL_Click As System.EventHandler

    ''' <summary>
    ''' Set to 0 by both constructors and changed only through launcher; nothing here checks it
    ''' against cLauncher_RfidAffectation.
    ''' </summary>
    Dim launcherInfo As Integer

    Public Sub New()
        ' Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()
        LBL_Msg.Text = ""
        LBL_Titre.Text = ""
        launcherInfo = 0
        ' Ajoutez du code d'initialisation après l'appel InitializeComponent().
    End Sub
    Public Sub New(ByVal msg As String, Optional ByVal titre As String = "Dialogue")
        InitializeComponent()
        LBL_Msg.Text = msg
        LBL_Titre.Text = titre
        launcherInfo = 0
    End Sub

    Public Property msg() As String
        Get
            Return LBL_Msg.Text
        End Get
        Set(ByVal value As String)
            LBL_Msg.Text = value
        End Set
    End Property

    Public Property titre() As String
        Get
            Return LBL_Titre.Text
        End Get
        Set(ByVal value As String)
            LBL_Titre.Text = value
        End Set
    End Property

    Public Property launcher() As Integer
        Get
            Return launcherInfo
        End Get
        Set(ByVal value As Integer)
            launcherInfo = value
        End Set
    End Property

    ''' <summary>
    ''' The constructors never clear the text box, so a reused instance keeps its last entry until
    ''' valeur is set.
    ''' </summary>
    Public Property valeur() As String
        Get
            Return TXT_Msg.Text
        End Get
        Set(ByVal value As String)
            TXT_Msg.Text = value
        End Set
    End Property

    Private Sub PCB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_OK.Click
        Me.Visible = False
        ' The event's sender is the clicked picture box, not this control.
        RaiseEvent OK_Click(sender, e)
    End Sub

    Private Sub PCB_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Cancel.Click
        Me.Visible = False
        RaiseEvent CANCEL_Click(sender, e)
    End Sub

End Class
