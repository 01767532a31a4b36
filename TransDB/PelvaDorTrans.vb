' Converts a database file between SQLite and Access (Jet) form, copying table structure and rows.
' The constructor stores the source and destination paths. Transforme and Transforme2 pick the
' direction from whether the source path ends in ".db", open both connections and call DBtoMDB,
' DBtoMDBODBC or MDBtoDB. Each copy method lists the source tables from the schema, creates the
' destination table from the fixed text returned by SQLCreateTable, then reads rows through
' adapters and inserts them. For ELEMENTS, initDBColsElement must fill lDBColsElment before
' SQLSelect builds the column list. ADOX_CREATETable, TableCreate, FieldsAdd and the FieldType
' helpers rebuild table structure over ODBC from a comma-separated field spec.
Imports System.IO
Imports System.Data.SQLite
Imports System.Data.OleDb

''' <summary>
''' Every method is an instance method, and they share lDBColsElment, so an ELEMENTS select uses
''' whatever column list the last initDBColsElement call on this instance produced.
''' </summary>
Public Class PelvaDorTrans
    ''' <summary>
    ''' This name is matched against ODBC connection strings. TableCreate and FieldsAdd treat a
    ''' string that contains it as the SQLite side and any other as Access. In the strings built by
    ''' ADOX_CREATETable it follows "Provider=", so its index is positive.
    ''' </summary>
    Public Const SQLiteProviderName As String = "MSDASQL.1"
    ''' <summary>
    ''' Path of the source file. Its ".db" ending selects the direction, and linkTables also uses it
    ''' as the SQLite data source of its linked tables.
    ''' </summary>
    Public sDBName As String
    ''' <summary>
    ''' Path of the destination file. Transforme deletes it before converting, while Transforme2
    ''' reuses an existing file.
    ''' </summary>
    Public dDBName As String
    ''' <summary>
    ''' Whitelist of ELEMENTS column names, in the same order as the ELEMENTS CREATE texts.
    ''' initDBColsElement keeps only the schema columns that appear in this list.
    ''' </summary>
    Public Const cDBColsElement As String = "NUM,CODE,FAM,TYPE,SITE,BATIMENT,NIVEAU,ZONE,LIEU,INFOS,OPAUTOR,NCODE,DATE,OBSN,OBSA,CARACT,TOUREFF,OPEFF,NUMOP,VALID,OPERA,ALERT,NBRE,TOURAF,OPAF,ENTITE,IMAGES,DATE_PROVERIF,DATE_PEREM,DATE_PROCYCLE,DATE_PROINTERNE,DATE_PROCTRL,DOCUMENT,PUCE,DELAI,OLDCODE,DESCRIPTION"
    ''' <summary>
    ''' Comma-separated ELEMENTS column names with no spaces, kept in the order the schema reports
    ''' them. It stays empty until initDBColsElement runs on an open connection. SQLSelect reads it,
    ''' and DBtoMDB builds its INSERT template from it.
    ''' </summary>
    Public lDBColsElment As String
    ''' <summary>
    ''' Rebuilds lDBColsElment from the ELEMENTS columns that the Jet connection reports. The four
    ''' restrictions are catalog, schema, table and column, and only the table name is set. Both the
    ''' whitelist and each name are wrapped in commas, so a name matches only a whole entry. For
    ''' example, ",DATE," is found in the list, but a column named "DAT" would not match inside
    ''' ",DATE,".
    ''' </summary>
    Private Sub initDBColsElement(ByVal sC As OleDbConnection)
        Dim schemaTable As DataTable
        Dim i As Integer
        Dim restrictions(3) As String

        ' Resetting first means a closed connection leaves the list empty, and a second call does
        ' not append to an earlier result.
        lDBColsElment = ""
        If sC.State = ConnectionState.Open Then
            'Column_name for the table ELEMENTS.
            restrictions(0) = Nothing
            restrictions(1) = Nothing
            restrictions(2) = "ELEMENTS"
            restrictions(3) = Nothing
            ' Get the list of all the columns in the schema.
            schemaTable = sC.GetSchema("Columns", restrictions)
            ' Keep the known column names.
            For i = 0 To schemaTable.Rows.Count - 1
                ' COLUMN_NAME comes from the schema row, so the resulting order follows the
                ' database and not cDBColsElement.
                If InStr("," & cDBColsElement & ",", "," & schemaTable.Rows(i)("COLUMN_NAME") & ",") > 0 Then
                    lDBColsElment = lDBColsElment & "," & schemaTable.Rows(i)("COLUMN_NAME")
                End If

            Next
            ' Each kept name is added with a leading comma, so the first character is dropped. For
            ' example, ",NUM,CODE" becomes "NUM,CODE". The guard keeps Substring from running on
            ' an empty string when no column matched.
            If lDBColsElment.Length > 0 Then lDBColsElment = lDBColsElment.Substring(1)
        End If

    End Sub

    ''' <summary>
    ''' Same steps as the Jet overload, applied to a SQLite connection, so either side can supply
    ''' the ELEMENTS column list.
    ''' </summary>
    Private Sub initDBColsElement(ByVal sC As SQLiteConnection)
        Dim schemaTable As DataTable
        Dim i As Integer
        Dim restrictions(3) As String

        lDBColsElment = ""
        If sC.State = ConnectionState.Open Then
            'Column_name for the table ELEMENTS.
            restrictions(0) = Nothing
            restrictions(1) = Nothing
            restrictions(2) = "ELEMENTS"
            restrictions(3) = Nothing
            ' Get the list of all the columns in the schema.
            schemaTable = sC.GetSchema("Columns", restrictions)
            ' Keep the known column names.
            For i = 0 To schemaTable.Rows.Count - 1
                If InStr("," & cDBColsElement & ",", "," & schemaTable.Rows(i)("COLUMN_NAME") & ",") > 0 Then
                    lDBColsElment = lDBColsElment & "," & schemaTable.Rows(i)("COLUMN_NAME")
                End If

            Next
            If lDBColsElment.Length > 0 Then lDBColsElment = lDBColsElment.Substring(1)
        End If

    End Sub

    ''' <summary>
    ''' Only stores the two paths. Nothing is opened or checked until Transforme or Transforme2
    ''' runs.
    ''' </summary>
    Public Sub New(ByVal s As String, ByVal d As String)
        sDBName = s
        dDBName = d
    End Sub
    ''' <summary>
    ''' Returns the fixed CREATE TABLE text for a known table name and target ("SQLITE" or "ACCESS"
    ''' in any case), or "" for any other name or target. Callers treat "" as the sign that a table
    ''' is not copied. The SQLite branch upper-cases the name but the Access branch compares it as
    ''' given, so "elements" yields text for SQLite and "" for Access.
    ''' </summary>
    Public Function SQLCreateTable(ByVal nom As String, ByVal dbType As String) As String
        SQLCreateTable = ""
        Select Case dbType.ToUpper
            Case "SQLITE"
                Select Case nom.ToUpper
                    ' NUM is the autoincrement key here. The other columns follow the same order
                    ' as cDBColsElement, which the position-based row copy in datasetMDBToDB
                    ' depends on.
                    Case "ELEMENTS" : SQLCreateTable = "CREATE TABLE ELEMENTS(NUM INTEGER PRIMARY KEY AUTOINCREMENT,CODE VARCHAR(255),FAM VARCHAR(255),TYPE VARCHAR(255),SITE VARCHAR(255),BATIMENT VARCHAR(255),NIVEAU VARCHAR(255),ZONE VARCHAR(255),LIEU VARCHAR(255),INFOS VARCHAR(255),OPAUTOR VARCHAR(255),NCODE VARCHAR(255),DATE DATETIME,OBSN VARCHAR(4000),OBSA VARCHAR(32000),CARACT VARCHAR(255),TOUREFF VARCHAR(255),OPEFF VARCHAR(255),NUMOP VARCHAR(255),VALID VARCHAR(255),OPERA VARCHAR(255),ALERT VARCHAR(255),NBRE VARCHAR(255), TOURAF VARCHAR(255), OPAF VARCHAR(255), ENTITE VARCHAR(250), IMAGES VARCHAR(255),DATE_PROVERIF DATETIME,DATE_PEREM DATETIME,DATE_PROCYCLE DATETIME,DATE_PROINTERNE DATETIME,DATE_PROCTRL DATETIME, DOCUMENT varchar(255),PUCE VARCHAR(255),DELAI VARCHAR(255), OLDCODE VARCHAR(20), DESCRIPTION VARCHAR(255))"
                    Case "OPERATIONS" : SQLCreateTable = "CREATE TABLE OPERATIONS(FAM VARCHAR(255),OPERATION VARCHAR(255),NUMOP INTEGER)"
                    Case "PARAMS" : SQLCreateTable = "CREATE TABLE PARAMS(PARAM VARCHAR(255),VALEUR VARCHAR(4000))"
                    Case "USERS" : SQLCreateTable = "CREATE TABLE USERS (NOM VARCHAR(255), PWD VARCHAR(255), DROITS varchar (255))"
                    Case "ANOMALIES" : SQLCreateTable = "CREATE TABLE ANOMALIES ([FAM] VARCHAR(255),[anomalie] varchar(255),TYPE VARCHAR(255))"
                    Case "CARACTERISTIQUES" : SQLCreateTable = "CREATE TABLE CARACTERISTIQUES (FAM VARCHAR(255),caract varchar(255), TYPE VARCHAR(255), VALEURS VARCHAR(1000), OBLIGATOIRE INTEGER, POSITION INTEGER, INITIALE VARCHAR(255), NOM VARCHAR(255))"
                    Case "FAMILLES" : SQLCreateTable = "CREATE TABLE FAMILLES (TAG varchar(255),NOM varchar(255))"
                    Case "OBSERVATIONS" : SQLCreateTable = "CREATE TABLE OBSERVATIONS (FAM VARCHAR(255),observation varchar(255),TYPE VARCHAR(255))"
                    Case "TYPES" : SQLCreateTable = "CREATE TABLE TYPES (FAM VARCHAR(255),type varchar(255), OpV VARCHAR(255), OpA VARCHAR(255), OpP VARCHAR(255), OpQ VARCHAR(255), OpR VARCHAR(255), MULTI VARCHAR(2), CARACTS VARCHAR(255))"
                    Case "ENTITES" : SQLCreateTable = "CREATE TABLE ENTITES (NUM INTEGER NULL,NOM varchar(250))"
                    Case "ENTITELABELS" : SQLCreateTable = "CREATE TABLE ENTITELABELS (NUM INTEGER NULL,NOM varchar(250))"
                End Select
            Case "ACCESS"
                Select Case nom
                    ' The Access form uses COUNTER for NUM, MEMO for the long text columns and
                    ' brackets around several names. It lists the columns in the same order as the
                    ' SQLite form.
                    Case "ELEMENTS" : SQLCreateTable = "CREATE TABLE ELEMENTS ([NUM] COUNTER PRIMARY KEY ,[CODE] VARCHAR(255) NULL,[FAM] VARCHAR(255) NULL,[TYPE] VARCHAR(255) NULL,[SITE] VARCHAR(255) NULL,[BATIMENT] VARCHAR(255) NULL,[NIVEAU] VARCHAR(255) NULL, [ZONE] VARCHAR(255) NULL,[LIEU] VARCHAR(255) NULL,[INFOS] VARCHAR(255) NULL, [OPAUTOR] VARCHAR(255) NULL, [NCODE] VARCHAR(255) NULL, [DATE] DATETIME NULL,OBSN MEMO NULL,OBSA MEMO NULL,CARACT VARCHAR(255) NULL,TOUREFF VARCHAR(255) NULL,OPEFF VARCHAR(255) NULL,NUMOP VARCHAR(255) NULL,VALID VARCHAR(255) NULL,OPERA VARCHAR(255) NULL,ALERT VARCHAR(255) NULL,NBRE VARCHAR(255) NULL, TOURAF VARCHAR(255), OPAF VARCHAR(255) NULL, ENTITE VARCHAR(250), IMAGES VARCHAR(255),DATE_PROVERIF DATETIME NULL,DATE_PEREM DATETIME NULL,DATE_PROCYCLE DATETIME NULL,DATE_PROINTERNE DATETIME NULL, DATE_PROCTRL DATETIME NULL, DOCUMENT VARCHAR(255),PUCE VARCHAR(255) NULL,DELAI VARCHAR(255) NULL, OLDCODE VARCHAR(20) NULL, DESCRIPTION VARCHAR(255) NULL)"
                    Case "OPERATIONS" : SQLCreateTable = "CREATE TABLE OPERATIONS(FAM VARCHAR(255),OPERATION VARCHAR(255),NUMOP INTEGER)"
                    Case "PARAMS" : SQLCreateTable = "CREATE TABLE PARAMS(PARAM VARCHAR(255),VALEUR MEMO)"
                    Case "USERS" : SQLCreateTable = "CREATE TABLE USERS (NOM VARCHAR(255), PWD VARCHAR(255), DROITS varchar (255))"
                    Case "ANOMALIES" : SQLCreateTable = "CREATE TABLE ANOMALIES (FAM VARCHAR(255),anomalie varchar(255),[TYPE] VARCHAR(255) NULL)"
                    Case "CARACTERISTIQUES" : SQLCreateTable = "CREATE TABLE CARACTERISTIQUES ([FAM] VARCHAR(255),[caract] varchar(255), [TYPE] VARCHAR(255), [VALEURS] MEMO, [OBLIGATOIRE] INTEGER, [POSITION] INTEGER, [INITIALE] VARCHAR(255), [NOM] VARCHAR(255))"
                    Case "FAMILLES" : SQLCreateTable = "CREATE TABLE FAMILLES (TAG varchar(255),NOM varchar(255))"
                    Case "OBSERVATIONS" : SQLCreateTable = "CREATE TABLE OBSERVATIONS (FAM VARCHAR(255),observation varchar(255),[TYPE] VARCHAR(255) NULL)"
                    Case "TYPES" : SQLCreateTable = "CREATE TABLE TYPES (FAM VARCHAR(255),[TYPE] varchar(255), OpV VARCHAR(255), OpA VARCHAR(255), OpP VARCHAR(255), OpQ VARCHAR(255), OpR VARCHAR(255), MULTI VARCHAR(2), CARACTS VARCHAR(255))"
                    Case "ENTITES" : SQLCreateTable = "CREATE TABLE ENTITES ([NUM] INTEGER ,[NOM] varchar(250))"
                    Case "ENTITELABELS" : SQLCreateTable = "CREATE TABLE ENTITELABELS ([NUM] INTEGER ,[NOM] varchar(250))"

                End Select
        End Select
    End Function
    ''' <summary>
    ''' Builds the column list placed after SELECT. For ELEMENTS it returns lDBColsElment, and the
    ''' Access form brackets each name, so "NUM,CODE" gives "[NUM],[CODE]". Every other table, and
    ''' an unknown dbtype for ELEMENTS, gives " * ". With an empty lDBColsElment the ELEMENTS result
    ''' is "" or "[]", so initDBColsElement has to run first.
    ''' </summary>
    Public Function SQLSelect(ByVal nom As String, ByVal dbtype As String) As String

        SQLSelect = " * "
        Select Case nom.ToUpper
            Case "ELEMENTS"
                Select Case dbtype.ToUpper
                    Case "SQLITE"
                        SQLSelect = lDBColsElment
                    Case "ACCESS"
                        SQLSelect = "[" & lDBColsElment.Replace(",", "],[") & "]"
                End Select
            Case Else
                SQLSelect = " * "
        End Select
    End Function

    ''' <summary>
    ''' Creates in the Access connection each table listed by the SQLite connection, using the
    ''' Access CREATE text. Only the structure is made and no rows are copied. No value is assigned
    ''' to the result, so it returns False.
    ''' </summary>
    Public Function cloneTable(ByVal sC As SQLiteConnection, ByVal dC As OleDbConnection) As Boolean
        Dim cmd As OleDbCommand
        Dim schemaTable As DataTable
        Dim i As Integer
        Dim restrictions(3) As String
        Dim tablename As String

        restrictions(0) = Nothing
        restrictions(1) = Nothing
        restrictions(2) = Nothing
        ' The fourth restriction limits the list to entries of the table type named "Table".
        restrictions(3) = "Table"

        ' List of the tables.
        schemaTable = sC.GetSchema("Tables", restrictions)

        ' Create each table in the destination.
        For i = 0 To schemaTable.Rows.Count - 1
            tablename = schemaTable.Rows(i)("TABLE_NAME")

            ' An unknown name gives empty command text. Errors from it, or from a table that
            ' already exists, are caught so the loop goes on to the next table.
            Try
                cmd = dC.CreateCommand
                cmd.CommandText = SQLCreateTable(tablename, "ACCESS")
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                cmd = Nothing
            End Try

            cmd = Nothing
        Next

    End Function

    ''' <summary>
    ''' Mirror of the other overload: lists the Access tables and creates each one in SQLite from
    ''' its SQLite CREATE text. Errors are ignored in the same way, and the method returns False.
    ''' </summary>
    Public Function cloneTable(ByVal sC As OleDbConnection, ByVal dC As SQLiteConnection) As Boolean
        Dim cmd As SQLiteCommand
        Dim schemaTable As DataTable
        Dim i As Integer
        Dim restrictions(3) As String
        Dim tablename As String

        restrictions(0) = Nothing
        restrictions(1) = Nothing
        restrictions(2) = Nothing
        restrictions(3) = "Table"

        ' List of the tables.
        schemaTable = sC.GetSchema("Tables", restrictions)

        ' Create each table in the destination.
        For i = 0 To schemaTable.Rows.Count - 1
            tablename = schemaTable.Rows(i)("TABLE_NAME")

            Try
                cmd = dC.CreateCommand
                cmd.CommandText = SQLCreateTable(tablename, "SQLITE")
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                cmd = Nothing
            End Try

            cmd = Nothing
        Next

    End Function

    ''' <summary>
    ''' Creates each known Access table in SQLite and copies its rows. ELEMENTS is read without NUM.
    ''' </summary>
    Public Function datasetMDBToDB(ByVal mdb As OleDbConnection, ByVal db As SQLiteConnection) As Boolean
        Dim i As Integer
        Dim SQLmdb As String
        Dim SQLdb As String
        Dim olecmd As OleDb.OleDbCommand
        Dim oleadpt As OleDb.OleDbDataAdapter
        Dim sqlcmd As SQLiteCommand
        Dim sqladpt As SQLiteDataAdapter
        Dim sqlCB As SQLiteCommandBuilder
        Dim Src0 As DataTable
        Dim ds As New DataSet
        Dim ds1 As New DataSet
        Dim drds1 As DataRow
        Dim Src1 As DataTable
        Dim dt As DataTable
        Dim sqlcommand As SQLiteCommand
        Dim n As Integer
        Dim t As Integer
        Dim ELEMENTSSQLmdb As String
        Dim ELEMENTSSQLdb As String
        Dim restrictions(3) As String
        Dim rowcount As Integer
        Dim tables() As String


        ' rowcount gets a value but the copy below never reads it.
        rowcount = 500

        ' Both lists name the same ELEMENTS columns in the same order. Only the Access list
        ' brackets them. Rows are later copied by column position, so the two orders must stay
        ' matched.
        ELEMENTSSQLdb = "ELEMENTS.CODE, ELEMENTS.FAM, ELEMENTS.TYPE, ELEMENTS.SITE, ELEMENTS.BATIMENT, ELEMENTS.NIVEAU, ELEMENTS.ZONE, ELEMENTS.LIEU, ELEMENTS.INFOS, ELEMENTS.OPAUTOR, ELEMENTS.NCODE, ELEMENTS.DATE, ELEMENTS.OBSN, ELEMENTS.OBSA, ELEMENTS.CARACT, ELEMENTS.TOUREFF, ELEMENTS.OPEFF, ELEMENTS.NUMOP, ELEMENTS.VALID, ELEMENTS.OPERA, ELEMENTS.ALERT, ELEMENTS.NBRE, ELEMENTS.TOURAF, ELEMENTS.OPAF, ELEMENTS.ENTITE, ELEMENTS.IMAGES, ELEMENTS.DATE_PROVERIF, ELEMENTS.DATE_PEREM, ELEMENTS.DATE_PROCYCLE, ELEMENTS.DATE_PROINTERNE, ELEMENTS.DATE_PROCTRL, ELEMENTS.DOCUMENT, ELEMENTS.PUCE, ELEMENTS.DELAI, ELEMENTS.OLDCODE, ELEMENTS.DESCRIPTION"
        ELEMENTSSQLmdb = "ELEMENTS.[CODE], ELEMENTS.[FAM], ELEMENTS.[TYPE], ELEMENTS.[SITE], ELEMENTS.[BATIMENT], ELEMENTS.[NIVEAU], ELEMENTS.[ZONE], ELEMENTS.[LIEU], ELEMENTS.[INFOS], ELEMENTS.[OPAUTOR], ELEMENTS.[NCODE], ELEMENTS.[DATE], ELEMENTS.[OBSN], ELEMENTS.[OBSA], ELEMENTS.[CARACT], ELEMENTS.[TOUREFF], ELEMENTS.[OPEFF], ELEMENTS.[NUMOP], ELEMENTS.[VALID], ELEMENTS.[OPERA], ELEMENTS.[ALERT], ELEMENTS.[NBRE], ELEMENTS.[TOURAF], ELEMENTS.[OPAF], ELEMENTS.[ENTITE], ELEMENTS.[IMAGES], ELEMENTS.[DATE_PROVERIF], ELEMENTS.[DATE_PEREM], ELEMENTS.[DATE_PROCYCLE], ELEMENTS.[DATE_PROINTERNE], ELEMENTS.[DATE_PROCTRL], ELEMENTS.[DOCUMENT], ELEMENTS.[PUCE], ELEMENTS.[DELAI], ELEMENTS.[OLDCODE], ELEMENTS.[DESCRIPTION]"

        restrictions(0) = Nothing
        restrictions(1) = Nothing
        restrictions(2) = Nothing
        restrictions(3) = "Table"

        ' List of the tables.
        dt = mdb.GetSchema("Tables", restrictions)

        'création de toutes les tables dans la DB
        ReDim Preserve tables(i + dt.Rows.Count - 1)

        ' tables was sized while i was still 0, so it holds one slot per listed Access table. An
        ' empty list gives an empty array and the loop does not run.
        For i = 0 To dt.Rows.Count - 1
            tables(i) = dt.Rows(i)("TABLE_NAME")
            ' A table with no SQLite CREATE text is skipped before anything is created or read for
            ' it.
            If SQLCreateTable(tables(i), "SQLITE").Length = 0 Then Continue For
            ' CREATE errors are ignored. If the table already exists, its rows stay in place and
            ' the copied rows are added after them.
            Try
                sqlcommand = db.CreateCommand
                sqlcommand.CommandText = SQLCreateTable(tables(i), "SQLITE")
                sqlcommand.ExecuteNonQuery()
            Catch ex As Exception
                sqlcommand = Nothing
            End Try

            sqlcommand = Nothing

            If tables(i).ToUpper = "ELEMENTS" Then
                SQLmdb = "SELECT " & ELEMENTSSQLmdb & " FROM ELEMENTS"
                SQLdb = "SELECT " & ELEMENTSSQLdb & " FROM ELEMENTS"
            Else
                SQLmdb = "SELECT " & tables(i) & ".* FROM " & tables(i)
                SQLdb = SQLmdb
            End If

            olecmd = New OleDb.OleDbCommand(SQLmdb)
            oleadpt = New OleDb.OleDbDataAdapter(olecmd)
            olecmd.Connection = mdb

            ' Loads all source rows from Access into ds under the table's name.
            oleadpt.Fill(ds, tables(i))
            Src0 = ds.Tables(tables(i))

            sqlcmd = New SQLiteCommand(SQLdb)
            sqladpt = New SQLiteDataAdapter(sqlcmd)
            sqlcmd.Connection = db
            ' Filling ds1 from SQLite gives the destination's current rows and column layout.
            ' NewRow below relies on that layout.
            sqladpt.Fill(ds1, tables(i))
            Src1 = ds1.Tables(tables(i))

            For n = 0 To ds.Tables(tables(i)).Rows.Count - 1
                drds1 = ds1.Tables(tables(i)).NewRow

                For t = 0 To ds1.Tables(tables(i)).Columns.Count - 1
                    ' Values are copied by position over the destination's column count. For
                    ' ELEMENTS both SELECTs list the same columns in order. Other tables use "*",
                    ' so this relies on both CREATE texts keeping the same column order.
                    drds1.Item(t) = ds.Tables(tables(i)).Rows(n).Item(t)
                Next

                ds1.Tables(tables(i)).Rows.Add(drds1)


            Next

            ' The builder attaches to sqladpt so that Update can generate INSERT statements for
            ' the rows added above. It has to exist before Update runs.
            sqlCB = New SQLiteCommandBuilder(sqladpt)

            sqladpt.Update(ds1, tables(i))

            ' Clearing both datasets removes the rows of every table loaded so far, so later
            ' tables do not carry earlier data. No result is assigned, so the method returns
            ' False.
            ds1.Clear()
            ds.Clear()
        Next

    End Function
    ''' <summary>
    ''' Builds the Access file "test.mdb" in the folder path, holding only linked tables. Each
    ''' SQLite table becomes "DB_&lt;name&gt;", linked through the SQLite3 ODBC driver to sDBName.
    ''' Each Access table becomes "MDB_&lt;name&gt;", linked to mdb.DataSource. path is joined to
    ''' the file name with no separator added, so it must end with one. No result is assigned.
    ''' </summary>
    Public Function linkTables(ByVal db As SQLiteConnection, ByVal mdb As OleDbConnection, ByVal path As String) As Boolean
        Dim schemaTable As DataTable
        Dim i As Integer, n As Integer
        Dim restrictions(3) As String
        Dim t As String()
        Dim CreateCat As ADOX.Catalog
        Dim oTable As ADOX.Table

        restrictions(0) = Nothing
        restrictions(1) = Nothing
        restrictions(2) = Nothing
        restrictions(3) = "Table"
        ' List of the tables.
        schemaTable = db.GetSchema("Tables", restrictions)
        'fusion des 2 sources de table (celles de la DB et celles de la MDB)
        ReDim t(schemaTable.Rows.Count - 1)
        ' SQLite names come first in t, with the "DB_" prefix.
        For i = 0 To schemaTable.Rows.Count - 1
            t(i) = "DB_" & schemaTable.Rows(i)("TABLE_NAME")
        Next

        ' List of the tables.
        schemaTable = mdb.GetSchema("Tables", restrictions)

        ' After the first loop, i equals the SQLite table count, because a For counter ends one
        ' past its last value. The array grows to hold both lists, and the Access names start at
        ' index i. For example, 3 SQLite and 2 Access tables give i = 3, t(0..4) and Access names
        ' at 3 and 4.
        ReDim Preserve t(i + schemaTable.Rows.Count - 1)

        For n = 0 To schemaTable.Rows.Count - 1
            t(i + n) = "MDB_" & schemaTable.Rows(n)("TABLE_NAME")
        Next

        CreateCat = New ADOX.Catalog
        ' Any earlier test.mdb is removed before creating it. If Create fails, only a message box
        ' shows it and the loop still runs.
        IO.File.Delete(path & "test.mdb")
        Try
            CreateCat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path & "test.mdb;Jet OLEDB:Engine Type=5")

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        For i = 0 To UBound(t)

            ' Empty entries are skipped.
            If t(i) <> "" Then
                oTable = New ADOX.Table
                oTable.ParentCatalog = CreateCat
                oTable.Name = t(i)
                ' Create Link makes each entry point at a remote table instead of holding rows
                ' itself.
                oTable.Properties("Jet OLEDB:Create Link").Value = True
                oTable.Properties("Jet OLEDB:Exclusive Link").Value = False
                ' The prefix at index 0 decides the source. Replace removes every occurrence of
                ' the prefix, not only the leading one, to recover the remote table name.
                If t(i).IndexOf("MDB_") = 0 Then
                    oTable.Properties("Jet OLEDB:Link Datasource").Value = mdb.DataSource
                    oTable.Properties("Jet OLEDB:Remote Table Name").Value = Replace(t(i), "MDB_", "")

                Else
                    oTable.Properties("Jet OLEDB:Link Datasource").Value = sDBName
                    oTable.Properties("Jet OLEDB:Link Provider String").Value = "ODBC;Driver={SQLite3 ODBC Driver};Database=" & sDBName
                    oTable.Properties("Jet OLEDB:Remote Table Name").Value = Replace(t(i), "DB_", "")

                End If

                ' A table that cannot be appended is ignored, so the remaining links are still
                ' attempted.
                Try
                    CreateCat.Tables.Append(oTable)
                Catch ex As Exception

                End Try
                oTable = Nothing
            End If
        Next
        CreateCat = Nothing
    End Function

    ''' <summary>
    ''' Runs a full conversion and reports any exception only in a message box. The destination file
    ''' is deleted first, so every run writes a fresh file. The direction is set by a
    ''' case-insensitive ".db" ending, so "Base.DB" gives index 4 = 7 - 3 and takes the
    ''' SQLite-to-Access branch.
    ''' </summary>
    Public Sub Transforme()

        Dim db As OleDbConnection
        Dim sq As SQLiteConnection
        Dim cat As ADOX.Catalog
        Dim sc As SQLiteConnection
        Dim mdb As OleDbConnection

        Try
            If File.Exists(dDBName) Then File.Delete(dDBName)

            If sDBName.ToLower.LastIndexOf(".db") = sDBName.Length - 3 Then ' DB vers MDB

                sc = New SQLiteConnection("Data Source=" & sDBName & ";Version=3;Compress=True;UTF8Encoding=True;New=false;")
                sc.Open()
                ' The destination was removed above, so here a new empty Jet file is normally
                ' created before the OleDb connection opens it.
                If Not File.Exists(dDBName) Then
                    cat = New ADOX.CatalogClass
                    cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & dDBName)
                    cat = Nothing
                End If

                db = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & dDBName)
                db.Open()

                ' The Boolean result of DBtoMDB is not used here. Only exceptions reach the user.
                DBtoMDB(sc, db)

                sc.Close()
                db.Close()
            Else ' MDB vers DB
                mdb = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & sDBName)
                mdb.Open()
                ' New=true makes the driver start a new SQLite file. The other settings apply only
                ' to this connection.
                sq = New SQLiteConnection("Data Source=" & dDBName & ";Version=3;Compress=True;UTF8Encoding=True;New=true;synchronous=OFF;locking_mode=EXCLUSIVE;")
                sq.Open()
                MDBtoDB(mdb, sq)
                mdb.Close()
                sq.Close()
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Like Transforme, but it returns a result and has no Try, so exceptions reach the caller. The
    ''' destination is not deleted first, and an existing Jet file is reused. For the ".db"
    ''' direction the result is True when DBtoMDBODBC returns Nothing, which happens when no table's
    ''' Update failed. For the other direction it is the result of MDBtoDB.
    ''' </summary>
    Public Function Transforme2() As Boolean

        Dim sq As SQLiteConnection
        Dim cat As ADOX.Catalog
        Dim sc As SQLiteConnection
        Dim mdb As OleDbConnection

        If sDBName.ToLower.LastIndexOf(".db") = sDBName.Length - 3 Then ' DB vers MDB
            sc = New SQLiteConnection("Data Source=" & sDBName & ";Version=3;Compress=True;UTF8Encoding=True;New=false;")
            sc.Open()
            If Not File.Exists(dDBName) Then
                cat = New ADOX.CatalogClass
                cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & dDBName)
                cat = Nothing
            End If

            ' The Access side is opened through the ODBC Access driver instead of OleDb, to match
            ' the ODBC copy method.
            Dim Cn As New System.Data.Odbc.OdbcConnection("Provider=MSDASQL;Driver={Microsoft Access Driver (*.mdb)};DBQ=" & dDBName)

            Cn.Open()

            Transforme2 = DBtoMDBODBC(sc, Cn) Is Nothing

            sc.Close()
            Cn.Close()

        Else ' MDB vers  DB

            mdb = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & sDBName)
            mdb.Open()

            sq = New SQLiteConnection("Data Source=" & dDBName & ";Version=3;Compress=True;UTF8Encoding=True;New=true;")
            sq.Open()
            Transforme2 = MDBtoDB(mdb, sq)
            mdb.Close()
            sq.Close()

        End If

    End Function
    ''' <summary>
    ''' Copies SQLite tables into Access through DataSets. The ELEMENTS comparison is
    ''' case-sensitive. The String result is never assigned, so the method returns Nothing, and
    ''' Update errors are swallowed.
    ''' </summary>
    Public Function DBtoMDB2(ByVal sC As SQLiteConnection, ByVal dC As OleDbConnection) As String
        Dim mdbCmd As OleDbCommand
        Dim mdbAdapt As OleDbDataAdapter
        Dim schemaTable As DataTable
        Dim i As Integer
        Dim NOMCOL As String
        Dim table As DataTable
        Dim j As Integer = 0
        Dim dbAdapt As SQLiteDataAdapter
        Dim restrictions(3) As String
        Dim SrcFName As String
        Dim tgtTable As DataTable
        Dim ds1 As DataSet
        Dim ds As DataSet
        Dim olecb As OleDbCommandBuilder


        restrictions(0) = Nothing
        restrictions(1) = Nothing
        restrictions(2) = Nothing
        restrictions(3) = "Table"

        ' List of the tables.
        schemaTable = sC.GetSchema("Tables", restrictions)

        ' Copy each table.
        For i = 0 To schemaTable.Rows.Count - 1
            SrcFName = schemaTable.Rows(i)("TABLE_NAME")

            ds = New DataSet("datasource")
            ' FillSchema then Fill load the source table's structure and rows under its own name.
            dbAdapt = New SQLiteDataAdapter("SELECT * from [" & SrcFName & "]", sC)
            dbAdapt.FillSchema(ds, SchemaType.Source, SrcFName)
            dbAdapt.Fill(ds, SrcFName)
            ds1 = New DataSet("DataDestination")
            ' The clone has the same name as the source table. The later FillSchema and Fill on
            ' ds1 therefore merge into it, and ds1.Tables(0) ends up holding the destination's
            ' existing rows.
            ds1.Tables.Add(ds.Tables(0).Clone)
            ' ELEMENTS and unknown tables are never copied by this method.
            If SrcFName <> "ELEMENTS" And SQLCreateTable(SrcFName, "ACCESS").Length > 0 Then

                Try
                    mdbCmd = dC.CreateCommand
                    mdbCmd.CommandText = SQLCreateTable(SrcFName, "ACCESS")
                    mdbCmd.ExecuteNonQuery()

                Catch ex As Exception
                    mdbCmd = Nothing
                End Try

                mdbCmd = Nothing
                mdbAdapt = New OleDbDataAdapter("SELECT * from [" & SrcFName & "]", dC)
                olecb = New OleDbCommandBuilder(mdbAdapt)
                ' GetInsertCommand reads the destination's schema to build the INSERT, so the
                ' CREATE above must already have run.
                mdbAdapt.InsertCommand = olecb.GetInsertCommand()

                mdbAdapt.FillSchema(ds1, SchemaType.Source, SrcFName)
                mdbAdapt.Fill(ds1, SrcFName)

                tgtTable = ds1.Tables(0)
                table = ds.Tables(0)

                For j = 0 To table.Rows.Count - 1

                    ' ImportRow keeps the row state from Fill (Unchanged). SetAdded then marks the
                    ' row so that Update inserts it.
                    tgtTable.ImportRow(table.Rows(j))
                    tgtTable.Rows(tgtTable.Rows.Count - 1).SetAdded()
                Next

                Try

                    j = mdbAdapt.Update(ds1, SrcFName)

                Catch ex1 As Exception
                End Try
                table = Nothing
                tgtTable = Nothing

            End If
        Next
        schemaTable = Nothing

    End Function
    ''' <summary>
    ''' Copies each known SQLite table into Access and returns True unless an insert or Update
    ''' fails. ELEMENTS is written row by row with generated INSERT text. Other tables go through
    ''' the adapter and its builder's insert command.
    ''' </summary>
    Public Function DBtoMDB(ByVal sC As SQLiteConnection, ByVal dC As OleDbConnection) As Boolean
        Dim mdbCmd As OleDbCommand
        Dim mdbAdapt As OleDbDataAdapter
        Dim schemaTable As DataTable
        Dim i As Integer
        Dim table As DataTable
        Dim j As Integer = 0
        Dim dbAdapt As SQLiteDataAdapter
        Dim restrictions(3) As String
        Dim SrcFName As String
        Dim srcTable As DataTable
        Dim ds As DataSet
        Dim olecb As OleDbCommandBuilder
        Dim SQLText As String
        Dim ELEMENTSSQLelm As String
        Dim m As Integer

        DBtoMDB = True
        restrictions(0) = Nothing
        restrictions(1) = Nothing
        restrictions(2) = Nothing
        restrictions(3) = "Table"

        ' List of the tables.
        schemaTable = sC.GetSchema("Tables", restrictions)

        ' Copy each known table.
        For i = 0 To schemaTable.Rows.Count - 1


            SrcFName = schemaTable.Rows(i)("TABLE_NAME")
            SQLText = SQLCreateTable(SrcFName, "ACCESS")

            If SQLText.Length > 0 Then


                If SrcFName.CompareTo("ELEMENTS") = 0 Then
                    ' lDBColsElment has to be set from the SQLite side before SQLSelect is used
                    ' below for the ELEMENTS SELECTs.
                    initDBColsElement(sC)

                End If

                ' CREATE errors are ignored, so a table that already exists receives the new rows
                ' after its own.
                Try
                    mdbCmd = dC.CreateCommand
                    mdbCmd.CommandText = SQLText
                    mdbCmd.ExecuteNonQuery()

                Catch ex As Exception
                    mdbCmd = Nothing
                End Try
                mdbCmd = Nothing

                srcTable = New DataTable(SrcFName)
                ' Both SELECTs use the same column list, plain for SQLite and bracketed for
                ' Access. This gives the source and destination tables matching columns.
                dbAdapt = New SQLiteDataAdapter("SELECT " & SQLSelect(SrcFName, "SQLITE") & " from [" & SrcFName & "]", sC)
                dbAdapt.Fill(srcTable)
                ds = New DataSet("Data")
                mdbAdapt = New OleDbDataAdapter("SELECT " & SQLSelect(SrcFName, "ACCESS") & " from [" & SrcFName & "]", dC)
                olecb = New OleDbCommandBuilder(mdbAdapt)
                mdbAdapt.InsertCommand = olecb.GetInsertCommand()
                ' Loads the destination's schema and current rows into ds, and imported rows are
                ' added beside them.
                mdbAdapt.FillSchema(ds, SchemaType.Source, SrcFName)
                mdbAdapt.Fill(ds, SrcFName)

                table = ds.Tables(0)

                If SrcFName = "ELEMENTS" Then
                    initDBColsElement(sC)
                    srcTable.Columns(0).AutoIncrement = True
                    srcTable.Columns(0).AutoIncrementSeed = 1
                    srcTable.Columns(0).AutoIncrementStep = 1

                    ELEMENTSSQLelm = ""

                    For j = 0 To srcTable.Rows.Count - 1

                        ' The template is rebuilt for every row with one $NAME$ placeholder per
                        ' column. For example, "NUM,CODE" gives "INSERT INTO ELEMENTS
                        ' ([NUM],[CODE]) VALUES ($NUM$,$CODE$)".
                        ELEMENTSSQLelm = "INSERT INTO ELEMENTS ([" & lDBColsElment.Replace(",", "],[") & "]) VALUES ($" & lDBColsElment.Replace(",", "$,$") & "$)"


                        For m = 0 To srcTable.Columns.Count - 1

                            ' The literal form depends on the .NET type name of the column.
                            ' Integers are inserted bare, dates are wrapped in cdate('...') or
                            ' NULL when empty, and strings are quoted or given ''. Single quotes
                            ' are doubled, so O'Neil becomes 'O''Neil'.
                            Select Case srcTable.Columns(m).DataType.Name.ToUpper
                                Case "INT16", "INT32", "INT64"

                                    If Not srcTable.Rows(j)(m).ToString = "" Then
                                        ELEMENTSSQLelm = ELEMENTSSQLelm.Replace("$" & srcTable.Columns(m).ColumnName.ToUpper & "$", srcTable.Rows(j)(m).ToString.Replace("'", "''"))
                                    Else
                                        ELEMENTSSQLelm = ELEMENTSSQLelm.Replace("$" & srcTable.Columns(m).ColumnName.ToUpper & "$", "")
                                    End If

                                Case "DATE", "DATETIME", "TIME"

                                    If Not srcTable.Rows(j)(m).ToString = "" Then
                                        ' The date text comes from ToString, so its layout follows
                                        ' the current culture, and cdate parses it on the Access
                                        ' side.
                                        ELEMENTSSQLelm = ELEMENTSSQLelm.Replace("$" & srcTable.Columns(m).ColumnName.ToUpper & "$", "cdate('" & srcTable.Rows(j)(m).ToString.Replace("'", "''") & "')")
                                    Else
                                        ELEMENTSSQLelm = ELEMENTSSQLelm.Replace("$" & srcTable.Columns(m).ColumnName.ToUpper & "$", "NULL")
                                    End If

                                Case "STRING", "VARCHAR"

                                    If Not srcTable.Rows(j)(m).ToString = "" Then
                                        ELEMENTSSQLelm = ELEMENTSSQLelm.Replace("$" & srcTable.Columns(m).ColumnName.ToUpper & "$", "'" & srcTable.Rows(j)(m).ToString.Replace("'", "''") & "'")
                                    Else
                                        ELEMENTSSQLelm = ELEMENTSSQLelm.Replace("$" & srcTable.Columns(m).ColumnName.ToUpper & "$", "''")
                                    End If
                            End Select

                        Next

                        ' A failing INSERT sets False, and Exit For leaves only the row loop. The
                        ' remaining rows of ELEMENTS are skipped, but the later tables are still
                        ' copied.
                        Try
                            mdbCmd = dC.CreateCommand
                            mdbCmd.CommandText = ELEMENTSSQLelm
                            mdbCmd.ExecuteNonQuery()

                        Catch ex2 As Exception
                            DBtoMDB = False
                            Exit For
                        End Try


                    Next
                Else
                    table = ds.Tables(0)

                    For j = 0 To srcTable.Rows.Count - 1

                        ' Each source row is imported and marked Added so that Update inserts it
                        ' with the builder's command.
                        table.ImportRow(srcTable.Rows(j))
                        table.Rows(table.Rows.Count - 1).SetAdded()
                    Next

                    ' Here Exit For sits outside the row loop, so a failed Update stops the whole
                    ' table loop and no further tables are copied.
                    Try

                        j = mdbAdapt.Update(ds, SrcFName)
                        mdbAdapt = Nothing
                    Catch ex1 As Exception
                        DBtoMDB = False
                        Exit For
                    End Try

                End If

                srcTable = Nothing
                table = Nothing
                mdbAdapt = Nothing
                dbAdapt = Nothing
                olecb = Nothing
            End If
        Next
        schemaTable = Nothing


    End Function
    ''' <summary>
    ''' Same flow as DBtoMDB, but the destination is an ODBC connection, and ELEMENTS also goes
    ''' through the adapter instead of hand-built INSERT text. It returns Nothing when every Update
    ''' succeeded.
    ''' </summary>
    Public Function DBtoMDBODBC(ByVal sC As SQLiteConnection, ByVal dC As Odbc.OdbcConnection) As String
        Dim mdbCmd As Odbc.OdbcCommand
        Dim mdbAdapt As Odbc.OdbcDataAdapter
        Dim dtm As DataTable
        Dim i As Integer
        Dim table As DataTable
        Dim j As Integer = 0
        Dim dbAdapt As SQLiteDataAdapter
        Dim restrictions(3) As String
        Dim SrcFName As String
        Dim srcTable As DataTable
        Dim ds As DataSet
        Dim olecb As Odbc.OdbcCommandBuilder
        Dim ELEMENTSSQLelm As String

        restrictions(0) = Nothing
        restrictions(1) = Nothing
        restrictions(2) = Nothing
        restrictions(3) = "Table"

        ' List of the tables.
        dtm = sC.GetSchema("Tables", restrictions)

        ' Copy each table.
        For i = 0 To dtm.Rows.Count - 1
            SrcFName = dtm.Rows(i)("TABLE_NAME")
            ' An unknown table gets no CREATE statement and is not copied.
            If SQLCreateTable(SrcFName, "ACCESS").Length = 0 Then Continue For
            If SrcFName = "ELEMENTS" Then initDBColsElement(sC)

            Try
                mdbCmd = dC.CreateCommand
                mdbCmd.CommandText = SQLCreateTable(SrcFName, "ACCESS")
                mdbCmd.ExecuteNonQuery()

            Catch ex As Exception
                mdbCmd = Nothing
            End Try

            mdbCmd = Nothing

            srcTable = New DataTable(SrcFName)
            dbAdapt = New SQLiteDataAdapter("SELECT " & SQLSelect(SrcFName, "SQLITE") & " from [" & SrcFName & "]", sC)
            dbAdapt.Fill(srcTable)
            ds = New DataSet("Data")
            mdbAdapt = New Odbc.OdbcDataAdapter("SELECT " & SQLSelect(SrcFName, "ACCESS") & " from [" & SrcFName & "]", dC)
            olecb = New Odbc.OdbcCommandBuilder(mdbAdapt)
            ' mdbCmd was set to Nothing above, so only ELEMENTS gets an explicit insert command.
            ' For the other tables InsertCommand is Nothing, and the command builder supplies the
            ' INSERT while Update runs.
            If SrcFName = "ELEMENTS" Then
                mdbCmd = olecb.GetInsertCommand
            End If
            mdbAdapt.InsertCommand = mdbCmd
            mdbAdapt.FillSchema(ds, SchemaType.Source, SrcFName)
            ' Fill puts the destination's existing rows in the table, and imported rows are added
            ' beside them.
            mdbAdapt.Fill(ds, SrcFName)

            table = ds.Tables(0)

            If SrcFName = "ELEMENTS" Then
                table.Columns(0).AutoIncrement = True
                table.Columns(0).AutoIncrementSeed = 1
                table.Columns(0).AutoIncrementStep = 1
                srcTable.Columns(0).AutoIncrement = True
                srcTable.Columns(0).AutoIncrementSeed = 1
                srcTable.Columns(0).AutoIncrementStep = 1

                ELEMENTSSQLelm = ""

                For j = 0 To srcTable.Rows.Count - 1

                    ' ImportRow copies the source values, including NUM when it is listed.
                    ' SetAdded makes Update insert every imported row.
                    table.ImportRow(srcTable.Rows(j))
                    table.Rows(table.Rows.Count - 1).SetAdded()
                Next


            Else
                table = ds.Tables(0)

                For j = 0 To srcTable.Rows.Count - 1
                    table.ImportRow(srcTable.Rows(j))

                    table.Rows(table.Rows.Count - 1).SetAdded()
                Next

            End If

            ' A failed Update does not stop the loop, unlike in DBtoMDB. The remaining tables are
            ' still copied and the error text is only recorded.
            Try

                j = mdbAdapt.Update(ds, SrcFName)
                mdbAdapt = Nothing
            Catch ex2 As Exception
                ' The message of the last failed table is returned; Nothing means every table was copied.
                DBtoMDBODBC = ex2.Message
            End Try

            srcTable = Nothing
            table = Nothing
        Next
        dtm = Nothing

    End Function
    ''' <summary>
    ''' Copies every known Access table into SQLite through adapters. Returns False and stops at the first
    ''' table whose Update fails.
    ''' </summary>
    Public Function MDBtoDB(ByVal sC As OleDbConnection, ByVal dC As SQLiteConnection) As Boolean
        Dim cmd As SQLiteCommand
        Dim dbAdapt As SQLiteDataAdapter
        Dim mdbAdapt As OleDbDataAdapter
        Dim table As DataTable

        Dim schemaTable As DataTable
        Dim i As Integer
        Dim j As Integer = 0
        Dim restrictions(3) As String
        Dim SrcFName As String
        Dim tgtTable As DataTable
        Dim ds As DataSet
        Dim olecb As SQLiteCommandBuilder

        MDBtoDB = True
        restrictions(0) = Nothing
        restrictions(1) = Nothing
        restrictions(2) = Nothing
        restrictions(3) = "Table"

        ' List of the tables.
        schemaTable = sC.GetSchema("Tables", restrictions)

        ' Copy each table.
        For i = 0 To schemaTable.Rows.Count - 1
            SrcFName = schemaTable.Rows(i)("TABLE_NAME")
            ' An unknown table gets no CREATE statement and is not copied.
            If SQLCreateTable(SrcFName, "SQLITE").Length = 0 Then Continue For

            ' The ELEMENTS column list is read from the Access side. The same names then select
            ' from Access and from the SQLite table created by SQLCreateTable.
            If SrcFName.CompareTo("ELEMENTS") = 0 Then
                initDBColsElement(sC)
            End If

            ' CREATE errors are ignored, so rows are added to a table that already exists.
            Try
                cmd = dC.CreateCommand
                cmd.CommandText = SQLCreateTable(SrcFName, "SQLITE")

                cmd.ExecuteNonQuery()
            Catch ex As Exception
                cmd = Nothing
            End Try
            cmd = Nothing

            table = New DataTable(SrcFName)
            ' The Access read uses the bracketed list and the SQLite read uses the plain one, so
            ' both tables expose the same columns.
            mdbAdapt = New OleDbDataAdapter("SELECT " & SQLSelect(SrcFName, "ACCESS") & " from [" & SrcFName & "]", sC)
            mdbAdapt.Fill(table)
            ds = New DataSet("Data")
            dbAdapt = New SQLiteDataAdapter("SELECT " & SQLSelect(SrcFName, "SQLITE") & " from [" & SrcFName & "]", dC)
            olecb = New SQLiteCommandBuilder(dbAdapt)
            ' GetInsertCommand builds the INSERT from the destination's schema. Update then runs
            ' it once for each row marked Added below.
            dbAdapt.InsertCommand = olecb.GetInsertCommand()
            dbAdapt.FillSchema(ds, SchemaType.Source, SrcFName)
            dbAdapt.Fill(ds, SrcFName)

            tgtTable = ds.Tables(0)

            ' Imported rows keep their Unchanged state from Fill. SetAdded is what makes Update
            ' insert them.
            For j = 0 To table.Rows.Count - 1
                tgtTable.ImportRow(table.Rows(j))
                tgtTable.Rows(tgtTable.Rows.Count - 1).SetAdded()
            Next
            Try
                j = dbAdapt.Update(ds, SrcFName)
            Catch ex1 As Exception
                MDBtoDB = False
                Exit For
            End Try

            table = Nothing
            tgtTable = Nothing
            dbAdapt = Nothing
            mdbAdapt = Nothing
            olecb = Nothing
        Next
        schemaTable = Nothing

    End Function

    ''' <summary>
    ''' Recreates the table structure of fS in fD over ODBC. If fS ends in ".db", it reads SQLite
    ''' and creates a new Jet file at fD. Otherwise it reads Access and writes to SQLite. In both
    ''' branches CnSk is the source and CnMSA the destination. No result is assigned, so it returns
    ''' Nothing.
    ''' </summary>
    Public Function ADOX_CREATETable(ByVal fS As String, ByVal fD As String)
        Dim CreateCat As ADOX.Catalog
        Dim CnSk As System.Data.Odbc.OdbcConnection
        Dim CnMSA As System.Data.Odbc.OdbcConnection
        Dim MSACmd As System.Data.Odbc.OdbcCommand
        Dim SKCmd As System.Data.Odbc.OdbcCommand
        Dim MyDataReader As System.Data.Odbc.OdbcDataReader
        Dim oTable As ADOX.Table
        Dim TableName As String
        Dim tbLength As Long
        Dim table_name As String
        Dim col As ADOX.Column

        Dim f() As String = {fS, fD}
        ' The extension is taken from the last "." in the path. For example "base.db" gives
        ' ".DB".
        Dim ext As String = UCase(Mid(f(0), InStrRev(f(0), ".", -1, CompareMethod.Binary)))

        If ext = ".DB" Then
            ' SQLite is reached through the SQLite3 ODBC driver. The provider name placed in the
            ' string is what TableCreate and FieldsAdd look for.
            CnSk = New System.Data.Odbc.OdbcConnection("Provider=" & SQLiteProviderName & ";Driver=SQLite3 ODBC Driver;Database=" & f(0))
            CnSk.Open()
            CreateCat = New ADOX.Catalog
            CreateCat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & f(1))
            CreateCat = Nothing

            CnMSA = New System.Data.Odbc.OdbcConnection("Driver={Microsoft Access Driver (*.mdb)};DBQ=" & f(1))
            CnMSA.Open()
        Else
            CnMSA = New System.Data.Odbc.OdbcConnection("Provider=" & SQLiteProviderName & ";Driver=SQLite3 ODBC Driver;Database=" & f(1))
            CnMSA.Open()

            CnSk = New System.Data.Odbc.OdbcConnection("Driver={Microsoft Access Driver (*.mdb)};DBQ=" & f(0))
            CnSk.Open()
        End If

        ' The catalog is bound to the source connection string, and Refresh loads its current
        ' tables.
        CreateCat = New ADOX.Catalog
        CreateCat.ActiveConnection = CnSk.ConnectionString
        CreateCat.Tables.Refresh()


        For Each oTable In CreateCat.Tables
            ' Only entries of type "TABLE" are rebuilt, and sqlite_sequence is left out in any
            ' case.
            If LCase(oTable.Name) <> "sqlite_sequence" And oTable.Type = "TABLE" Then
                table_name = ""
                For Each col In oTable.Columns()

                    ' Each column adds four comma-terminated slots: name, defined size, an empty
                    ' slot and a type letter. For example, CODE of size 255 and type adVarWChar
                    ' gives "CODE,255,,S,". From a ".db" source, sizes over
                    ' DBTableStructure.VarcharToStringLimit become "M". Types that FieldType2 does
                    ' not map give an empty letter, which the later helpers treat like "S".
                    table_name = table_name & col.Name & "," & col.DefinedSize & ",," & IIf(ext = ".DB" And col.DefinedSize > DBTableStructure.VarcharToStringLimit, "M", FieldType2(col.Type)) & ","

                Next

                TableCreate(CnMSA, oTable.Name, table_name)
            End If
        Next
        CreateCat = Nothing

    End Function
    ''' <summary>
    ''' For an Access destination, which lacks SQLiteProviderName, an empty ADOX table named t is
    ''' appended first. FieldsAdd then adds the columns. For SQLite, FieldsAdd issues the whole
    ''' CREATE TABLE. The connection is closed and reopened before returning, so it stays open for
    ''' the next table in ADOX_CREATETable.
    ''' </summary>
    Public Function TableCreate(ByVal c As System.Data.Odbc.OdbcConnection, ByVal t As String, ByVal sc As String) As Boolean
        Dim CreateCat As New ADOX.Catalog
        Dim oTable As New ADOX.Table
        If c.ConnectionString.IndexOf(SQLiteProviderName) < 0 Then
            CreateCat.ActiveConnection = c.ConnectionString
            oTable.Name = t
            oTable.ParentCatalog = CreateCat
            CreateCat.Tables.Append(oTable)
            CreateCat.Tables.Refresh()
            CreateCat.ActiveConnection = c.ConnectionString

        End If
        TableCreate = FieldsAdd(c, t, sc)
        oTable = Nothing
        CreateCat = Nothing
        c.Close()
        c.Open()
    End Function
    ''' <summary>
    ''' Reads sc in groups of four: name, size, an unread slot and a type letter. For Access it
    ''' appends ADOX columns to table t. For SQLite it builds a single CREATE TABLE. For example,
    ''' "CODE,255,,S,NUM,4,,A" gives "CREATE TABLE t(CODE VARCHAR(255),NUM INTEGER PRIMARY KEY
    ''' AUTOINCREMENT)".
    ''' </summary>
    Public Function FieldsAdd(ByVal c As System.Data.Odbc.OdbcConnection, ByVal t As String, ByVal sc As String) As Boolean
        'Résumé : Ajout de colonnes dans une table
        'séparateurs : ,
        Dim CreateCat As New ADOX.Catalog
        Dim Column As ADOX.Column
        Dim rs As New System.Data.Odbc.OdbcCommand
        Dim t_Col() As String
        Dim L As Integer
        Dim Lch As String
        Dim oTable As ADOX.Table

        FieldsAdd = False
        ' A missing connection returns False before any work is done.
        If c Is Nothing Then Exit Function
        ' From here on, a failing statement is skipped and execution goes on with the next one.
        ' Because of that, reaching the end and returning True does not show that every column was
        ' added.
        On Error Resume Next
        CreateCat.ActiveConnection = c.ConnectionString
        If c.ConnectionString.IndexOf(SQLiteProviderName) < 0 Then
            oTable = CreateCat.Tables(t)
            ' For Access, the table must already exist in the catalog. TableCreate appends it
            ' first, and if it is not found the function returns False.
            If oTable Is Nothing Then
                CreateCat = Nothing
                On Error GoTo 0
                Exit Function
            End If
        End If
        Lch = ""
        ' récupération de tous les champs
        t_Col = Split(sc, ",")
        ' Ajout des champs
        For L = LBound(t_Col) To UBound(t_Col) Step 4
            Column = New ADOX.Column
            Column.ParentCatalog = CreateCat
            Column.Name = t_Col(L)
            ' The SQL text is built for every column, but only the SQLite branch below uses it.
            Lch = Lch & t_Col(L) & " " & FieldTypeString(t_Col(L + 3), t_Col(L + 1)) & ","
            Column.Type = FieldType(t_Col(L + 3))
            ' "A" marks an autoincrement column. FieldType maps it to the integer type, and this
            ' property adds the counting.
            If t_Col(L + 3) = "A" Then
                Column.Properties("Autoincrement").Value = True
            End If
            Column.DefinedSize = Val(t_Col(L + 1))
            ' Every type except "B" is made nullable and allowed zero-length text.
            If t_Col(L + 3) <> "B" Then
                Column.Properties("Nullable").Value = True
                Column.Properties("Jet OLEDB:Allow Zero Length").Value = True
                Column.Properties.Refresh()
            End If

            ' For Access each column is appended to the catalog table. For SQLite the columns
            ' exist only in Lch until the CREATE below.
            If c.ConnectionString.IndexOf(SQLiteProviderName) < 0 Then
                Column.ParentCatalog = CreateCat
                CreateCat.Tables(t).Columns.Append(Column, ADOX.DataTypeEnum.adVarWChar)
            End If
            Column = Nothing
        Next
        If c.ConnectionString.IndexOf(SQLiteProviderName) > 0 Then
            ' Drops the comma left after the last column definition.
            Lch = Left(Lch, Len(Lch) - 1)
            rs.Connection = c
            rs.CommandText = "CREATE TABLE " & t & "(" & Lch & ")"
            rs.ExecuteNonQuery()
            rs = Nothing
        Else
            CreateCat.Tables(t).Columns.Refresh()
        End If

        FieldsAdd = True
        CreateCat = Nothing

        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Maps an ADOX column type code to the one-letter code used in the field spec. The codes 135
    ''' and 128 also map to "D" and "M". Any other code leaves the result as Nothing, which becomes
    ''' an empty letter when concatenated.
    ''' </summary>
    Public Function FieldType2(ByVal tcode As Integer) As String
        Select Case tcode
            Case ADOX.DataTypeEnum.adVarWChar : FieldType2 = "S"
            Case ADOX.DataTypeEnum.adInteger : FieldType2 = "I"
            Case ADOX.DataTypeEnum.adDouble : FieldType2 = "F"
            Case ADOX.DataTypeEnum.adDate, 135 : FieldType2 = "D"
            Case 128, ADOX.DataTypeEnum.adLongVarWChar : FieldType2 = "M"
        End Select
    End Function

    ''' <summary>
    ''' Gives the SQL column type used in a SQLite CREATE TABLE. "S" and "" use the given length,
    ''' and "M" is fixed at 4000. For example, ("S","50") gives "VARCHAR(50)" and ("M","0") gives
    ''' "VARCHAR(4000)". An unknown letter gives "".
    ''' </summary>
    Public Function FieldTypeString(ByVal tstring As String, ByVal tlen As String) As String
        'preparation d'un champs
        FieldTypeString = ""
        Select Case tstring
            Case "S", "", "M" : FieldTypeString = "VARCHAR(" & IIf(tstring = "M", "4000", tlen) & ")"
            Case "I" : FieldTypeString = "INTEGER"
            Case "A" : FieldTypeString = "INTEGER PRIMARY KEY AUTOINCREMENT"
            Case "F" : FieldTypeString = "DOUBLE"
            Case "D" : FieldTypeString = "DATETIME"
            Case "B" : FieldTypeString = "BOOLEAN"
        End Select
    End Function
    ''' <summary>
    ''' Maps a type letter to an ADOX type code for the Access path. "A" shares the integer code and
    ''' gets its autoincrement in FieldsAdd. An unknown letter returns 0.
    ''' </summary>
    Public Function FieldType(ByVal tstring As String) As Integer
        FieldType = 0
        Select Case tstring
            Case "S", "" : FieldType = ADOX.DataTypeEnum.adVarWChar
            Case "I", "A" : FieldType = ADOX.DataTypeEnum.adInteger
            Case "F" : FieldType = ADOX.DataTypeEnum.adDouble
            Case "D" : FieldType = ADOX.DataTypeEnum.adDate
            Case "M" : FieldType = ADOX.DataTypeEnum.adLongVarWChar
            Case "B" : FieldType = ADOX.DataTypeEnum.adBoolean
        End Select
    End Function
End Class
