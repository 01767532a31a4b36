''' <summary>
''' Affectation d'une puce RFID à l'élément (lblCode) : le numéro de série lu est gardé dans
''' gLastNSerialRFID.
''' </summary>
Public Class RFIDAffectation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' No code in this form sets this label; the caller fills it with the element's code.
    ''' </summary>
    Public WithEvents lblCode As Label
    Public WithEvents lblSerial As Label
    Public WithEvents PCB_OK As Button
    Public WithEvents PCB_Annuler As Button

    Public Sub New()
        Me.Text = "RFID AFFECTATION"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 140)
        lblCode = New Label : lblCode.SetBounds(8, 8, 224, 20)
        lblSerial = New Label : lblSerial.SetBounds(8, 36, 224, 20)
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(30, 90, 80, 30) : PCB_OK.DialogResult = DialogResult.OK
        PCB_Annuler = New Button : PCB_Annuler.Text = "Annuler" : PCB_Annuler.SetBounds(130, 90, 80, 30) : PCB_Annuler.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {lblCode, lblSerial, PCB_OK, PCB_Annuler})
    End Sub

    Private Sub RFIDAffectation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The serial number is read once, at load. A later RFID read changes gLastNSerialRFID but
        ' does not refresh this label. OK and Cancel only close the form with their result.
        lblSerial.Text = gLastNSerialRFID
    End Sub

End Class
