Imports SymbolControl

Public Class SymbolControlTests

    ' lecteur de codes-barres sans appareil : il s'ouvre, lit et se ferme sans erreur
    <Fact>
    Public Sub ScannerOpensReadsAndCloses()
        Dim b As New BarcodScanner()
        Assert.True(b.InitRead())
        b.Activation()
        b.EventText = "lecture"
        b.getStatus()
        Assert.Equal("", b.EventText)
        Assert.True(b.ReadData())
        b.Desactivation()
        b.TermReader()
    End Sub

End Class
