''' <summary>
''' Runs the transformation on a worker thread when given exactly two command-line arguments;
''' otherwise it opens the form modally.
''' </summary>
Module ModTransDB
    Sub main()
        If My.Application.CommandLineArgs.Count = 2 Then
            Dim CaraTrans As New TransDB.PelvaDorTrans(My.Application.CommandLineArgs.Item(0), My.Application.CommandLineArgs.Item(1))
            Dim ThreadTrans As New System.Threading.Thread(AddressOf CaraTrans.Transforme)
            ThreadTrans.Start()
            ' Join makes Main wait here until Transforme finishes.
            ThreadTrans.Join()
        Else
            Dim frm As New FrmPocketTrans
            frm.ShowDialog()
        End If
    End Sub
End Module
