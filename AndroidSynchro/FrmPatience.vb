Public Class FrmPatience

    '<summary>Propriété Annulation</summary>
    Public Annulation As Boolean

    '<summary> Click du bouton ANNULER </summary>
    Private Sub PCB_Annuler_Click(sender As Object, e As EventArgs)
        Annulation = True
    End Sub

    '<summary> Initialisation de la barre de progression </summary>
    Public Sub InitProgressBar(maxValue As Integer)
        PGB_Synchro.Minimum = 0
        ' A count of zero or less gives a full 1-of-1 bar, so progress shows before the total is
        ' known.
        If maxValue > 0 Then
            PGB_Synchro.Maximum = maxValue
            PGB_Synchro.Value = 0
        Else
            'pour afficher une progression avant d'avoir l'info
            PGB_Synchro.Value = 1
            PGB_Synchro.Maximum = 1
        End If
    End Sub

    '<summary> Met à jour la valeur de la barre de progression </summary>
    Public Sub SetProgressBarValue(v As Integer)
        ' Values at or above Maximum are clamped, e.g. Maximum 10 and v 15 gives 10.
        If (PGB_Synchro.Maximum > v) Then
            PGB_Synchro.Value = v
        Else
            PGB_Synchro.Value = PGB_Synchro.Maximum
        End If
    End Sub

    '<summary> Affiche le message en  cours et met l'histo </summary>
    Public Sub setMsg(msg As String)
        ' The outgoing message goes to the top of the history, stamped with the time it is
        ' replaced.
        txtHisto.Text = Now.ToString("dd/MM/yyyy HH:mm:ss") & " - " & LblMessage.Text & vbCrLf & txtHisto.Text
        LblMessage.Text = msg
    End Sub

    '<summary> Amène la barre de progression à sa valeur maximale </summary>
    Public Sub closeMe()
        Me.SetProgressBarValue(PGB_Synchro.Maximum)
    End Sub

    '<summary>Constructeur du formulaire</summary>
    Public Sub New()
        InitializeComponent()

        Annulation = False
        txtHisto.Text = ""

    End Sub
End Class
