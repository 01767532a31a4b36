Imports RFIDControl

' Le contrôle RFID est un simulateur sans lecteur, posé sur une fenêtre affichée (xvfb-run).
Public Class RFIDControlTests

    ''' <summary>
    ''' The WinForms timers tick only while this loop calls DoEvents. The helper gives up silently
    ''' after 10 s and leaves the check to the caller's asserts.
    ''' </summary>
    Private Shared Sub Attendre(ByVal fini As Func(Of Boolean))
        Dim t As Date = Now.AddSeconds(10)
        Do Until fini() OrElse Now > t
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    <Fact>
    Public Sub ContinuousReadAndWriteEndWithTheirEventAfterTheTries()
        Dim r As New CtrlBelrorelRFID()
        Using f As New Form()
            f.Controls.Add(r)
            f.Show()
            ' The short interval makes the repeated tries end quickly.
            r.timerReadContinue.Interval = 5
            Dim lu() As Byte = Nothing, ecrit As Integer = -1
            AddHandler r.onBelrorelTransponderRead, Sub(s() As Byte, d() As Byte) lu = d
            AddHandler r.onBelrorelTransponderWritten, Sub(n As Integer) ecrit = n
            r.actionReadDataContinue(0, 16)
            r.actionReadDataContinue(4, 8)
            Assert.False(r.actionWriteDataContinue("ABCD"))
            Attendre(Function() lu IsNot Nothing)
            ' New Byte(8) {} is nine zero bytes, since VB array bounds are upper indexes. This
            ' read is the one from the second call, reporting 4 characters.
            Assert.Equal(New Byte(8) {}, lu)
            Assert.True(r.isDataNull)
            Assert.Equal(4, r.readNbCaracteres)
            Assert.True(r.actionWriteDataContinue("ABCD", 0, 4))
            Assert.Equal("ABCD", r.writeTxtData)
            Attendre(Function() ecrit >= 0)
            Assert.Equal(0, ecrit)
            ' After the tries, the written event reports 0, the pending text is cleared and the
            ' read timer is stopped.
            Assert.Equal("", r.writeTxtData)
            Assert.False(r.timerReadContinue.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ConvertsTagDataBetweenHexAndText()
        Dim r As New CtrlBelrorelRFID()
        Dim lu() As Byte = Nothing
        AddHandler r.onBelrorelTransponderRead, Sub(s() As Byte, d() As Byte) lu = d
        ' Without a reader, raiseReadEvent delivers the bytes of "TEST", which are 54 45 53 54 in
        ' hex.
        r.raiseReadEvent()
        Assert.Equal("TEST", r.ConvertDataToAscii(lu))
        Assert.Equal("54455354", r.BytesToHexa(lu))
        Assert.Equal("54455354", r.Data_Asc_Hex("TEST"))
        Assert.Equal("TEST", r.Data_Hex_Asc("54455354"))
        Assert.False(r.isDataNull)
        ' Text that is not valid hex gives "".
        Assert.Equal("", r.Data_Hex_Asc("54ZZ"))
        ' Byte 9 (tab) is shown as a space.
        Assert.Equal("A B", r.ConvertDataToAscii(New Byte() {65, 9, 66}))
        r.ConvertDataToAscii()
        ' Without an argument, txtData becomes eight spaces, and the data then counts as null.
        Assert.Equal(New String(" "c, 8), r.txtData)
        Assert.True(r.isDataNull)
    End Sub

End Class
