Imports VBNorvato

''' <summary>
''' Choix de l'entité de l'élément dans ENTITES (base système).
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
        Dim db As New SQLiteDBTools(gPPCTelvitia.sysDBName)
        If Not db.ExecuteSimpleSQL("SELECT [NOM] FROM [ENTITES] ORDER BY [NOM]") Is Nothing Then
            While db.dr.Read
                If Not db.dr.IsDBNull(0) Then CBX_Entites.Items.Add(db.dr.GetString(0))
            End While
            db.dr.Close()
        End If
        db.CloseConnexion()
        CBX_Entites.SelectedItem = eEntite
    End Sub

End Class
