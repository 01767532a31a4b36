' Converts the source file into the destination file through TransDB.PelvaDorTrans and reports how
' long it took. A second button runs the SQL typed in TXT_SQL against the destination, opened with
' the Jet OLE DB provider, and first creates an empty Jet database if that file is missing.
Imports System.Data.OleDb
Public Class FrmPocketTrans
    Private Sub FrmPocketTrans_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TXT_Source.Text = My.Application.Info.DirectoryPath + "\test.mdb"
        TXT_Destination.Text = My.Application.Info.DirectoryPath + "\test.db"
    End Sub

    Private Sub PCB_Transformer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Transformer.Click
        Dim DateDebut As Date
        DateDebut = Now()

        Dim CaraTrans As New TransDB.PelvaDorTrans(TXT_Source.Text, TXT_Destination.Text)
        ' Transforme runs on its own thread, but Join blocks the form until it ends, so the
        ' elapsed seconds shown cover the whole conversion.
        Dim ThreadTrans As New System.Threading.Thread(AddressOf CaraTrans.Transforme)
        ThreadTrans.Start()
        ThreadTrans.Join()

        MsgBox("temps :" + (Now() - DateDebut).TotalSeconds.ToString)

    End Sub

    Private Sub PCB_ExecuterSQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_ExecuterSQL.Click
        Dim CaraTrans As New TransDB.PelvaDorTrans(TXT_Source.Text, TXT_Destination.Text)
        ' ADOX creates the database file only when it is absent, so that the Open below finds a
        ' file.
        If (System.IO.File.Exists(TXT_Destination.Text) = False) Then
            Dim cat As New ADOX.Catalog()
            cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & TXT_Destination.Text)
            cat = Nothing
        End If
        Dim dbJet As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & TXT_Destination.Text)
        dbJet.Open()
        Dim cmdJet As OleDbCommand = dbJet.CreateCommand

        cmdJet.CommandText = TXT_SQL.Text
        ' An error from the statement is shown in a message box instead of propagating.
        Try
            cmdJet.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


End Class
