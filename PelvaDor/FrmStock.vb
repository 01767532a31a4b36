''' <summary>
''' Saisie du stock (NBRE) de l'élément.
''' </summary>
Public Class FrmStock
    Inherits System.Windows.Forms.Form

    Public eFamille As String = ""
    Public eType As String = ""
    Public eCode As String = ""
    ''' <summary>
    ''' Holds the stock in both directions: the caller sets it before showing the form, and the OK
    ''' click overwrites it. Cancel leaves the caller's value untouched.
    ''' </summary>
    Public eStock As Integer = 0
    Public WithEvents LBL_Infos As Label
    Public WithEvents NUD_Stock As NumericUpDown
    Public WithEvents PCB_OK As Button
    Public WithEvents PCB_Annuler As Button

    Public Sub New()
        Me.Text = "Stock"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 170)
        LBL_Infos = New Label : LBL_Infos.SetBounds(8, 8, 224, 60)
        ' The maximum allows eight digits, which matches the VARCHAR(8) NBRE column created for
        ' new databases.
        NUD_Stock = New NumericUpDown : NUD_Stock.SetBounds(8, 76, 100, 22) : NUD_Stock.Maximum = 99999999
        ' OK has no preset DialogResult, so the click handler can copy the value into eStock
        ' before the form closes.
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(30, 120, 80, 30)
        PCB_Annuler = New Button : PCB_Annuler.Text = "Annuler" : PCB_Annuler.SetBounds(130, 120, 80, 30) : PCB_Annuler.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {LBL_Infos, NUD_Stock, PCB_OK, PCB_Annuler})
    End Sub

    Private Sub FrmStock_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LBL_Infos.Text = eFamille & vbCrLf & eType & vbCrLf & eCode
        ' Clamps negative stock to 0, because a NumericUpDown rejects a Value below its Minimum,
        ' which defaults to 0. For example, eStock -3 is shown as 0.
        NUD_Stock.Value = Math.Max(0, eStock)
    End Sub

    Private Sub PCB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_OK.Click
        ' NumericUpDown.Value is a Decimal; the control has no decimal places set, so CInt gives
        ' the whole number.
        eStock = CInt(NUD_Stock.Value)
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
