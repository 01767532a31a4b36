''' <summary>
''' Lancement d'un programme externe avec attente limitée de sa fin.
''' </summary>
Public Class ProcessThreading
    Private exeName As String
    Private exeArgs As String
    Private _pid As Integer

    Public Sub New(ByVal exe As String, ByVal args As String)
        exeName = exe
        exeArgs = args
        _pid = 0
    End Sub

    'identifiant du processus lancé (0 avant le lancement)
    Public ReadOnly Property pid() As Integer
        Get
            Return _pid
        End Get
    End Property

    'lance le programme et attend sa fin au plus ms millisecondes
    'retourne Vrai si le programme s'est terminé dans le délai, Faux s'il n'a pu être lancé ou tourne encore
    Public Function launch(ByVal ms As Integer) As Boolean
        Try
            Dim proc As New Process
            proc.StartInfo.UseShellExecute = False
            proc.StartInfo.FileName = exeName
            proc.StartInfo.Arguments = exeArgs
            proc.Start()
            _pid = proc.Id
            Return proc.WaitForExit(ms)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
