Imports System.Runtime.InteropServices
Imports PocketControl

' Runs on the CoreDll stand-in libCoreDll.so (stubs/CoreDll), which reports on stderr what it plays.
Public Class PlaySoundTests

    ''' <summary>
    ''' These libc entry points let Reported swap file descriptor 2 so that what the native library
    ''' prints on stderr can be captured and read back as text.
    ''' </summary>
    <DllImport("libc")> Private Shared Function dup(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function dup2(ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function open(ByVal path As String, ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function close(ByVal fd As Integer) As Integer
    End Function

    ' What the stand-in wrote to stderr (fd 2, redirected to a temp file) while the sound played.
    Private Shared Function Reported(ByVal sound As PlaySound) As String
        ' GetTempFileName creates the empty file, so open below only needs to open it for writing.
        ' The flag value 1 is the POSIX write-only mode.
        Dim tmp As String = Path.GetTempFileName()
        Dim saved As Integer = dup(2)
        Dim fd As Integer = open(tmp, 1)
        ' After dup2, fd 2 refers to the temp file, so the extra descriptor from open is closed
        ' right away.
        dup2(fd, 2) : close(fd)
        Try
            sound.Play()
        Finally
            ' Restoring stderr in Finally keeps the test runner's own stderr intact when Play
            ' throws. The file is read only after this, once nothing else writes to it.
            dup2(saved, 2) : close(saved)
        End Try
        Return File.ReadAllText(tmp)
    End Function

    <Fact>
    Public Sub PlaysAFileAndSkipsAMissingOne()
        Dim wav As String = Path.GetTempFileName()
        ' The path exists because GetTempFileName created it, so one report line with that exact
        ' path is expected.
        Assert.Equal("PlaySound: " & wav & " (flags 0x20001)" & vbLf, Reported(New PlaySound(wav)))
        ' For a path that does not exist, nothing at all is reported, so no play call reaches the
        ' library.
        Assert.Equal("", Reported(New PlaySound(wav & ".missing")))
    End Sub

    <Fact>
    Public Sub PlaysItsOwnCopyOfTheBytes()
        ' This is 12 bytes: "RIFF" (4), the four single-byte characters 4,0,0,0 (4) and "WAVE"
        ' (4).
        Dim wave As Byte() = System.Text.Encoding.ASCII.GetBytes("RIFF" & ChrW(4) & ChrW(0) & ChrW(0) & ChrW(0) & "WAVE")
        Dim sound As New PlaySound(wave)
        ' The caller's array is zeroed after construction and before Play, yet the report still
        ' shows 12 bytes from memory.
        Array.Clear(wave, 0, wave.Length)
        Assert.Equal("PlaySound: 12 bytes from memory (flags 0x5)" & vbLf, Reported(sound))
    End Sub

End Class
