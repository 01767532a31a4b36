''' <summary>
''' Choix de l'entité de l'élément dans ENTITES (base système) : les entités de la liste [NUM] que
''' nomme le paramètre ENTITE de la base (dont ENTITELABELS donne le libellé).
''' </summary>
Public Class FrmEntite
    Inherits System.Windows.Forms.Form

    Private eEntite As String
    Public WithEvents CBX_Entites As ComboBox
    Public WithEvents PCB_OK As Button
    Public WithEvents PCB_Annuler As Button

    Public Sub New(ByVal entite As String)
        eEntite = entite
        Me.Text = "Entité"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 120)
        CBX_Entites = New ComboBox : CBX_Entites.SetBounds(8, 20, 224, 22) : CBX_Entites.DropDownStyle = ComboBoxStyle.DropDownList
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(30, 70, 80, 30) : PCB_OK.DialogResult = DialogResult.OK
        PCB_Annuler = New Button : PCB_Annuler.Text = "Annuler" : PCB_Annuler.SetBounds(130, 70, 80, 30) : PCB_Annuler.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {CBX_Entites, PCB_OK, PCB_Annuler})
    End Sub

    Private Sub FrmEntite_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            CBX_Entites.Items.AddRange(ListeValeurs(gPPCTelvitia.sysDBName, "SELECT [NOM] FROM [ENTITES] WHERE [NUM]=$NUM ORDER BY [NOM]", "$NUM", gParametres.entite))
        Catch ex As Exception
        End Try
        CBX_Entites.SelectedItem = eEntite
    End Sub

End Class
