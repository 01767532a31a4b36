''' <summary>
''' A propos : nom, version de l'application, base courante et identifiant du terminal (id de
''' PocketTelvitia.ini, celui des dossiers de la synchronisation) ; OK enregistre un identifiant changé.
''' </summary>
Public Class FrmIdentification
    Inherits System.Windows.Forms.Form

    Public WithEvents LBL_Infos As Label
    Public WithEvents TXT_ID As TextBox
    Public WithEvents PCB_OK As Button

    Public Sub New()
        Me.Text = "A propos"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 160)
        LBL_Infos = New Label : LBL_Infos.SetBounds(8, 8, 224, 60)
        LBL_Infos.Text = "PelvaDor" & vbCrLf & "Version : " & gPPCTelvitia.appVersion & vbCrLf & "Base : " & IO.Path.GetFileName(gPPCTelvitia.dbName)
        Dim lbl As New Label : lbl.Text = "Terminal :" : lbl.SetBounds(8, 78, 70, 20)
        TXT_ID = New TextBox : TXT_ID.SetBounds(80, 76, 152, 22) : TXT_ID.Text = gPPCTelvitia.ID
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(80, 116, 80, 30) : PCB_OK.DialogResult = DialogResult.OK
        Me.Controls.AddRange(New Control() {LBL_Infos, lbl, TXT_ID, PCB_OK})
        Me.AcceptButton = PCB_OK
    End Sub

    Private Sub PCB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_OK.Click
        If TXT_ID.Text <> gPPCTelvitia.ID Then
            If gPPCTelvitia.saveID(TXT_ID.Text) Then gPPCTelvitia.ID = TXT_ID.Text
        End If
    End Sub

End Class
