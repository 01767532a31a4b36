Imports VBNorvato

''' <summary>
''' Statistiques de la tournée : éléments (du filtre actif s'il y en a un), vus et restant à voir.
''' </summary>
Public Class FrmStats
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Total element count, set by the caller before showing the form. The remaining count is
    ''' NBElement minus the seen count, so with NBElement 50 and 12 seen the label shows 38.
    ''' </summary>
    Public NBElement As Integer
    Public ModeFiltre As Boolean
    ''' <summary>
    ''' Appended as-is after " AND " in the count query, so it must be a complete SQL condition on
    ''' ELEMENTS. It is used only when ModeFiltre is True and the string is not empty.
    ''' </summary>
    Public actuelFiltre As String = ""
    Public WithEvents LBL_Stats As Label
    Public WithEvents PCB_OK As Button

    Public Sub New()
        Me.Text = "Stats"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 160)
        LBL_Stats = New Label : LBL_Stats.SetBounds(8, 8, 224, 100)
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(80, 116, 80, 30) : PCB_OK.DialogResult = DialogResult.OK
        Me.Controls.AddRange(New Control() {LBL_Stats, PCB_OK})
    End Sub

    Private Sub FrmStats_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim nbVus As Integer = 0
        ' Counts valid rows ('Y') whose TOUREFF contains no "B". The IS NULL branch is needed
        ' because NOT LIKE on a NULL TOUREFF gives NULL, which would drop those rows from the
        ' count.
        Dim sql As String = "SELECT COUNT([NUM]) FROM [ELEMENTS] WHERE [VALID]='Y' AND ([TOUREFF] NOT LIKE '%B%' OR [TOUREFF] IS NULL)"
        If ModeFiltre And actuelFiltre <> "" Then sql &= " AND " & actuelFiltre
        Dim db As New SQLiteDBTools(gPPCTelvitia.dbName)
        ' When the query returns no reader, nbVus stays 0, so the remaining count equals
        ' NBElement.
        If Not db.ExecuteSimpleSQL(sql) Is Nothing Then
            If db.dr.Read Then nbVus = Convert.ToInt32(db.dr.Item(0))
            db.dr.Close()
        End If
        db.CloseConnexion()
        ' The "Filtre actif" line appears whenever ModeFiltre is True, even if actuelFiltre was
        ' empty and no filter was added to the query.
        LBL_Stats.Text = IIf(ModeFiltre, "Filtre actif" & vbCrLf, "") & "Eléments : " & NBElement & vbCrLf & "Vus : " & nbVus & vbCrLf & "Restant : " & (NBElement - nbVus)
    End Sub

End Class
