' Wraps one SQLite connection, created lazily from the string built in the constructor and
' reopened on demand by every method that needs it. OpenConnexion reads ConnexionIsOpen's status
' codes to decide whether to create, reopen or reuse cnx. CloseConnexion drops the object, so the
' next open rebuilds it. Query methods share one reader field and close any open reader before
' building a new command. Most failures come back as Nothing or False, with the exception message
' kept for getLastError and DBError.
Imports System.Data.SQLite

Public Class SQLiteDBTools
    'Declarations Connexion
    Public cnx As SQLiteConnection
    Public dr As SQLiteDataReader
    Public ada As SQLiteDataAdapter
    Private connexionOpen As Boolean

    Private cnxStr As String

    ''' <summary>
    ''' Only builds the connection string; nothing is opened until the first query.
    ''' </summary>
    Public Sub New(ByVal CS As String)
        MyBase.New()

        'Chemin Connexion 
        cnxStr = "Data Source=" & CS & ";Version=3;New=True;Compress=True;UTF8Encoding=True;"

        ' Init Objet
        dr = Nothing
    End Sub

    ''' <summary>
    ''' 1 when cnx is open, 0 when it exists but is closed, -1 when it was never created or was
    ''' dropped, -2 when reading its state throws.
    ''' </summary>
    Private Function ConnexionIsOpen() As Integer

        Try
            If cnx IsNot Nothing Then
                If cnx.State = ConnectionState.Open Then
                    Return 1
                Else
                    Return 0
                End If
            Else
                Return -1
            End If
        Catch ex As Exception
            Return -2
        End Try
    End Function

    Public Function OpenConnexion() As Boolean

        Dim ret As Boolean

        Select Case ConnexionIsOpen()
            Case -1  ' cnx nothing
                Try
                    cnx = New SQLiteConnection(cnxStr)
                    cnx.Open()

                    If cnx.State <> ConnectionState.Open Then
                        ret = False
                    Else
                        Return True
                    End If
                Catch ex As Exception
                    ' The message is kept; ret stays False and is returned after the Select.
                    _lastError = ex.Message
                    ret = False
                End Try

            Case 0  ' not open
                Try
                    cnx.Open()
                    If cnx.State <> ConnectionState.Open Then
                        ret = False
                    Else
                        Return True
                    End If
                Catch ex As Exception
                    _lastError = ex.Message
                    ret = False
                End Try

            Case -2     ' erreur
                Return False

            Case 1      ' connexion open
                Return True

            Case Else
                Return False
        End Select

        Return ret
    End Function

    ''' <summary>
    ''' Every path leaves cnx as Nothing, so the next OpenConnexion creates a new connection; False
    ''' only when closing an open connection throws.
    ''' </summary>
    Public Function CloseConnexion() As Boolean
        Select Case ConnexionIsOpen()

            Case 1
                Try
                    cnx.Close()
                    cnx.Dispose()
                    cnx = Nothing
                Catch ex As Exception
                    cnx = Nothing
                    Return False
                End Try

                Return True

            Case Else
                cnx = Nothing
                Return True
        End Select
    End Function

    Public Function ExecuteSimpleSQL(ByVal SQL As String) As Object

        Dim cmd As SQLiteCommand

        If OpenConnexion() Then

            Try

                ' A reader returned by an earlier call becomes unusable once a new statement runs
                ' here.
                If Not dr Is Nothing Then
                    If Not dr.IsClosed Then dr.Close()
                End If

                cmd = New SQLiteCommand(SQL, cnx)

                'tester si la reqete voulu est un selecte
                If SQL.Trim.ToUpper.IndexOf("SELECT") <> 0 Then
                    Return cmd.ExecuteNonQuery
                Else
                    dr = cmd.ExecuteReader()
                    Return dr
                End If

            Catch ex As Exception
                _lastError = ex.Message
                Return Nothing
            End Try
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Set only in catch blocks and never cleared, so after a success it can still hold an older
    ''' message.
    ''' </summary>
    Dim _lastError As String
    Public Function getLastError() As String
        Return _lastError
    End Function

    ' dernière erreur (ouverture ou requête)
    Public ReadOnly Property DBError() As String
        Get
            Return _lastError
        End Get
    End Property

    ''' <summary>
    ''' Une chaine ExtraInfo par colonne de la table, avec les champs du schéma demandés
    ''' (ex: "COLUMN_NAME"), Nothing en cas d'échec.
    ''' </summary>
    Public Function getColumns(ByVal table As String, ByVal fields As String) As String()
        If Not OpenConnexion() Then Return Nothing
        Try
            ' Only the third restriction, the table name, is filled, so just that table's columns
            ' come back.
            Dim dt As DataTable = cnx.GetSchema("Columns", New String() {Nothing, Nothing, table, Nothing})
            Dim champs() As String = fields.Split(","c)
            Dim ret(dt.Rows.Count - 1) As String
            For i As Integer = 0 To dt.Rows.Count - 1
                Dim ei As New ExtraInfo
                For Each c As String In champs
                    ' Lookups use the trimmed field name but the key given to Value is not
                    ' trimmed: "COLUMN_NAME, DATA_TYPE" stores the second under " DATA_TYPE".
                    ei.Value(c) = dt.Rows(i)(c.Trim).ToString
                Next
                ret(i) = ei.Total
            Next
            Return ret
        Catch ex As Exception
            _lastError = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pour retirer les notions de nullité dans les datareader
    ''' </summary>
    Public Function PasNull(ByVal o As Object, Optional ByVal def As String = "") As Object
        ' A DBNull becomes def, an empty string by default; any other value, Nothing included, is
        ' returned unchanged.
        If IsDBNull(o) Then Return def
        Return o
    End Function

    Public Function TransactionBegin()
        Return True
    End Function

    Public Sub TransactionCommit()

    End Sub

    Public Sub TransactionRollBack()

    End Sub

    Public Function GetAdapter(ByVal SQL As String)
        If OpenConnexion() Then
            ' The adapter is also kept in ada, replacing any earlier one.
            ada = New SQLiteDataAdapter(SQL, cnx)

            Return ada
        Else
            Return Nothing
        End If
    End Function

    Public Function GetCommandSQL(ByVal SQL As String) As SQLiteCommand
        If OpenConnexion() Then
            Try

                ' Closes the shared reader as ExecuteSimpleSQL does; a failure returns Nothing
                ' without recording a message.
                If Not dr Is Nothing Then
                    If Not dr.IsClosed Then dr.Close()
                End If

                Return New SQLiteCommand(SQL, cnx)

            Catch ex As Exception
                Return Nothing
            End Try
        Else
            Return Nothing
        End If

    End Function

End Class
