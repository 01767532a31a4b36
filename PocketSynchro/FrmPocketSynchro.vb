''' <summary>
''' Main synchronisation form: the list box is emptied on load, then Import passes it to
''' PPCSynchro.Download and Export passes it to PPCSynchro.Upload.
''' </summary>
Public Class FrmPocketSynchro




    Private Sub FrmPocketSynchro_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.LBX_Files.Items.Clear()
    End Sub

    Private Sub PCB_Import_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Import.Click
        PPCSynchro.Download(LBX_Files)
    End Sub


    Private Sub PCB_Export_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Export.Click
        PPCSynchro.Upload(LBX_Files)
    End Sub
End Class
