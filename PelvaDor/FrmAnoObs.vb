''' <summary>
''' Saisie des anomalies (isAnomalie) ou des notes de l'élément : la liste propose les libellés
''' prévus, un choix dans la liste l'ajoute au texte.
''' </summary>
Public Class FrmAnoObs
    Inherits System.Windows.Forms.Form

    Public isAnomalie As Boolean = False
    'images de l'élément (champ IMAGES)
    Public imgElement As String = ""
    Public WithEvents LBL_Anomalies As Label
    Public WithEvents LBX_Ano As ListBox
    Public WithEvents TXT_Ano As TextBox
    Public WithEvents CHK_SupAno As CheckBox
    Public WithEvents PCB_Images As Button
    Public WithEvents PCB_OK As Button
    Public WithEvents PCB_Annuler As Button

    Public Sub New()
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 294)
        'les contrôles suivent la largeur de la fenêtre (FrmMain la réduit pour les anomalies)
        Dim largeur As AnchorStyles = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        LBL_Anomalies = New Label : LBL_Anomalies.SetBounds(4, 4, 232, 20) : LBL_Anomalies.Anchor = largeur
        LBX_Ano = New ListBox : LBX_Ano.SetBounds(4, 26, 232, 100) : LBX_Ano.Anchor = largeur
        TXT_Ano = New TextBox : TXT_Ano.Multiline = True : TXT_Ano.ScrollBars = ScrollBars.Vertical : TXT_Ano.SetBounds(4, 130, 232, 64) : TXT_Ano.Anchor = largeur
        CHK_SupAno = New CheckBox : CHK_SupAno.Text = "Anomalie levée" : CHK_SupAno.SetBounds(4, 198, 150, 22) : CHK_SupAno.Visible = False
        PCB_Images = New Button : PCB_Images.Text = "Images" : PCB_Images.SetBounds(160, 224, 76, 22) : PCB_Images.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(4, 254, 76, 34) : PCB_OK.DialogResult = DialogResult.OK
        PCB_Annuler = New Button : PCB_Annuler.Text = "Annuler" : PCB_Annuler.SetBounds(160, 254, 76, 34) : PCB_Annuler.DialogResult = DialogResult.Cancel : PCB_Annuler.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Me.Controls.AddRange(New Control() {LBL_Anomalies, LBX_Ano, TXT_Ano, CHK_SupAno, PCB_Images, PCB_OK, PCB_Annuler})
    End Sub

    ''' <summary>
    ''' Le texte ne se saisit librement que si GENERAL le permet (anomalies ou notes éditables) ;
    ''' sinon il se compose des libellés de la liste.
    ''' </summary>
    Private Sub FrmAnoObs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If isAnomalie Then
            TXT_Ano.ReadOnly = Not gParametres.isChampsAnomalieEditable()
        Else
            TXT_Ano.ReadOnly = Not gParametres.isChampsObservationEditable()
        End If
    End Sub

    Private Sub LBX_Ano_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LBX_Ano.SelectedIndexChanged
        If LBX_Ano.SelectedIndex < 0 Then Exit Sub
        If TXT_Ano.Text <> "" Then TXT_Ano.Text &= vbCrLf
        TXT_Ano.Text &= LBX_Ano.SelectedItem.ToString
    End Sub

    ''' <summary>
    ''' Ajoute une image à l'élément, choisie dans le dossier des photos de la base courante
    ''' (dirPhotos\<base>\) ou copiée dans ce dossier ; les noms sont séparés par ";".
    ''' </summary>
    Private Sub PCB_Images_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Images.Click
        Dim dossier As String = gPPCTelvitia.dirPhotos & IO.Path.GetFileNameWithoutExtension(gPPCTelvitia.dbName) & "\"
        Try
            If Not IO.Directory.Exists(dossier) Then IO.Directory.CreateDirectory(dossier)
            Using ofd As New OpenFileDialog
                ofd.InitialDirectory = dossier
                If ofd.ShowDialog() <> DialogResult.OK Then Exit Sub
                Dim nom As String = IO.Path.GetFileName(ofd.FileName)
                If IO.Path.GetFullPath(ofd.FileName) <> IO.Path.GetFullPath(dossier & nom) Then IO.File.Copy(ofd.FileName, dossier & nom, True)
                If Array.IndexOf(imgElement.Split(";"c), nom) < 0 Then imgElement &= IIf(imgElement = "", "", ";") & nom
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
