''' <summary>
''' Boîte de saisie : un message (LBL_Msg) et une zone de texte (TXT_Msg), OK ou Annuler.
''' </summary>
Public Class FrmDialogBox
    Inherits System.Windows.Forms.Form

    Public WithEvents LBL_Msg As Label
    Public WithEvents TXT_Msg As TextBox
    Public WithEvents PCB_OK As Button
    Public WithEvents PCB_Annuler As Button

    Public Sub New()
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 140)
        LBL_Msg = New Label : LBL_Msg.SetBounds(8, 8, 224, 40)
        ' The entry is always masked with '*'; there is no option in this form to show it in
        ' clear.
        TXT_Msg = New TextBox : TXT_Msg.SetBounds(8, 52, 224, 22) : TXT_Msg.PasswordChar = "*"c
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(30, 94, 80, 30) : PCB_OK.DialogResult = DialogResult.OK
        PCB_Annuler = New Button : PCB_Annuler.Text = "Annuler" : PCB_Annuler.SetBounds(130, 94, 80, 30) : PCB_Annuler.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {LBL_Msg, TXT_Msg, PCB_OK, PCB_Annuler})
        ' Enter triggers OK and Escape triggers Annuler; both buttons carry a DialogResult, so the
        ' form closes without any click handler.
        Me.AcceptButton = PCB_OK
        Me.CancelButton = PCB_Annuler
    End Sub

End Class
