''' <summary>
''' Changement de type : CBX_Type liste les types (TYPES de la base système) de la famille.
''' </summary>
Public Class FrmTypeChange
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The FAM value used to filter the TYPES table in the system database.
    ''' </summary>
    Public eTagFamille As String = ""
    Public eCode As String = ""
    ''' <summary>
    ''' Preselects the current type. The form does not write the choice back here, so the caller
    ''' reads it from CBX_Type.
    ''' </summary>
    Public eType As String = ""
    Public WithEvents LBL_Code As Label
    Public WithEvents CBX_Type As ComboBox
    Public WithEvents PCB_OK As Button
    Public WithEvents PCB_Annuler As Button

    Public Sub New()
        Me.Text = "Type"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 140)
        LBL_Code = New Label : LBL_Code.SetBounds(8, 8, 224, 20)
        CBX_Type = New ComboBox : CBX_Type.SetBounds(8, 40, 224, 22) : CBX_Type.DropDownStyle = ComboBoxStyle.DropDownList
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(30, 90, 80, 30)
        PCB_Annuler = New Button : PCB_Annuler.Text = "Annuler" : PCB_Annuler.SetBounds(130, 90, 80, 30) : PCB_Annuler.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {LBL_Code, CBX_Type, PCB_OK, PCB_Annuler})
    End Sub

    Private Sub FrmTypeChange_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LBL_Code.Text = eCode
        Try
            ' $FAM is bound as a parameter and only non-null first-column values are returned. A
            ' query exception is caught here and leaves the list empty.
            CBX_Type.Items.AddRange(ListeValeurs(gPPCTelvitia.sysDBName, "SELECT [TYPE] FROM [TYPES] WHERE [FAM]=$FAM ORDER BY [TYPE]", "$FAM", eTagFamille))
        Catch ex As Exception
        End Try
        ' If eType is not in the list, nothing is selected, and OK stays inactive until the user
        ' picks a type.
        CBX_Type.SelectedItem = eType
    End Sub

    Private Sub PCB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_OK.Click
        ' Without a selection the form stays open, so only Cancel can close it with an empty list.
        If CBX_Type.SelectedIndex > -1 Then Me.DialogResult = DialogResult.OK
    End Sub

End Class
