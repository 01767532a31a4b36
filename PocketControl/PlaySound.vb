Imports System
Imports System.Runtime.InteropServices
Imports System.IO

''' <summary>
''' Plays a wave sound through the Windows CE PlaySound function, either from a file name or from
''' bytes held in memory.
''' </summary>
Public Class PlaySound

    <DllImport("CoreDll.dll", EntryPoint:="PlaySound", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)> _
    Public Shared Function WCE_PlaySound(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef szSound As String, ByVal hMod As IntPtr, ByVal flags As Integer) As Integer
    End Function

    <DllImport("CoreDll.dll", EntryPoint:="PlaySound", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)> _
    Public Shared Function WCE_PlaySoundBytes(ByVal szSound() As Byte, ByVal hMod As IntPtr, ByVal flags As Integer) As Integer
    End Function

    Private m_soundBytes As Byte()
    Private m_fileName As String
    Private m_nosound As Boolean
    Private m_pinned As GCHandle

    Private Enum Flags
        SND_SYNC = &H0       ' play synchronously (default) 
        SND_ASYNC = &H1      ' play asynchronously 
        SND_NODEFAULT = &H2  ' silence (!default) if sound not found 
        SND_MEMORY = &H4     ' pszSound points to a memory file
        SND_LOOP = &H8       ' loop the sound until next sndPlaySound 
        SND_NOSTOP = &H10    ' don't stop any currently playing sound 
        SND_NOWAIT = &H2000  ' don't wait if the driver is busy 
        SND_ALIAS = &H10000  ' name is a registry alias 
        SND_ALIAS_ID = &H110000  ' alias is a predefined ID
        SND_FILENAME = &H20000  ' name is file name 
        SND_RESOURCE = &H40004  ' name is resource name or atom 
    End Enum

    ''' <summary>
    ''' A missing file makes Play do nothing instead of failing.
    ''' </summary>
    Public Sub New(ByVal fileName As String)
        m_fileName = fileName
        If Not File.Exists(m_fileName) Then
            m_nosound = True
        Else
            m_nosound = False
        End If
    End Sub

    ''' <summary>
    ''' Reads from the stream's current position; the stream is left open.
    ''' </summary>
    Public Sub New(ByVal stream As Stream)
        m_nosound = False
        ReDim m_soundBytes(stream.Length)
        stream.Read(m_soundBytes, 0, stream.Length)
    End Sub

    Public Sub New(ByVal stream() As Byte)
        m_nosound = False
        ' A copy is kept, so later changes to the caller's array do not alter the sound.
        m_soundBytes = DirectCast(stream.Clone(), Byte())
    End Sub

    Public Sub Play()
        If m_nosound = True Then
            Exit Sub
        End If
        If Not (m_fileName Is Nothing) Then
            ' Asynchronous, so Play returns while the sound is still playing.
            WCE_PlaySound(m_fileName, Nothing, Flags.SND_FILENAME Or Flags.SND_ASYNC)
        Else
            ' SND_MEMORY makes PlaySound treat the array contents as the sound data instead of a
            ' name. The asynchronous sound reads the array after the call returns, so it stays
            ' pinned from the first Play on.
            If Not m_pinned.IsAllocated Then m_pinned = GCHandle.Alloc(m_soundBytes, GCHandleType.Pinned)
            WCE_PlaySoundBytes(m_soundBytes, Nothing, Flags.SND_ASYNC Or Flags.SND_MEMORY)
        End If
    End Sub

End Class
