''' <summary>
''' Saisie d'une localisation (site, bâtiment, niveau, zone, lieu), proposée à partir des valeurs
''' données.
''' </summary>
Public Class FrmLocalisation
    Inherits System.Windows.Forms.Form

    Public WithEvents LBL_Titre As Label
    Public WithEvents CBX_SITE As ComboBox
    Public WithEvents CBX_Batiment As ComboBox
    Public WithEvents CBX_Niveau As ComboBox
    Public WithEvents CBX_Zone As ComboBox
    Public WithEvents CBX_Lieu As ComboBox
    Public WithEvents PIC_SetLocal As Button
    Public WithEvents PCB_OK As Button
    Public WithEvents PCB_Annuler As Button
    'True : le bouton de reprise de la localisation par défaut est proposé
    Public SetlocalActif As Boolean = True

    ''' <summary>
    ''' The five values only pre-fill the combo text; no items are added here, so the drop-down
    ''' lists are empty unless the caller fills them.
    ''' </summary>
    Public Sub New(ByVal site As String, ByVal batiment As String, ByVal niveau As String, ByVal zone As String, ByVal lieu As String)
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 260)
        LBL_Titre = New Label : LBL_Titre.SetBounds(8, 4, 224, 20)
        Me.Controls.Add(LBL_Titre)
        ' noms and valeurs are parallel by index: 0 Site, 1 Bâtiment, 2 Niveau, 3 Zone, 4 Lieu,
        ' the same order as the mapping below.
        Dim noms() As String = {"Site", "Bâtiment", "Niveau", "Zone", "Lieu"}
        Dim valeurs() As String = {site, batiment, niveau, zone, lieu}
        Dim cbx(4) As ComboBox
        For i As Integer = 0 To 4
            ' Row i sits at y = 30 + 30*i and its label 2 px lower to line up with the combo; i=4
            ' (Lieu) is at 150 and ends at 172, clear of the Défaut button at 184.
            Dim lbl As New Label : lbl.Text = noms(i) : lbl.SetBounds(8, 32 + i * 30, 70, 22)
            cbx(i) = New ComboBox : cbx(i).SetBounds(80, 30 + i * 30, 152, 22) : cbx(i).Text = valeurs(i)
            Me.Controls.Add(lbl) : Me.Controls.Add(cbx(i))
        Next
        CBX_SITE = cbx(0) : CBX_Batiment = cbx(1) : CBX_Niveau = cbx(2) : CBX_Zone = cbx(3) : CBX_Lieu = cbx(4)
        PIC_SetLocal = New Button : PIC_SetLocal.Text = "Défaut" : PIC_SetLocal.SetBounds(8, 184, 70, 26)
        ' OK and Annuler close the form with no validation; the caller reads the Text of each
        ' combo.
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(30, 220, 80, 30) : PCB_OK.DialogResult = DialogResult.OK
        PCB_Annuler = New Button : PCB_Annuler.Text = "Annuler" : PCB_Annuler.SetBounds(130, 220, 80, 30) : PCB_Annuler.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {PIC_SetLocal, PCB_OK, PCB_Annuler})
    End Sub

    Private Sub FrmLocalisation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' SetlocalActif is read only at Load, so it must be set between construction and showing;
        ' later changes have no effect.
        PIC_SetLocal.Visible = SetlocalActif
    End Sub

    ''' <summary>
    ''' Reprend la localisation par défaut (PARAMS LOCALISATION).
    ''' </summary>
    Private Sub PIC_SetLocal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PIC_SetLocal.Click
        ' All five fields are overwritten, including with empty defaults, so anything typed before
        ' is lost.
        CBX_SITE.Text = gParametres.locSite
        CBX_Batiment.Text = gParametres.locBatiment
        CBX_Niveau.Text = gParametres.locNiveau
        CBX_Zone.Text = gParametres.locZone
        CBX_Lieu.Text = gParametres.locLieu
    End Sub

End Class
