' Implements a picture drop-down control with two states: collapsed, showing only the selected
' picture and the arrow at pW by pH, and expanded, showing the list view at gW by gH. Each added
' item puts a clone of its picture into both image lists at the same index, so either list can
' draw it. Clicking the picture or the arrow toggles between the states. Choosing or changing a
' selection copies that item's large image into the picture and collapses through GoBack. The
' selection can be read or set by index or by case-insensitive text.
Imports System.Drawing

Public Class CTRLPictureComboBox

    ''' <summary>
    ''' pW and pH hold the collapsed size. The constructor sets them to 38 by 38, matching the large
    ''' image size.
    ''' </summary>
    Public pW As Integer
    Public pH As Integer
    ''' <summary>
    ''' gW and gH hold the expanded size, taken from the size the control has when it is
    ''' constructed.
    ''' </summary>
    Public gW As Integer
    Public gH As Integer

    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        LVW_Element.Visible = False
        LVW_Element.SmallImageList = New ImageList
        LVW_Element.SmallImageList.ImageSize = New System.Drawing.Size(32, 32)
        LVW_Element.LargeImageList = New ImageList
        LVW_Element.LargeImageList.ImageSize = New System.Drawing.Size(38, 38)
        LVW_Element.Font = New Font("Arial", 14, Drawing.FontStyle.Bold)
        Pic_Fleche.Image = My.Resources.IndiceBas
        Pic_Fleche.Visible = False
        pW = 38
        pH = 38
        ' The size is read before MiniSize runs, so the designer size survives as the expanded
        ' size. Reversing the order would make both sizes 38 by 38.
        gW = Me.Size.Width
        gH = Me.Size.Height
        MiniSize()
    End Sub

    Public Sub MiniSize()
        Me.Size = New Size(pW, pH)
    End Sub

    Public Sub MaxiSize()
        Me.Size = New Size(gW, gH)
    End Sub

    Public Sub InitSize()
        Me.Size = New Size(pW, pH)
    End Sub

    Public Function Add(ByRef ePIC As Image, ByVal eNom As String) As Boolean
        Try
            ' The image goes into both lists in one call, so both lists keep the same count. An
            ' item's ImageIndex therefore finds its picture in either list.
            LVW_Element.SmallImageList.Images.Add(CType(ePIC.Clone, Image))
            LVW_Element.LargeImageList.Images.Add(CType(ePIC.Clone, Image))
            ' The new image's index is the last slot. For example, after two adds the third image
            ' gets index 2.
            Dim pos As Integer = LVW_Element.SmallImageList.Images.Count - 1
            Dim NewItem As New ListViewItem(eNom)
            NewItem.ImageIndex = pos
            LVW_Element.Items.Add(NewItem)
            ' The arrow appears only once at least two items exist.
            If LVW_Element.Items.Count > 1 Then Pic_Fleche.Visible = True
            Return True
        Catch ex As Exception
            ' Any exception, such as a Nothing image, is turned into a False result instead of
            ' being raised.
            Return False
        End Try
    End Function

    Public Function Add(ByRef eICON As Icon, ByVal eNom As String) As Boolean
        Try
            LVW_Element.SmallImageList.Images.Add(CType(eICON.Clone, Icon))
            LVW_Element.LargeImageList.Images.Add(CType(eICON.Clone, Icon))
            Dim pos As Integer = LVW_Element.SmallImageList.Images.Count - 1
            Dim NewItem As New ListViewItem(eNom)
            NewItem.ImageIndex = pos
            LVW_Element.Items.Add(NewItem)
            If LVW_Element.Items.Count > 1 Then Pic_Fleche.Visible = True
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function InsertAt(ByVal i As Integer, ByRef eICON As Icon, ByVal eNom As String) As Boolean
        Try
            LVW_Element.SmallImageList.Images.Add(CType(eICON.Clone, Icon))
            LVW_Element.LargeImageList.Images.Add(CType(eICON.Clone, Icon))
            Dim pos As Integer = LVW_Element.SmallImageList.Images.Count - 1
            Dim NewItem As New ListViewItem(eNom)
            NewItem.ImageIndex = pos
            ' For example, with 3 items, an index of 5 appends, -2 inserts at 0, and 1 inserts at
            ' position 1. The image is still appended to the end of the lists, so ImageIndex can
            ' differ from the item's position.
            If i > LVW_Element.Items.Count - 1 Then LVW_Element.Items.Add(NewItem) Else If i < 0 Then LVW_Element.Items.Insert(0, NewItem) Else LVW_Element.Items.Insert(i, NewItem)
            If LVW_Element.Items.Count > 1 Then Pic_Fleche.Visible = True
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function InsertAt(ByVal i As Integer, ByRef ePIC As Image, ByVal eNom As String) As Boolean
        Try
            LVW_Element.SmallImageList.Images.Add(CType(ePIC.Clone, Image))
            LVW_Element.LargeImageList.Images.Add(CType(ePIC.Clone, Image))
            Dim pos As Integer = LVW_Element.SmallImageList.Images.Count - 1
            Dim NewItem As New ListViewItem(eNom)
            NewItem.ImageIndex = pos
            If i > LVW_Element.Items.Count - 1 Then LVW_Element.Items.Add(NewItem) Else If i < 0 Then LVW_Element.Items.Insert(0, NewItem) Else LVW_Element.Items.Insert(i, NewItem)
            If LVW_Element.Items.Count > 1 Then Pic_Fleche.Visible = True
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub PIC_Selected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PIC_Selected.Click
        ' Both the picture and the arrow toggle the same way: an open list collapses and a closed
        ' list expands.
        If LVW_Element.Visible = True Then
            GoBack()
        Else
            PIC_Selected.Focus()
            LVW_Element.Visible = True
            ' BringToFront lets the expanded list draw over neighbouring controls. GoBack reverses
            ' this with SendToBack.
            Me.BringToFront()
            Pic_Fleche.Image = My.Resources.IndiceHaut
            MaxiSize()
        End If
    End Sub

    Private Sub LVW_Element_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles LVW_Element.ItemActivate
        GoBack()
    End Sub

    Private Sub LVW_Element_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LVW_Element.SelectedIndexChanged
        If LVW_Element.SelectedIndices.Count > 0 Then
            Dim p As Integer = LVW_Element.SelectedIndices.Item(0)
            ' The large image is found through the item's ImageIndex rather than its position,
            ' because InsertAt can make the two differ.
            PIC_Selected.Image = LVW_Element.LargeImageList.Images(LVW_Element.Items(p).ImageIndex)
        End If
        ' This runs on every selection change, including the deselection done by the SelectedIndex
        ' and SelectedValue setters, so those setters also collapse the control.
        GoBack()
    End Sub

    Public Property SelectedIndex() As Integer
        Get
            Dim i As Integer
            If LVW_Element.SelectedIndices.Count > 0 Then
                i = LVW_Element.SelectedIndices.Item(0)
            Else
                i = -1
            End If
            Return i
        End Get
        Set(ByVal value As Integer)
            Dim j As Integer
            For j = 0 To LVW_Element.Items.Count - 1
                LVW_Element.Items(j).Selected = False
            Next
            ' A value outside 0 to Count minus 1 leaves nothing selected. For example, -1 clears
            ' the selection.
            If value > -1 And value < LVW_Element.Items.Count Then LVW_Element.Items(value).Selected = True
        End Set
    End Property

    Public Property SelectedValue() As String
        Get
            Dim i As Integer = SelectedIndex
            If i > -1 Then
                Return LVW_Element.Items(i).Text
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            Dim j As Integer
            For j = 0 To LVW_Element.Items.Count - 1
                LVW_Element.Items(j).Selected = False
                ' Matching ignores case. Every item whose text matches is marked selected, and
                ' SelectedIndex then reports the first selected index.
                If LVW_Element.Items(j).Text.ToLower.CompareTo(value.ToLower) = 0 Then
                    LVW_Element.Items(j).Selected = True
                End If
            Next
        End Set
    End Property

    Public Sub Clear()
        LVW_Element.Items.Clear()
        ' Clearing the images together with the items makes the next added image start again at
        ' index 0.
        LVW_Element.SmallImageList.Images.Clear()
        LVW_Element.LargeImageList.Images.Clear()
        Pic_Fleche.Visible = False
    End Sub

    Private Sub GoBack()
        LVW_Element.Visible = False
        ' The control is sent behind its neighbours so that the collapsed control no longer covers
        ' them.
        Me.SendToBack()
        Pic_Fleche.Image = My.Resources.IndiceBas
        MiniSize()
    End Sub

    Private Sub Pic_Fleche_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Pic_Fleche.Click
        If LVW_Element.Visible = True Then
            GoBack()
        Else
            PIC_Selected.Focus()
            LVW_Element.Visible = True
            Me.BringToFront()
            Pic_Fleche.Image = My.Resources.IndiceHaut
            MaxiSize()
        End If
    End Sub

    Public Function GetNBElement() As Integer
        Return LVW_Element.Items.Count
    End Function

    Private Sub Pic_Fleche_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Pic_Fleche.LostFocus
    End Sub

    Private Sub PIC_Selected_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles PIC_Selected.LostFocus
    End Sub
End Class
