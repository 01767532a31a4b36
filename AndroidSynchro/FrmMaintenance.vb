Public Class FrmMaintenance

    '<summary>Objet device Android</summary>
    Public PPC As NorvaToice

    '<summary> Charge la liste des bases de données présentes dans les répertoires de données et de retour de la tablette </summary>
    Private Sub FrmMaintenance_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Or, not OrElse, so both lists always load; the message appears only when both folder
        ' listings return Nothing, not when they hold no database.
        If Not (loadFiles(LBX_EnCours, NorvaToice.RemoteFolderEnum.DATA) Or loadFiles(LBX_Retour, NorvaToice.RemoteFolderEnum.RETOUR)) Then
            'Aucun fichier trouvé
            MsgBox("aucune base trouvée dans le pocket pc.")
        End If
    End Sub

    '<summary> Charge la liste des bases de données présentes dans le répertoire indiqué de la tablette </summary>
    '<param name="LBX">Objet listBox destiné a recevoir les informations</param>
    '<param name="rep">Valeur d'énumération de listre de dossier </param>
    '<returns>Vrai si opération OK, sinon Faux</returns>
    Public Function loadFiles(LBX As ListBox, rep As NorvaToice.RemoteFolderEnum) As Boolean
        LBX.Items.Clear()

        Dim lstDb As List(Of String) = PPC.getRemoteFolderListFiles(rep)
        If lstDb IsNot Nothing Then
            For f = 0 To lstDb.Count - 1
                ' EndsWith is case-sensitive, so a file ending in ".DB" is not listed.
                If lstDb(f).EndsWith(".db") Then
                    LBX.Items.Add(lstDb(f))
                End If
            Next
            LBX.Sorted = True
            ' True even when no .db file was found, so an empty folder does not count as a
            ' failure.
            Return True
        End If
        Return False
    End Function

    '<summary> Click du bouton FERMER </summary>
    Private Sub PCB_Fermer_Click(sender As Object, e As EventArgs) Handles PCB_Fermer.Click
        ' With ShowDialog, setting DialogResult closes the form and returns OK to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    '<summary> Click du bouton SUPPRIMER - demande de suppression des bases présentes dans le répertoire de données </summary>
    Private Sub PCB_DelEnCours_Click(sender As Object, e As EventArgs) Handles PCB_DelEnCours.Click
        If LBX_EnCours.SelectedIndex > -1 Then
            Dim i As Integer
            Dim bRes As Boolean = False
            If MsgBox("Confirmez-vous la suppression?", vbOKCancel) = MsgBoxResult.Ok Then
                ' SelectedItems stays unchanged during the loop because the list is only reloaded
                ' after it.
                For i = 0 To LBX_EnCours.SelectedItems.Count - 1
                    'Supprimer les fichiers sélectionnés
                    If PPC.deleteFile(LBX_EnCours.SelectedItems(i), NorvaToice.RemoteFolderEnum.DATA) Then
                        ' The photo folder is the file name without ".db", e.g. "T12.db" gives
                        ' "T12"; it is removed only when no file of that name remains in the
                        ' return folder.
                        If (Not (PPC.isFileExist(LBX_EnCours.SelectedItems(i), NorvaToice.RemoteFolderEnum.RETOUR)) AndAlso PPC.isFolderExist(LBX_EnCours.SelectedItems(i).replace(".db", ""), NorvaToice.RemoteFolderEnum.PHOTOS)) Then
                            PPC.deleteFolder(LBX_EnCours.SelectedItems(i).replace(".db", ""), NorvaToice.RemoteFolderEnum.PHOTOS)
                        End If
                        ' Set when at least one file was deleted; failures on other files are not
                        ' reported.
                        bRes = True
                    End If
                Next
                If Not (bRes) Then
                    MsgBox("Suppression impossible")
                Else
                    ' Rebuilding the list drops the selection, so the button is hidden to match.
                    loadFiles(LBX_EnCours, NorvaToice.RemoteFolderEnum.DATA)
                    PCB_DelEnCours.Visible = False
                End If
            End If
        End If
    End Sub

    '<summary> Changement de sélection dans la liste des dossiers des données </summary>
    Private Sub LBX_EnCours_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LBX_EnCours.SelectedIndexChanged

        If LBX_EnCours.SelectedIndex > -1 Then
            PCB_DelEnCours.Visible = True
        Else
            PCB_DelEnCours.Visible = False
        End If
    End Sub

    '<summary> Changement de sélection dans la liste des dossiers de retour </summary>
    Private Sub LBX_Retour_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LBX_Retour.SelectedIndexChanged
        If LBX_Retour.SelectedIndex > -1 Then
            PCB_DelRetour.Visible = True
        Else
            PCB_DelRetour.Visible = False
        End If
    End Sub

    '<summary> Click du bouton SUPPRIMER - demande de suppression des bases présentes dans le répertoire de retour </summary>
    Private Sub PCB_DelRetour_Click(sender As Object, e As EventArgs) Handles PCB_DelRetour.Click
        If LBX_Retour.SelectedIndex > -1 Then
            Dim i As Integer
            Dim bRes As Boolean = False
            If MsgBox("Confirmez-vous la suppression?", vbOKCancel) = MsgBoxResult.Ok Then
                For i = 0 To LBX_Retour.SelectedItems.Count - 1
                    'Supprimer les fichiers sélectionnés
                    If PPC.deleteFile(LBX_Retour.SelectedItems(i), NorvaToice.RemoteFolderEnum.RETOUR) Then
                        ' Same rule as for current databases, with the data folder as the
                        ' remaining copy.
                        If (Not (PPC.isFileExist(LBX_Retour.SelectedItems(i), NorvaToice.RemoteFolderEnum.DATA)) AndAlso PPC.isFolderExist(LBX_Retour.SelectedItems(i).replace(".db", ""), NorvaToice.RemoteFolderEnum.PHOTOS)) Then
                            PPC.deleteFolder(LBX_Retour.SelectedItems(i).replace(".db", ""), NorvaToice.RemoteFolderEnum.PHOTOS)
                        End If
                        bRes = True
                    End If
                Next
                If Not (bRes) Then
                    MsgBox("Suppression impossible")
                Else
                    loadFiles(LBX_Retour, NorvaToice.RemoteFolderEnum.RETOUR)
                    PCB_DelRetour.Visible = False
                End If
            End If
        End If
    End Sub
End Class
