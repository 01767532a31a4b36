''' <summary>
''' A propos : nom, version de l'application, identifiant du terminal et base courante.
''' </summary>
Public Class FrmIdentification
    Inherits System.Windows.Forms.Form

    Public WithEvents LBL_Infos As Label
    Public WithEvents PCB_OK As Button

    Public Sub New()
        Me.Text = "A propos"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 160)
        LBL_Infos = New Label : LBL_Infos.SetBounds(8, 8, 224, 100)
        LBL_Infos.Text = "PelvaDor" & vbCrLf & "Version : " & gPPCTelvitia.appVersion & vbCrLf & "Terminal : " & gPPCTelvitia.ID & vbCrLf & "Base : " & IO.Path.GetFileName(gPPCTelvitia.dbName)
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(80, 116, 80, 30) : PCB_OK.DialogResult = DialogResult.OK
        Me.Controls.AddRange(New Control() {LBL_Infos, PCB_OK})
        Me.AcceptButton = PCB_OK
    End Sub

End Class
