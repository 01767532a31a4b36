' Wraps one ODBC connection that opens on demand: the query and command methods first call
' OpenConnexion, which reuses an open connection or opens one from the string built by the
' constructor. For SQL starting with SELECT, ExecuteSimpleSQL and ExecuteCommand return an open
' reader, also kept in dr; for other SQL they return the affected-row count. A transaction from
' TransactionBegin is attached to commands made by ExecuteSimpleSQL and CreateCommandSQL until
' commit or rollback. Parameterised calls go through CreateCommandSQL, then AddParameter, then
' ExecuteCommand, sharing the cmd field.
Imports System.Data.Odbc
Imports System.Data

Public Class DBTools

    Public cnx As OdbcConnection
    Private trx As OdbcTransaction = Nothing
    Public dr As OdbcDataReader
    Public ada As OdbcDataAdapter
    Public cmd As OdbcCommand = Nothing


    Private connexionOpen As Boolean
    Private cnxStr As String
    Public lastError As String


    ''' <summary>
    ''' CS= full connexion string / path/filename of MDB to open
    ''' </summary>
    ''' <param name="CS">Connexion string or path of DB</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal CS As String)
        dr = Nothing
        ada = Nothing
        trx = Nothing

        ' Strings with both PROVIDER and DATA SOURCE, or starting with DSN=, are used as given,
        ' ignoring case; anything else is taken as an Access file path, so "base.mdb" becomes
        ' "Driver={Microsoft Access Driver (*.mdb)};DBQ=base.mdb".
        If CS.ToUpper.IndexOf("PROVIDER") >= 0 And CS.ToUpper.IndexOf("DATA SOURCE") >= 0 Then
            cnxStr = CS
        ElseIf CS.ToUpper.IndexOf("DSN=") = 0 Then
            cnxStr = CS
        Else : cnxStr = "Driver={Microsoft Access Driver (*.mdb)};DBQ=" & CS
        End If
    End Sub

    ''' <summary>
    ''' Test the current connexion status
    ''' </summary>
    ''' <returns>
    ''' -2 error, -1 null, 0 closed, 1 openned</returns>
    ''' <remarks></remarks>
    Private Function ConnexionIsOpen() As Integer
        ' Any state other than Open, such as Broken, counts as 0, so OpenConnexion retries Open on
        ' the same object.
        Try
            If Not cnx Is Nothing Then
                If cnx.State = ConnectionState.Open Then Return 1
                Return 0
            End If
            Return -1
        Catch ex As Exception
            Return -2
        End Try
    End Function

    Public Function OpenConnexion() As Boolean

        ' A result of -1 builds and opens a new connection, 0 reopens the existing one, and 1
        ' reuses it; -2 fails without setting lastError.
        Select Case ConnexionIsOpen()
            Case -1 : Try
                    cnx = New OdbcConnection(cnxStr)
                    cnx.Open()
                    If Not cnx.State = ConnectionState.Open Then
                        lastError = "fermeture juste après ouverture!"
                        Return False
                    End If
                Catch ex As Exception
                    lastError = ex.Message
                    Return False
                End Try
                Return True
            Case 0 : Try
                    cnx.Open()
                    If Not cnx.State = ConnectionState.Open Then
                        lastError = "fermeture juste après ouverture!"
                        Return False
                    End If
                Catch ex As Exception
                    lastError = ex.Message
                    Return False
                End Try
                Return True
            Case -2
                Return False
            Case 1
                Return True
        End Select
    End Function


    ''' <summary>
    ''' Always returns True and leaves cnx Nothing, so the next OpenConnexion builds a fresh
    ''' connection.
    ''' </summary>
    Public Function CloseConnexion() As Boolean

        If ConnexionIsOpen() = 1 Then
            Try
                cnx.Close()
                cnx = Nothing
            Catch ex As Exception
                cnx = Nothing
            End Try
            Return True
        End If

        cnx = Nothing
        Return True
    End Function

    Public Function ExecuteSimpleSQL(ByVal SQL As String) As Object
        lastError = ""
        If OpenConnexion() Then
            Try
                ' ADO.NET refuses a new command while a reader is open on the connection, so the
                ' previous reader is closed first; a caller still reading dr loses it.
                If Not dr Is Nothing AndAlso Not dr.IsClosed Then dr.Close()
                ' This local shadows the cmd field, so a command prepared with CreateCommandSQL is
                ' left untouched.
                Dim cmd As OdbcCommand
                ' A command on a connection with a pending transaction must carry that
                ' transaction, or ADO.NET rejects it.
                If trx Is Nothing Then
                    cmd = New OdbcCommand(SQL, cnx)
                Else : cmd = New OdbcCommand(SQL, cnx, trx)
                End If

                ' Only text that starts with SELECT after trimming is read as rows: " select *
                ' from t" returns a reader, while "(SELECT ...)" goes to ExecuteNonQuery.
                If SQL.Trim.ToUpper.IndexOf("SELECT") <> 0 Then
                    Return cmd.ExecuteNonQuery()
                Else
                    dr = cmd.ExecuteReader
                    Return dr
                End If

            Catch ex As Exception
                lastError = SQL & vbCrLf & ex.Message
                Return Nothing
            End Try
        End If
    End Function

    Public Function TransactionBegin() As Object
        If OpenConnexion() Then
            trx = cnx.BeginTransaction()
        End If
        Return trx

    End Function

    ''' <summary>
    ''' Clears trx even when nothing is pending, so later commands run outside any transaction.
    ''' </summary>
    Public Sub TransactionCommit()
        If Not trx Is Nothing Then trx.Commit()
        trx = Nothing
    End Sub

    Public Sub TransactionRollBack()
        If Not trx Is Nothing Then trx.Rollback()
        trx = Nothing
    End Sub

    ''' <summary>
    ''' The adapter is not enlisted in trx; when the connection fails, the function ends without a
    ''' Return and gives Nothing.
    ''' </summary>
    Public Function GetAdapter(ByVal SQL As String)
        If OpenConnexion() Then
            ada = New OdbcDataAdapter(SQL, cnx)
            Return ada
        End If
    End Function

    ''' <summary>
    ''' Unlike CreateCommandSQL, the command is not stored in cmd and not given trx, so AddParameter
    ''' and ExecuteCommand do not see it.
    ''' </summary>
    Public Function GetCommandSQL(ByVal SQL As String) As OdbcCommand

        lastError = ""
        If OpenConnexion() Then
            Try
                If Not dr Is Nothing AndAlso Not dr.IsClosed Then dr.Close()
                Return New OdbcCommand(SQL, cnx)
            Catch ex As Exception
                lastError = SQL & vbCrLf & ex.Message
                Return Nothing
            End Try

        End If
    End Function


    Public Function CreateCommandSQL(ByVal SQL As String) As OdbcCommand

        lastError = ""
        cmd = Nothing
        If OpenConnexion() Then
            Try
                If Not dr Is Nothing AndAlso Not dr.IsClosed Then dr.Close()
                If trx Is Nothing Then
                    cmd = New OdbcCommand(SQL, cnx)
                Else : cmd = New OdbcCommand(SQL, cnx, trx)
                End If
                Return cmd
            Catch ex As Exception
                lastError = SQL & vbCrLf & ex.Message
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' ODBC binds parameters by their order against the ? markers in the SQL, so they must be added
    ''' in that order; returns False when no command has been created.
    ''' </summary>
    Public Function AddParameter(ByVal nom As String, ByVal dbTyp As Data.DbType, ByVal dbDirect As Data.ParameterDirection, ByVal oValue As Object) As Boolean
        If cmd Is Nothing Then Return False
        Try
            Dim p As OdbcParameter = cmd.CreateParameter
            p.ParameterName = nom
            p.DbType = dbTyp
            p.Direction = dbDirect
            p.Value = oValue
            cmd.Parameters.Add(p)
            p = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ExecuteCommand() As Object
        lastError = ""
        If OpenConnexion() Then
            Try
                If Not dr Is Nothing AndAlso Not dr.IsClosed Then dr.Close()
                If cmd Is Nothing Then Return Nothing

                ' Same SELECT rule as ExecuteSimpleSQL; cmd stays set afterwards, so it can run
                ' again with its current parameter values.
                If cmd.CommandText.Trim.ToUpper.IndexOf("SELECT") <> 0 Then
                    Return cmd.ExecuteNonQuery()
                Else
                    dr = cmd.ExecuteReader
                    Return dr
                End If

            Catch ex As Exception
                lastError = cmd.CommandText & vbCrLf & ex.Message
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Pour retirer les notions de nullité dans les datareader
    ''' </summary>
    ''' <param name="o">Objet a tester</param>
    ''' <param name="def">Valeur par defaut si null, vide par defaut </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PasNull(ByVal o As Object, Optional ByVal def As String = "") As Object
        ' Only DBNull is replaced; Nothing passes through unchanged. Since def is a String, a null
        ' numeric column yields "" unless a default such as "0" is given.
        If IsDBNull(o) Then Return def
        Return o
    End Function

End Class
