Imports System.IO

Public Class CaraStream

    ''' <summary>
    ''' Copies the stream into a ".tmp" file next to filename, then moves it onto filename. It
    ''' returns False if s is Nothing, if the file exists and ecrase is False, or if any step
    ''' throws. The two early returns happen before Try and leave s open; every later path closes s
    ''' in Finally.
    ''' </summary>
    Shared Function savefile(ByVal s As Stream, ByVal filename As String, Optional ByVal ecrase As Boolean = True) As Boolean
        Dim bytesRead As Integer
        Dim bytesToRead As Integer = 1024 'you can adjust this to any reasonable value
        Dim buffer(1023) As Byte
        Dim fs As FileStream
        Dim bytesTotal As Integer = 0
        fs = Nothing

        If (s Is Nothing) Then Return False
        If System.IO.File.Exists(filename) And ecrase = False Then
            Return False
        End If

        Try
            ' The folder is created only when filename has a directory part; a bare name is
            ' written to the current directory.
            If Path.GetDirectoryName(filename) <> "" AndAlso (System.IO.Directory.Exists(Path.GetDirectoryName(filename)) = False) Then
                System.IO.Directory.CreateDirectory(Path.GetDirectoryName(filename))
            End If
            ' written beside the file first, so an existing one is replaced only once the copy is whole
            fs = System.IO.File.Create(filename & ".tmp")
            '2.0 function read on stream
            bytesRead = s.Read(buffer, 0, bytesToRead)

            ' Read returns 0 only at end of stream, so the loop copies everything in 1024-byte
            ' chunks.
            While (bytesRead > 0)
                fs.Write(buffer, 0, bytesRead)
                bytesRead = s.Read(buffer, 0, bytesToRead)
            End While
            fs.Close()
            ' File.Move fails when the target exists, so any old file is deleted first.
            If System.IO.File.Exists(filename) Then System.IO.File.Delete(filename)
            System.IO.File.Move(filename & ".tmp", filename)

        Catch ex As Exception
            Return False
        Finally
            If (Not fs Is Nothing) Then
                fs.Close()
            End If
            s.Close()
            fs = Nothing
            s = Nothing
        End Try

        Return True
    End Function

End Class
