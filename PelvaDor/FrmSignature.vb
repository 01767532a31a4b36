''' <summary>
''' Signature : tracé au stylet dans PNL_Signature ; OK l'enregistre en image dans le dossier des
''' photos de la base courante (dirPhotos\<base>\), repris avec les photos à la synchronisation.
''' </summary>
Public Class FrmSignature
    Inherits System.Windows.Forms.Form

    Public WithEvents PNL_Signature As Panel
    Public WithEvents PCB_OK As Button
    ''' <summary>
    ''' The bitmap is the same size as PNL_Signature, so mouse coordinates on the panel map
    ''' one-to-one to bitmap pixels.
    ''' </summary>
    Public Signature As New Bitmap(232, 200)
    ''' <summary>
    ''' Point.Empty marks that no stroke is in progress; a point at exactly (0,0) is also empty, so
    ''' a move there starts a new stroke.
    ''' </summary>
    Private dernierPoint As Point = Point.Empty

    Public Sub New()
        Me.Text = "Signature"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 260)
        PNL_Signature = New Panel : PNL_Signature.BackColor = Color.White : PNL_Signature.SetBounds(4, 4, 232, 200)
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(80, 214, 80, 34) : PCB_OK.DialogResult = DialogResult.OK
        Me.Controls.AddRange(New Control() {PNL_Signature, PCB_OK})
        ' Clearing to white gives the saved image the same background as the panel.
        Using g As Graphics = Graphics.FromImage(Signature) : g.Clear(Color.White) : End Using
    End Sub

    Private Sub PNL_Signature_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PNL_Signature.MouseMove
        ' Any move without the left button ends the stroke, so the next press does not join the
        ' last point.
        If e.Button <> MouseButtons.Left Then dernierPoint = Point.Empty : Exit Sub
        ' The first move of a stroke only records its point; a line needs two.
        If Not dernierPoint.IsEmpty Then
            Using g As Graphics = Graphics.FromImage(Signature)
                g.DrawLine(Pens.Black, dernierPoint, e.Location)
            End Using
            ' Invalidate raises Paint, which redraws the whole bitmap on the panel.
            PNL_Signature.Invalidate()
        End If
        dernierPoint = e.Location
    End Sub

    Private Sub PCB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_OK.Click
        ' dirPhotos is concatenated without a separator, so it must end with one; a database named
        ' stock.db gives dirPhotos & "stock\".
        Dim dossier As String = gPPCTelvitia.dirPhotos & IO.Path.GetFileNameWithoutExtension(gPPCTelvitia.dbName) & "\"
        Try
            If Not IO.Directory.Exists(dossier) Then IO.Directory.CreateDirectory(dossier)
            'par un flux : le chemin du fichier passe ainsi par les entrées/sorties du framework
            Using fichier As IO.Stream = IO.File.Create(dossier & "signature_" & Now.ToString("yyyyMMddHHmmss") & ".bmp")
                Signature.Save(fichier, Imaging.ImageFormat.Bmp)
            End Using
        Catch ex As Exception
            ' A failed save only shows the message; the button's DialogResult still closes the
            ' dialog with OK.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub PNL_Signature_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles PNL_Signature.Paint
        ' The bitmap holds every stroke, so repainting it at the origin restores the full
        ' signature.
        e.Graphics.DrawImage(Signature, 0, 0)
    End Sub

End Class
