Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Data.SQLite

''' <summary>
''' Keeps event rows in a SQLite file through SQLiteDBTools. The constructor builds the file if it
''' is missing. dblog_Open must run before any write, read or delete, because _dbt is set only
''' there; dblog_Close releases it.
''' </summary>
Public Class DbLog
    Private Const cCreateTbLogs As String = "CREATE TABLE LOGS (ID INTEGER PRIMARY KEY AUTOINCREMENT, DBNAME VARCHAR(20), CODE VARCHAR(20), FAM VARCHAR(10), SITE VARCHAR(80), BATIMENT VARCHAR(80), NIVEAU VARCHAR(80), ZONE VARCHAR(80), LIEU VARCHAR(80), DATEEVENT DATETIME, ACTION VARCHAR(255), DETAILS VARCHAR(4000) ,UTILISATEUR VARCHAR(255), VALID INTEGER, VALIDDATE DATETIME, RONDE VARCHAR(255),DELAI VARCHAR(255))"
    Private Const cCreateSysLogs As String = "CREATE TABLE SYSLOGS (ID INTEGER PRIMARY KEY AUTOINCREMENT, DATEEVENT DATETIME, ACTION VARCHAR(255), VALEUR VARCHAR(255) , COMMENTAIRE VARCHAR(255))"
    Private Const cCreateTBParams As String = "CREATE TABLE PARAMS (ID INTEGER PRIMARY KEY AUTOINCREMENT, NOM VARCHAR(255), VALEUR VARCHAR(255))"
    Private Const cCreateInsertVersion As String = "INSERT INTO PARAMS (NOM,VALEUR) VALUES ('VERSION','1')"
    Private Const cCreateDeleteVersion As String = "DELETE FROM PARAMS WHERE NOM='VERSION'"
    Private Const cDbLogsVersion As String = "1"

    Private _filename As String
    Private _dbt As SQLiteDBTools
    ''' <summary>
    ''' Set True by the constructor and checked only by dblog_write.
    ''' </summary>
    Dim actif As Boolean

    Public Sub New(ByVal fileName As String)
        _filename = fileName
        dblog_create(fileName)
        actif = True
    End Sub

    ''' <summary>
    ''' The schema is built only when the file is missing; an existing file is assumed to hold the
    ''' tables and is not checked. It returns False only when a new file cannot be opened, and the
    ''' constructor ignores the result.
    ''' </summary>
    Private Function dblog_create(ByVal fn As String) As Boolean
        If File.Exists(fn) = False Then
            Dim dbt As New SQLiteDBTools(fn)
            If dbt.OpenConnexion() Then
                dbt.ExecuteSimpleSQL(DbLog.cCreateTbLogs)
                dbt.ExecuteSimpleSQL(DbLog.cCreateSysLogs)
                dbt.ExecuteSimpleSQL(DbLog.cCreateTBParams)
                dbt.ExecuteSimpleSQL(DbLog.cCreateInsertVersion)
                dbt.CloseConnexion()
                Return True
            End If
        Else
            Return True
        End If
        Return False
    End Function

    Public Function dblog_Open() As Boolean
        _dbt = New SQLiteDBTools(_filename)
        If _dbt.OpenConnexion() Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function dblog_Close() As Boolean
        If _dbt.CloseConnexion() Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fills the INSERT template by text replacement. Single quotes in each value are doubled so
    ''' the value stays inside its SQL literal, e.g. O'Neil becomes O''Neil. VALID=0 and a null
    ''' VALIDDATE mark the row as pending, which is what dblog_read selects. An argument passed as
    ''' Nothing would throw on Replace.
    ''' </summary>
    Public Function dblog_write(Optional ByVal dbname As String = "", Optional ByVal famille As String = "", Optional ByVal code As String = "", Optional ByVal locSite As String = "", Optional ByVal locBatiment As String = "", Optional ByVal locNiveau As String = "", Optional ByVal locZone As String = "", Optional ByVal locLieu As String = "", Optional ByVal action As String = "", Optional ByVal details As String = "", Optional ByVal userName As String = "", Optional ByVal ronde As String = "", Optional ByVal delai As String = "") As Boolean
        If actif = False Then Return False
        Dim Str As String = "INSERT INTO LOGS (DBNAME,CODE,FAM,SITE,BATIMENT,NIVEAU,ZONE,LIEU,DATEEVENT,ACTION,DETAILS,UTILISATEUR,VALID,VALIDDATE,RONDE,DELAI) values ('$DBNAME$','$CODE$','$FAM$','$SITE$','$BATIMENT$','$NIVEAU$','$ZONE$','$LIEU$','$DATEEVENT$','$ACTION$','$DETAILS$','$UTILISATEUR$',0,null,'$RONDE$','$DELAI$')"
        Dim ladate As Date = Now
        Str = Str.Replace("$DBNAME$", dbname.Replace("'", "''"))
        Str = Str.Replace("$CODE$", code.Replace("'", "''"))
        Str = Str.Replace("$FAM$", famille.Replace("'", "''"))
        Str = Str.Replace("$SITE$", locSite.Replace("'", "''"))
        Str = Str.Replace("$BATIMENT$", locBatiment.Replace("'", "''"))
        Str = Str.Replace("$NIVEAU$", locNiveau.Replace("'", "''"))
        Str = Str.Replace("$ZONE$", locZone.Replace("'", "''"))
        Str = Str.Replace("$LIEU$", locLieu.Replace("'", "''"))
        Str = Str.Replace("$ACTION$", action.Replace("'", "''"))
        Str = Str.Replace("$DETAILS$", details.Replace("'", "''"))
        ' This fixed-width format makes text comparison follow time order, which dblog_read and
        ' the purge rely on.
        Str = Str.Replace("$DATEEVENT$", ladate.ToString("yyyy-MM-dd HH:mm:ss"))
        Str = Str.Replace("$UTILISATEUR$", userName.Replace("'", "''"))
        Str = Str.Replace("$RONDE$", ronde.Replace("'", "''"))
        Str = Str.Replace("$DELAI$", delai.Replace("'", "''"))
        ' Success means the value returned by ExecuteSimpleSQL converts to a number above zero.
        If CLng(_dbt.ExecuteSimpleSQL(Str)) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function dblog_SysWrite(Optional ByVal action As String = "", Optional ByVal valeur As String = "", Optional ByVal commentaire As String = "") As Boolean
        Dim Str As String = "INSERT INTO SYSLOGS (DATEEVENT,ACTION,VALEUR,COMMENTAIRE) values ('$DATEEVENT$','$ACTION$','$VALEUR$','$COMMENTAIRE$')"
        Dim ladate As Date = Now
        Str = Str.Replace("$ACTION$", action.Replace("'", "''"))
        Str = Str.Replace("$VALEUR$", valeur.Replace("'", "''"))
        Str = Str.Replace("$DATEEVENT$", ladate.ToString("yyyy-MM-dd HH:mm:ss"))
        Str = Str.Replace("$COMMENTAIRE$", commentaire.Replace("'", "''"))
        If CLng(_dbt.ExecuteSimpleSQL(Str)) > 0 Then
            ' The purge runs only after an insert succeeds, so SYSLOGS is trimmed as it grows.
            dblog_SysWritePurgeOld()
            Return True
        Else
            Return False
        End If
    End Function

    Public Function dblog_SysWritePurgeOld() As Boolean
        Dim Str As String = "DELETE FROM SYSLOGS WHERE DATEEVENT<'$DATEEVENT$'"
        Dim ladate As Date = Now
        ' Deletes SYSLOGS rows whose date text sorts before now minus one calendar month.
        Str = Str.Replace("$DATEEVENT$", DateAdd(DateInterval.Month, -1, ladate).ToString("yyyy-MM-dd HH:mm:ss"))
        If CLng(_dbt.ExecuteSimpleSQL(Str)) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function dblog_SysReadLastAction(Optional ByVal action As String = "") As SQLiteDataReader
        ' A LIKE prefix match returns the newest row whose ACTION starts with action. An empty
        ' action matches every row. Only quotes are escaped, so % or _ in action still act as
        ' wildcards.
        Dim Str As String = "SELECT * from SYSLOGS WHERE ACTION Like '$ACTION$%' ORDER BY DATEEVENT DESC LIMIT 1"
        Try
            Str = Str.Replace("$ACTION$", action.Replace("'", "''"))
            Return _dbt.ExecuteSimpleSQL(Str)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Function dblog_read() As SQLiteDataReader
        ' Returns up to 100 pending rows dated before now, lowest ID first. strftime rewrites the
        ' stored date into the same text format so the string comparison holds. The caller is
        ' expected to pass the handled IDs to dblog_delete.
        Dim Str As String = "SELECT * from LOGS WHERE VALID=0 AND strftime('%Y-%m-%d %H:%M:%S',DATEEVENT) < '" + Now.ToString("yyyy-MM-dd HH:mm:ss") + "' ORDER BY ID ASC LIMIT 100"
        Try
            Return _dbt.ExecuteSimpleSQL(Str)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Function dblog_delete(ByVal ids As String) As Boolean
        ' ids is joined into the SQL unquoted, so only a comma list of digits with optional
        ' spaces, such as "3, 7,12", is accepted. Nothing, an empty string or anything else
        ' returns False before any SQL is built.
        If ids Is Nothing OrElse Not Regex.IsMatch(ids, "^\s*\d+(\s*,\s*\d+)*\s*$") Then Return False
        Dim Str As String = "DELETE FROM LOGS WHERE ID IN (" + ids + ")"

        If _dbt.ExecuteSimpleSQL(Str) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
