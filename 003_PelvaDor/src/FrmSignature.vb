''' <summary>
''' Signature : tracé au stylet dans PNL_Signature.
''' </summary>
Public Class FrmSignature
    Inherits System.Windows.Forms.Form

    Public WithEvents PNL_Signature As Panel
    Public WithEvents PCB_OK As Button
    Public Signature As New Bitmap(232, 200)
    Private dernierPoint As Point = Point.Empty

    Public Sub New()
        Me.Text = "Signature"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 260)
        PNL_Signature = New Panel : PNL_Signature.BackColor = Color.White : PNL_Signature.SetBounds(4, 4, 232, 200)
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(80, 214, 80, 34) : PCB_OK.DialogResult = DialogResult.OK
        Me.Controls.AddRange(New Control() {PNL_Signature, PCB_OK})
    End Sub

    Private Sub PNL_Signature_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PNL_Signature.MouseMove
        If e.Button <> MouseButtons.Left Then dernierPoint = Point.Empty : Exit Sub
        If Not dernierPoint.IsEmpty Then
            Using g As Graphics = Graphics.FromImage(Signature)
                g.DrawLine(Pens.Black, dernierPoint, e.Location)
            End Using
            PNL_Signature.Invalidate()
        End If
        dernierPoint = e.Location
    End Sub

    Private Sub PNL_Signature_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles PNL_Signature.Paint
        e.Graphics.DrawImage(Signature, 0, 0)
    End Sub

End Class
