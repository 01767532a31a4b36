''' <summary>
''' Progress dialog: callers size the bar with InitProgressBar, advance it with SetProgressBarValue,
''' and read Annulation, which the cancel handler sets and the constructor resets.
''' </summary>
Public Class FrmPatience

    Public Annulation As Boolean

    Private Sub PCB_Annuler_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Annulation = True
    End Sub


    Public Sub InitProgressBar(ByVal maxValue As Integer)
        Me.PGB_Synchro.Minimum = 0
        ' With zero or negative work, the bar is shown full, as 1 of 1.
        If maxValue > 0 Then
            Me.PGB_Synchro.Maximum = maxValue
            Me.PGB_Synchro.Value = 0
        Else
            Me.PGB_Synchro.Value = 1
            Me.PGB_Synchro.Maximum = 1
        End If
    End Sub

    Public Sub SetProgressBarValue(ByVal v As Integer)
        ' Values at or above Maximum are clamped, so v = 12 with Maximum 10 shows 10.
        If Me.PGB_Synchro.Maximum > v Then
            Me.PGB_Synchro.Value = v
        Else
            Me.PGB_Synchro.Value = Me.PGB_Synchro.Maximum
        End If
    End Sub

    Public Sub New()
        InitializeComponent()
        Annulation = False
    End Sub

End Class
