Public Class FrmMaintenance

    ''' <summary>
    ''' Both folder paths are set by the caller before the form loads, and they are joined directly
    ''' to file names, so each needs to end with a path separator.
    ''' </summary>
    Public DataDir, RetourDir As String
    Public PPC As VBNorvato.PPCTransfert

    Private Sub FrmMaintenance_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Plain And evaluates both calls, so both lists are filled; the message appears only when
        ' neither folder yields a file array.
        If loadFiles(LBX_EnCours, DataDir) = False And loadFiles(LBX_Retour, RetourDir) = False Then
            MsgBox("aucune base trouvée dans le pocket pc.")
        End If
    End Sub
    ''' <summary>
    ''' Refills the list box with the folder's .db files and returns False only when the lookup
    ''' gives Nothing; an empty array still returns True with an empty list.
    ''' </summary>
    Public Function loadFiles(ByVal LBX As ListBox, ByVal rep As String) As Boolean
        LBX.Items.Clear()
        Dim tbFiles() As String = PPC.PPC_GetFiles(rep, "*.db")
        If Not tbFiles Is Nothing Then
            Dim f As Integer
            For f = 0 To tbFiles.Length - 1
                LBX.Items.Add(tbFiles(f))
            Next f
            ' Setting Sorted after the items are added reorders the whole list alphabetically.
            LBX.Sorted = True
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub PCB_Fermer_Click(sender As System.Object, e As System.EventArgs) Handles PCB_Fermer.Click
        ' Setting DialogResult closes the form when it is shown as a dialog.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub PCB_DelEnCours_Click(sender As System.Object, e As System.EventArgs) Handles PCB_DelEnCours.Click
        If LBX_EnCours.SelectedIndex > -1 Then
            Dim i As Integer
            Dim suppression_OK As Boolean = False
            If MsgBox("Confirmez-vous la suppression?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                For i = 0 To LBX_EnCours.SelectedItems.Count - 1
                    ' The flag is set if any one deletion succeeds, so the error message appears
                    ' only when every selected file fails.
                    If PPC.PPC_DeleteFile(DataDir & LBX_EnCours.SelectedItems(i)) Then suppression_OK = True
                Next i
                If Not suppression_OK Then
                    MsgBox("Suppression impossible")
                    Exit Sub
                End If
                ' Reloading clears the selection, so the delete button is hidden to match.
                loadFiles(LBX_EnCours, DataDir)
                PCB_DelEnCours.Visible = False
            End If
        End If
    End Sub

    Private Sub LBX_EnCours_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles LBX_EnCours.SelectedIndexChanged
        ' The delete button is shown only while an item is selected.
        If LBX_EnCours.SelectedIndex > -1 Then PCB_DelEnCours.Visible = True Else PCB_DelEnCours.Visible = False
    End Sub

    Private Sub LBX_Retour_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles LBX_Retour.SelectedIndexChanged
        If LBX_Retour.SelectedIndex > -1 Then PCB_DelRetour.Visible = True Else PCB_DelRetour.Visible = False
    End Sub

    ''' <summary>
    ''' Same flow as the in-progress delete, applied to the return folder and its list.
    ''' </summary>
    Private Sub PCB_DelRetour_Click(sender As System.Object, e As System.EventArgs) Handles PCB_DelRetour.Click
        If LBX_Retour.SelectedIndex > -1 Then
            Dim i As Integer
            Dim suppression_OK As Boolean = False
            If MsgBox("Confirmez-vous la suppression?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                For i = 0 To LBX_Retour.SelectedItems.Count - 1
                    If PPC.PPC_DeleteFile(RetourDir & LBX_Retour.SelectedItems(i)) Then suppression_OK = True
                Next i
                If Not suppression_OK Then
                    MsgBox("Suppression impossible")
                    Exit Sub
                End If
                loadFiles(LBX_Retour, RetourDir)
                PCB_DelRetour.Visible = False
            End If
        End If
    End Sub

End Class
