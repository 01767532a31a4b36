Module ModTransDB
    Sub main()
        ' Exactly two arguments, source then target, run the conversion without a window; any
        ' other count opens the form.
        If My.Application.CommandLineArgs.Count = 2 Then
            Dim ArgMDB As String = My.Application.CommandLineArgs.Item(0)
            Dim ArgDB As String = My.Application.CommandLineArgs.Item(1)
            Dim CaraTrans As New TransDB.PelvaDorTrans(ArgMDB, ArgDB)
            Dim byThreadTrans As New System.Threading.ThreadStart(AddressOf CaraTrans.Transforme)
            Dim ThreadTrans As New System.Threading.Thread(byThreadTrans)
            ThreadTrans.Start()
            ThreadTrans.Join()
        Else
            Dim frm As New Form1
            frm.ShowDialog()
        End If
    End Sub
End Module
