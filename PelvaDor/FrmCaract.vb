Imports PocketControl
Imports VBNorvato

''' <summary>
''' Saisie des caractéristiques de l'élément : dix CTRLcaract, affichés par FrmMain pour celles de
''' la famille. Caracteristiques donne puis reçoit la chaine CARACT (position=valeur;...).
''' </summary>
Public Class FrmCaract
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' In/out value: the caller sets it before showing the form, and it is replaced only when every
    ''' visible characteristic passes its check in PCB_OK_Click.
    ''' </summary>
    Public Caracteristiques As String = ""
    Public WithEvents CTRLcaract1, CtrLcaract2, CtrLcaract3, CtrLcaract4, CtrLcaract5, CtrLcaract6, CtrLcaract7, CtrLcaract8, CtrLcaract9, CtrLcaract10 As CTRLcaract
    Public WithEvents LBL_Legend As Label
    Public WithEvents PNL_Caract As Panel
    Public WithEvents PCB_OK As Button
    Public WithEvents PCB_Annuler As Button

    Public Sub New()
        Me.Text = "Caractéristiques"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 294)
        PNL_Caract = New Panel : PNL_Caract.AutoScroll = True : PNL_Caract.SetBounds(0, 0, 240, 230)
        ' The controls are created from 9 down to 0 because Dock=Top stacks the last-added control
        ' highest, so ctrls(0) ends up at the top and ctrls(9) at the bottom.
        Dim ctrls(9) As CTRLcaract
        For i As Integer = 9 To 0 Step -1
            ' All ten start hidden; only the ones the caller makes visible are checked and written
            ' back on OK.
            ctrls(i) = New CTRLcaract : ctrls(i).Dock = DockStyle.Top : ctrls(i).Height = 26 : ctrls(i).Visible = False
            PNL_Caract.Controls.Add(ctrls(i))
        Next
        CTRLcaract1 = ctrls(0) : CtrLcaract2 = ctrls(1) : CtrLcaract3 = ctrls(2) : CtrLcaract4 = ctrls(3) : CtrLcaract5 = ctrls(4)
        CtrLcaract6 = ctrls(5) : CtrLcaract7 = ctrls(6) : CtrLcaract8 = ctrls(7) : CtrLcaract9 = ctrls(8) : CtrLcaract10 = ctrls(9)
        LBL_Legend = New Label : LBL_Legend.Text = "* : obligatoire" : LBL_Legend.SetBounds(4, 232, 232, 18) : LBL_Legend.Visible = False
        ' Unlike Annuler, OK has no DialogResult, so the form closes only when PCB_OK_Click sets
        ' it after all checks pass.
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(30, 254, 80, 34)
        PCB_Annuler = New Button : PCB_Annuler.Text = "Annuler" : PCB_Annuler.SetBounds(130, 254, 80, 34) : PCB_Annuler.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {PNL_Caract, LBL_Legend, PCB_OK, PCB_Annuler})
    End Sub

    ''' <summary>
    ''' Chaque caractéristique affichée écrit sa valeur à sa position dans Caracteristiques ; une
    ''' obligatoire non remplie (CTRLcaract.isOK) empêche la validation.
    ''' </summary>
    Private Sub PCB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_OK.Click
        Dim val As New ExtraInfo
        val.Separator = ";"
        ' The parser is loaded with the incoming string, so positions of hidden controls are not
        ' written by the loop below.
        val.Total = Caracteristiques
        ' The controls are checked in fixed order 1 to 10, and the first failing one shows its
        ' message and exits, leaving Caracteristiques unchanged and the form open.
        For Each c As CTRLcaract In New CTRLcaract() {CTRLcaract1, CtrLcaract2, CtrLcaract3, CtrLcaract4, CtrLcaract5, CtrLcaract6, CtrLcaract7, CtrLcaract8, CtrLcaract9, CtrLcaract10}
            If c.Visible Then
                Dim msg As String = ""
                If Not c.isOK(msg) Then
                    MsgBox(msg)
                    Exit Sub
                End If
                ' Each control writes to its own pPosition key, so two controls with the same
                ' position would overwrite each other, with the later one winning.
                val.Value(c.pPosition) = c.getValue()
            End If
        Next
        Caracteristiques = val.Total
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
