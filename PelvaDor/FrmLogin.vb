Imports VBNorvato
Imports System.Data.SQLite

''' <summary>
''' Identification de l'utilisateur contre la table USERS (NOM, PWD, DROITS) de la base courante.
''' </summary>
Public Class FrmLogin
    Inherits System.Windows.Forms.Form

    Public WithEvents TXT_Login As TextBox
    Public WithEvents TXT_PWD As TextBox
    Public WithEvents PCB_OK As Button
    Public WithEvents PCB_Annuler As Button
    'droits de l'utilisateur reconnu
    Public DROIT As String = ""
    'True : seul le mot de passe est demandé pour l'utilisateur donné
    Public MotPasse As Boolean = False

    ''' <summary>
    ''' login pre-fills the login box; annulable False hides Annuler, and with no control box and no
    ''' CancelButton, OK after a successful login is then the only button that closes the form.
    ''' </summary>
    Public Sub New(ByVal login As String, ByVal annulable As Boolean)
        Me.Text = "Identification"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 150)
        Dim lblLogin As New Label, lblPWD As New Label
        lblLogin.Text = "Login :" : lblLogin.SetBounds(8, 14, 80, 20)
        lblPWD.Text = "Mot de passe :" : lblPWD.SetBounds(8, 50, 90, 20)
        TXT_Login = New TextBox : TXT_Login.SetBounds(100, 12, 130, 22) : TXT_Login.Text = login
        TXT_PWD = New TextBox : TXT_PWD.SetBounds(100, 48, 130, 22) : TXT_PWD.PasswordChar = "*"c
        PCB_OK = New Button : PCB_OK.Text = "OK" : PCB_OK.SetBounds(30, 100, 80, 30)
        PCB_Annuler = New Button : PCB_Annuler.Text = "Annuler" : PCB_Annuler.SetBounds(130, 100, 80, 30)
        PCB_Annuler.Visible = annulable
        Me.Controls.AddRange(New Control() {lblLogin, lblPWD, TXT_Login, TXT_PWD, PCB_OK, PCB_Annuler})
        Me.AcceptButton = PCB_OK
    End Sub

    Private Sub FrmLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' MotPasse is read at Load, so it must be set before showing; when it is True, the given
        ' login cannot be changed.
        TXT_Login.Enabled = Not MotPasse
    End Sub

    ''' <summary>
    ''' True si le login et le mot de passe sont dans USERS ; DROIT reçoit alors ses droits.
    ''' </summary>
    Public Function TestLogin(ByVal login As String, ByVal pwd As String) As Boolean
        Dim ok As Boolean = False
        ' Each call opens its own connection on the current base. A failed open returns False with
        ' no message, so the user sees the same "Login incorrect" as for bad credentials.
        Dim db As New SQLiteDBTools(gPPCTelvitia.dbName)
        If Not db.OpenConnexion() Then Return False
        Try
            ' The query is parameterised, and IFNULL makes a NULL PWD match an empty entry, e.g. a
            ' user with no stored password logs in with an empty field.
            Dim cmd As SQLiteCommand = db.GetCommandSQL("SELECT [DROITS] FROM [USERS] WHERE [NOM]=$NOM AND IFNULL([PWD],'')=$PWD")
            cmd.Parameters.AddWithValue("$NOM", login)
            ' A Nothing password is sent as "" so it can match the IFNULL side.
            cmd.Parameters.AddWithValue("$PWD", If(pwd, ""))
            Dim dr As SQLiteDataReader = cmd.ExecuteReader()
            ' Only the first matching row is read; DROIT is left unchanged when nothing matches.
            If dr.Read Then
                DROIT = CStr(db.PasNull(dr.Item(0)))
                ok = True
            End If
            dr.Close()
        Catch ex As Exception
            ' Any error during the query counts as a failed login rather than being reported.
            ok = False
        End Try
        ' Reached after success, mismatch and caught errors alike, so the connection is always
        ' closed before returning.
        db.CloseConnexion()
        Return ok
    End Function

    Private Sub PCB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_OK.Click
        If TestLogin(TXT_Login.Text, TXT_PWD.Text) Then
            Me.DialogResult = DialogResult.OK
        Else
            MsgBox("Login incorrect")
            ' Only the password is cleared on failure; the login stays for the next attempt.
            TXT_PWD.Text = ""
        End If
    End Sub

    Private Sub PCB_Annuler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Annuler.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
