''' <summary>
''' Saisie ou lecture d'un code (remplaçant ou lieu) ; newCode reçoit le code validé.
''' </summary>
Public Class FrmEchange
    Inherits System.Windows.Forms.Form

    Public newCode As String = ""
    Public WithEvents LBL_Code As Label
    Public WithEvents LBL_Echange As Label
    Public WithEvents TXT_Code As TextBox
    Public WithEvents PCB_OK As Button
    Public WithEvents PCB_Annuler As Button

    ''' <summary>
    ''' code is shown read-only in LBL_Code, and nCode pre-fills the text box so an existing value
    ''' can be edited.
    ''' </summary>
    Public Sub New(ByVal code As String, ByVal nCode As String)
        Me.Text = "Echange"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 150)
        LBL_Code = New Label : LBL_Code.SetBounds(8, 8, 224, 20) : LBL_Code.Text = code
        LBL_Echange = New Label : LBL_Echange.SetBounds(8, 32, 224, 20) : LBL_Echange.Text = "Code :"
        TXT_Code = New TextBox : TXT_Code.SetBounds(8, 56, 224, 22) : TXT_Code.Text = nCode
        ' OK has no DialogResult, so closing depends on PCB_OK_Click finding a non-empty code.
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(30, 100, 80, 30)
        PCB_Annuler = New Button : PCB_Annuler.Text = "Annuler" : PCB_Annuler.SetBounds(130, 100, 80, 30) : PCB_Annuler.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {LBL_Code, LBL_Echange, TXT_Code, PCB_OK, PCB_Annuler})
        Me.AcceptButton = PCB_OK
    End Sub

    Private Sub TXT_Code_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TXT_Code.KeyPress
        ' When gestionDuScannerKeyPress returns True, the OK click is simulated so a scanned code
        ' validates without pressing the button.
        If Methodes.gestionDuScannerKeyPress(e) Then PCB_OK.PerformClick()
    End Sub

    Private Sub PCB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_OK.Click
        ' The text is filtered by StrOnlyAutorisedChar, then trimmed and upper-cased, e.g. " ab1 "
        ' becomes "AB1"; an empty result keeps the form open, but newCode is still overwritten
        ' with "".
        newCode = Methodes.StrOnlyAutorisedChar(TXT_Code.Text).Trim.ToUpper
        If newCode <> "" Then Me.DialogResult = DialogResult.OK
    End Sub

End Class
