''' <summary>
''' Opérations de l'élément : une case à cocher par opération (CtrlCBL).
''' </summary>
Public Class FrmOperations
    Inherits System.Windows.Forms.Form

    Public WithEvents CtrlCBL As PocketControl.CtrlCheckBoxList
    Public WithEvents LBL_NB As Label
    Public WithEvents PCB_OK As Button
    Public WithEvents PCB_Annuler As Button

    Public Sub New()
        ' Without a control box, the two buttons close the dialog.
        Me.Text = "Opérations"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 294)
        CtrlCBL = New PocketControl.CtrlCheckBoxList : CtrlCBL.SetBounds(4, 4, 232, 222)
        LBL_NB = New Label : LBL_NB.SetBounds(4, 230, 232, 18)
        ' Because DialogResult is set on the button, a click closes the modal dialog with OK
        ' without needing a Click handler; PCB_Annuler does the same with Cancel.
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(30, 254, 80, 34) : PCB_OK.DialogResult = DialogResult.OK
        PCB_Annuler = New Button : PCB_Annuler.Text = "Annuler" : PCB_Annuler.SetBounds(130, 254, 80, 34) : PCB_Annuler.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {CtrlCBL, LBL_NB, PCB_OK, PCB_Annuler})
    End Sub

End Class
