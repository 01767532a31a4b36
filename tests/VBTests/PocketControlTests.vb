Imports PocketControl

Public Class PocketControlTests

    <Fact>
    Public Sub PictureComboBoxTakesTwoImages()
        Dim cb As New CTRLPictureComboBox()
        Assert.True(cb.Add(New Bitmap(8, 8), "A"))
        Assert.True(cb.Add(New Bitmap(8, 8), "B"))
        Assert.Equal(2, cb.GetNBElement())
    End Sub

End Class
