''' <summary>
''' Superviseur : état de la connexion du terminal (CONNEXION dans logs.db), réglages du
''' superviseur lus dans PocketTelvitia.ini et actions du journal pas encore transmises (LOGS).
''' </summary>
Public Class FrmSuperviseur
    Inherits System.Windows.Forms.Form

    Public Const cModeSuperviseur As Integer = 1
    ''' <summary>
    ''' The caller sets this before showing the form. Only cModeSuperviseur lists the pending log
    ''' actions; any other value shows the standard view.
    ''' </summary>
    Public mode As Integer = 0
    Public WithEvents LBL_Infos As Label
    Public WithEvents LBX_Logs As ListBox
    Public WithEvents PCB_OK As Button

    Public Sub New()
        Me.Text = "Superviseur"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 294)
        LBL_Infos = New Label : LBL_Infos.SetBounds(8, 8, 224, 80)
        LBX_Logs = New ListBox : LBX_Logs.SetBounds(8, 92, 224, 150)
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(80, 250, 80, 34) : PCB_OK.DialogResult = DialogResult.OK
        Me.Controls.AddRange(New Control() {LBL_Infos, LBX_Logs, PCB_OK})
    End Sub

    Private Sub FrmSuperviseur_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim etat As String = "inconnu"
        Dim log As New VBNorvato.DbLog(gPPCTelvitia.dbLogFileName)
        ' If the log database does not open, the state stays "inconnu" and the list stays empty.
        If log.dblog_Open Then
            Dim r As System.Data.SQLite.SQLiteDataReader = log.dblog_SysReadLastAction("CONNEXION")
            If Not r Is Nothing Then
                ' OrElse stops CStr from running on DBNull. A NULL or "0" VALUEUR on the last
                ' CONNEXION action means disconnected; any other value, such as "1", means
                ' connected.
                If r.Read() Then etat = IIf(IsDBNull(r.Item("VALEUR")) OrElse CStr(r.Item("VALEUR")) = "0", "déconnecté", "connecté")
                r.Close()
            End If
            'en mode superviseur, les actions en attente d'envoi
            If mode = cModeSuperviseur Then
                r = log.dblog_read()
                If Not r Is Nothing Then
                    While r.Read()
                        ' Each pending action appears as one line: date, action, database name and
                        ' code, separated by spaces.
                        LBX_Logs.Items.Add(CStr(r.Item("DATEEVENT")) & " " & CStr(r.Item("ACTION")) & " " & CStr(r.Item("DBNAME")) & " " & CStr(r.Item("CODE")))
                    End While
                    r.Close()
                End If
            End If
            log.dblog_Close()
        End If
        LBL_Infos.Text = "Mode : " & IIf(mode = cModeSuperviseur, "superviseur", "standard") & vbCrLf & "Actif : " & gPPCTelvitia.superviseurActif & vbCrLf & "Url : " & gPPCTelvitia.superviseurUrl & vbCrLf & "Terminal : " & etat
    End Sub

End Class
