Imports System.Data.OleDb
Public Class Form1
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These defaults replace the designer paths, so both files are expected beside the
        ' executable.
        TextBox1.Text = My.Application.Info.DirectoryPath + "\test.mdb"
        TextBox2.Text = My.Application.Info.DirectoryPath + "\test.db"
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim DateDebut As Date
        Dim DateFin As TimeSpan
        DateDebut = Now()

        Dim CaraTrans As New TransDB.PelvaDorTrans(TextBox1.Text, TextBox2.Text)
        Dim byThreadTrans As New System.Threading.ThreadStart(AddressOf CaraTrans.Transforme)
        Dim ThreadTrans As New System.Threading.Thread(byThreadTrans)
        ThreadTrans.Start()
        ' Join holds the caller until Transforme returns, so the time shown covers the whole
        ' conversion.
        ThreadTrans.Join()

        DateFin = Now() - DateDebut
        MsgBox("temps :" + DateFin.TotalSeconds.ToString)

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim CaraTrans As New TransDB.PelvaDorTrans(TextBox1.Text, TextBox2.Text)
        ' The Jet file is created only when absent, so an existing file keeps its data.
        If (System.IO.File.Exists(TextBox2.Text) = False) Then
            Dim cat As New ADOX.Catalog()
            cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & TextBox2.Text)
            cat = Nothing
        End If
        Dim dbJet As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & TextBox2.Text)
        dbJet.Open()
        Dim cmdJet As OleDbCommand = dbJet.CreateCommand

        ' Whatever is typed runs as one statement against the target file.
        cmdJet.CommandText = TextBox3.Text
        Try
            cmdJet.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


End Class
