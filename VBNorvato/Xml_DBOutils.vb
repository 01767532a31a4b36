' Exports tables of an OLE DB database into XML files, driven by an XML configuration file.
' DBToXml opens the configuration, reads its export element into XmlExportInfo, and turns its
' folders into paths based on the configuration file's own folder. For each listed table, it finds
' the matching table element under database and parses it into an XmlTableInfo. It then runs the
' SELECT that XmlTableInfo builds and writes one row element per record into a file made from an
' inline template or a model file. With a group column, each distinct group value gets its own
' subfolder and file. XmlImportInfo parses an import element in the same style, navigating the XML
' with CD and reading attributes.
Imports System.Data.OleDb
Imports System.IO


''' <summary>
''' Holds the settings of an import element: provider, data source and, for each numbered child i1
''' to iN, four folder or file values kept in parallel arrays indexed from 0.
''' </summary>
Public Class XmlImportInfo
    Public DataSource As String
    Public DataSourceRelative As Boolean
    Public Provider As String
    ''' <summary>
    ''' Count of sources read from the nb attribute; it stays 0 when the attribute is empty, so the
    ''' loop in New reads no i children.
    ''' </summary>
    Public nbSource As Integer = 0
    ''' <summary>
    ''' The four arrays are parallel: entry k belongs to child element i(k+1).
    ''' </summary>
    Public localDossierExternes() As String
    Public localDossier() As String
    Public deviceDossier() As String
    Public fichierSource() As String


    ''' <summary>
    ''' Parses the XML of one element; an element whose outer XML does not begin with &lt;import
    ''' leaves every array Nothing and the other fields at their defaults.
    ''' </summary>
    Public Sub New(ByVal xmlCode As String)

        Dim Index As Integer
        Dim tmpStr As String

        Dim myXmlInfo As XmlInfo = New XmlInfo(xmlCode)
        If myXmlInfo.OuterXmlValue("").Substring(0, 7).CompareTo("<import") = 0 Then
            Provider = myXmlInfo.Attribute("provider")
            ' Moving into datasource and back with CD("..") keeps the following Attribute reads on
            ' the import element; relatif="1" marks the path as relative and any other value as
            ' absolute.
            If myXmlInfo.CD("datasource") Then
                DataSource = myXmlInfo.Value
                If myXmlInfo.Attribute("relatif").CompareTo("1") = 0 Then
                    DataSourceRelative = True
                Else
                    DataSourceRelative = False
                End If
                myXmlInfo.CD("..")
            End If
            tmpStr = myXmlInfo.Attribute("nb")
            If tmpStr <> "" Then
                ' A non-numeric nb makes Convert.ToInt32 throw, which leaves New.
                nbSource = Convert.ToInt32(tmpStr)
            End If
            For Index = 1 To nbSource
                If myXmlInfo.CD("i" & Index.ToString) Then
                    ' Arrays are resized to the index of the child found, not to a running count,
                    ' so with nb="3" and only i1 and i3 present the arrays get three entries and
                    ' entry 1 stays Nothing.
                    ReDim Preserve deviceDossier(Index - 1), localDossier(Index - 1), fichierSource(Index - 1), localDossierExternes(Index - 1)
                    deviceDossier(Index - 1) = myXmlInfo.Attribute("deviceDossier")
                    localDossier(Index - 1) = myXmlInfo.Attribute("localDossier")
                    fichierSource(Index - 1) = myXmlInfo.Attribute("fichier")
                    localDossierExternes(Index - 1) = myXmlInfo.Attribute("localDossierExternes")
                    myXmlInfo.CD("..")
                End If
            Next
        Else
            deviceDossier = Nothing
            localDossier = Nothing
            fichierSource = Nothing
            localDossierExternes = Nothing
        End If

    End Sub

End Class

''' <summary>
''' Holds the settings of an export element as written in the file; LoadParams in DBToXml later
''' rewrites several of these fields into full paths.
''' </summary>
Public Class XmlExportInfo
    Public DataSource As String
    Public DataSourceRelative As Boolean
    Public Provider As String
    Public Tables() As String
    Public DossierModeles As String
    Public DeviceModeles As String
    Public localDossier As String
    Public localDossierExternes As String
    Public LDExternesRelatif As Boolean
    Public deviceDossier As String
    Public localDossierData As String
    Public deviceDossierData As String


    Public Sub New(ByVal xmlCode As String)

        Dim tmpStr As String

        Dim myXmlInfo As XmlInfo = New XmlInfo(xmlCode)
        If myXmlInfo.OuterXmlValue("").Substring(0, 7).CompareTo("<export") = 0 Then
            Provider = myXmlInfo.Attribute("provider")
            If myXmlInfo.CD("datasource") Then
                DataSource = myXmlInfo.Value
                If myXmlInfo.Attribute("relatif").CompareTo("1") = 0 Then
                    DataSourceRelative = True
                Else
                    DataSourceRelative = False
                End If
                myXmlInfo.CD("..")
            End If
            tmpStr = myXmlInfo.Attribute("tables")
            If tmpStr <> "" Then
                ' The list is split on commas with no trimming, so tables="a, b" yields "a" and "
                ' b".
                Tables = tmpStr.Split(",".ToCharArray())
            Else
                Tables = Nothing
            End If
            DossierModeles = myXmlInfo.Attribute("localModeles")
            localDossier = myXmlInfo.Attribute("localDossier")
            If myXmlInfo.CD("localDossierExternes") Then
                localDossierExternes = myXmlInfo.Value
                ' LDExternesRelatif turns True only for relatif="1"; otherwise it keeps its
                ' default False.
                If myXmlInfo.Attribute("relatif") = "1" Then LDExternesRelatif = True
                myXmlInfo.CD("..")
            End If
            deviceDossier = myXmlInfo.Attribute("deviceDossier")
            ' Default data folder on the device is deviceDossier plus "data\"; LoadParams replaces
            ' it when the configuration has a database element.
            deviceDossierData = myXmlInfo.Attribute("deviceDossier") & "data\"
            DeviceModeles = myXmlInfo.Attribute("deviceModeles")
        Else
            Tables = Nothing
        End If

    End Sub

End Class

''' <summary>
''' Describes one table element: the SQL source (name, where, order, group), the output file and
''' folder, and per column the XML name, the database column and an optional folder of external
''' files, in three parallel arrays of nbCols entries.
''' </summary>
Public Class XmlTableInfo
    Public name As String = ""
    Public XmlFile As String = ""
    Public dossier As String = ""
    Public order As String = ""
    Public groupBy As String = ""
    Public numAuto As String = ""
    Public modele As String = ""
    Public where As String = ""
    ''' <summary>
    ''' Each array starts with one empty entry, so after the empty constructor, or for a table with
    ''' no row element, the arrays have length 1 while nbCols is 0; nbCols, not the array length,
    ''' gives the column count.
    ''' </summary>
    Public colXName() As String = New String(0) {""}
    Public colBName() As String = New String(0) {""}
    Public colXDossier() As String = New String(0) {""}
    Public nbCols As Integer

    ''' <summary>
    ''' Leaves every field at its default, so nbCols is 0 and REQ_Select returns "".
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Parses a table element; columns are the children of its row element, read in document order
    ''' through CDFirstChild and CDNextChild.
    ''' </summary>
    Public Sub New(ByVal xmlCode As String)

        Dim Index As Integer
        Dim zeXmlInfo As XmlInfo = New XmlInfo(xmlCode)
        If zeXmlInfo.OuterXmlValue("").Substring(0, 6).CompareTo("<table") = 0 Then
            name = zeXmlInfo.Attribute("name")
            XmlFile = zeXmlInfo.Attribute("xmlfile")
            modele = zeXmlInfo.Attribute("modele")
            groupBy = zeXmlInfo.Attribute("group")
            dossier = zeXmlInfo.Attribute("dossier")
            order = zeXmlInfo.Attribute("order")
            where = zeXmlInfo.Attribute("where")
            ' The row element's numauto attribute names the database column used as row number;
            ' when it is empty, ExportTable numbers rows itself.
            If zeXmlInfo.CD("row") Then
                numAuto = zeXmlInfo.Attribute("numauto")
                nbCols = 0
                ' A negative result means row has no children, which leaves nbCols at 0.
                Index = zeXmlInfo.CDFirstChild
                If Index >= 0 Then
                    ReDim Preserve colXName(nbCols), colBName(nbCols), colXDossier(nbCols)
                    colXName(nbCols) = zeXmlInfo.Attribute("name")
                    colXDossier(nbCols) = zeXmlInfo.Attribute("dossier")
                    ' The column child's text is the database column name, while its name
                    ' attribute is the name written to the XML output.
                    colBName(nbCols) = zeXmlInfo.Value
                    nbCols += 1
                    Do While zeXmlInfo.CDNextChild >= 0
                        ReDim Preserve colXName(nbCols), colBName(nbCols), colXDossier(nbCols)
                        colXName(nbCols) = zeXmlInfo.Attribute("name")
                        colBName(nbCols) = zeXmlInfo.Value
                        colXDossier(nbCols) = zeXmlInfo.Attribute("dossier")
                        nbCols += 1
                    Loop
                End If
            Else
                nbCols = 0
            End If
        Else
            ' A non-table element leaves the arrays Nothing, so callers must check nbCols before
            ' indexing them.
            nbCols = 0
            colXName = Nothing
            colBName = Nothing
            colXDossier = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Builds the SELECT for this table, or "" when there are no columns. Example: columns A and B,
    ''' numAuto Id, group G, table T, no order or where gives "SELECT  [A] , [B] , [Id] AS NUMAUTO ,
    ''' [G] AS CGB  FROM T Order By [G] ASC,  [Id] ".
    ''' </summary>
    Public Function REQ_Select() As String

        Dim tmpReqSelect As String
        Dim ind As Integer
        Dim tmpReqOrder As String
        Dim reqWhere As String
        Dim reqGroupBy As String

        If nbCols <= 0 Then
            Return ""
        End If
        tmpReqSelect = ""
        For ind = 0 To nbCols - 1
            tmpReqSelect = tmpReqSelect & ", [" & colBName(ind) & "] "
        Next
        ' Drops the leading comma of the first ", [col] " piece.
        tmpReqSelect = tmpReqSelect.Substring(1)
        tmpReqOrder = order
        If numAuto <> "" Then
            ' The aliases NUMAUTO and CGB are the names ExportTable reads from the data reader, so
            ' both sides must stay in step.
            tmpReqSelect = tmpReqSelect & ", [" & numAuto & "] AS NUMAUTO "
            If tmpReqOrder <> "" Then
                tmpReqOrder = tmpReqOrder & ", [" & numAuto & "] "
            Else
                tmpReqOrder = " [" & numAuto & "] "
            End If
        End If
        If groupBy <> "" Then
            tmpReqSelect = tmpReqSelect & ", [" & groupBy & "] AS CGB "
            If tmpReqOrder <> "" Then
                ' The group column goes first in the order so rows of one group arrive together;
                ' ExportTable recreates the group's file at each change of group value, so a group
                ' split across the result would lose its earlier rows.
                tmpReqOrder = "[" & groupBy & "] ASC, " & tmpReqOrder
            Else
                tmpReqOrder = " [" & groupBy & "] "
            End If
        End If
        If where <> "" Then
            ' The where text and the table name go into the SQL as written, without brackets; when
            ' where is empty, reqWhere stays Nothing, which concatenates as an empty string.
            reqWhere = " Where " & where
        End If
        If tmpReqSelect <> "" Then
            tmpReqSelect = "SELECT " & tmpReqSelect
        End If
        If tmpReqOrder <> "" Then
            tmpReqOrder = " Order By " & tmpReqOrder
        End If
        Return tmpReqSelect & " FROM " & name & reqWhere & tmpReqOrder

    End Function

End Class

''' <summary>
''' Runs an export described by one configuration file: the constructor opens it and loads the
''' export settings, then Export or ExportTable writes the tables. The configuration XmlInfo is
''' shared by every call, and ExportTable moves it back to the root before each use.
''' </summary>
Public Class DBToXml

    ''' <summary>
    ''' XML declaration put before the inline template when no model file is used.
    ''' </summary>
    Private Const infos As String = "<?xml version=""1.0"" encoding=""utf-8""?>"
    ''' <summary>
    ''' True once the configuration file opened; OpenConnection sets it back to False when the
    ''' database cannot be opened.
    ''' </summary>
    Private opened As Boolean
    Private myFileInfo As XmlInfo = New XmlInfo
    Private myFileInfoName As String
    Private myFileInfoDir As String
    ''' <summary>
    ''' Rebuilt from ExportInfo at the start of each ExportTable call.
    ''' </summary>
    Private StrConn As String
    Private myConn As OleDbConnection
    Public ExportInfo As XmlExportInfo


    ''' <summary>
    ''' LoadParams runs only when the file opened; otherwise ExportInfo stays Nothing, which Export
    ''' checks.
    ''' </summary>
    Public Sub New(ByVal srcfile As String)

        opened = myFileInfo.OpenFile(srcfile)
        If opened Then
            myFileInfoName = srcfile
            LoadParams()
        End If

    End Sub

    ''' <summary>
    ''' Opens a new connection from StrConn; a failure is caught and recorded only in opened, so the
    ''' caller still holds a connection object.
    ''' </summary>
    Private Sub OpenConnection()

        myConn = New OleDbConnection(StrConn)
        Try
            myConn.Open()
        Catch ex As Exception
            opened = False
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether the configuration opened and no connection attempt has failed since.
    ''' </summary>
    Public Function Open() As Boolean

        Return opened

    End Function

    Public Function Export() As String

        Dim Index As Integer

        ' ExportInfo is Nothing when the configuration file did not open, and Tables is Nothing
        ' when the export element has no tables attribute. Per-table results are not checked, so
        ' a return of "" means only that Tables was non-empty.
        If ExportInfo IsNot Nothing AndAlso ExportInfo.Tables IsNot Nothing AndAlso ExportInfo.Tables.Length > 0 Then
            ' Each name from the tables attribute is exported in turn, each with its own
            ' connection.
            For Index = 0 To ExportInfo.Tables.Length - 1
                ExportTable(ExportInfo.Tables(Index))
            Next
            Return ""
        End If

        Return "Export impossible"

    End Function

    ''' <summary>
    ''' Exports the table whose element under database has its name equal to Nom, returning False on
    ''' the first failure. Output goes under localDossierData plus the table's dossier, as one file
    ''' or, with a group column, one subfolder and file per group value. Each record becomes a row
    ''' element with a numauto attribute and one col element per configured column, and the table
    ''' element's numauto is then set one past the highest row number.
    ''' </summary>
    Public Function ExportTable(ByVal Nom As String) As Boolean

        Dim indTable As Integer
        Dim StrSql As String

        ' The data source here is already absolute when it was marked relative, since LoadParams
        ' joined it to the configuration folder.
        StrConn = "Provider=" & ExportInfo.Provider & "; Data Source=" & ExportInfo.DataSource
        OpenConnection()

        ' Starting at the root makes the lookup independent of where an earlier call left the
        ' shared configuration position.
        myFileInfo.CD("\")
        myFileInfo.CD("database")
        If Not myFileInfo.findTagWith("name", Nom) Then
            myConn.Close()
            Return False
        End If

        ' The table element's outer XML is parsed on its own, so XmlTableInfo never moves the
        ' shared configuration position.
        Dim myTableInfo As XmlTableInfo = New XmlTableInfo(myFileInfo.OuterXmlValue(""))
        If myTableInfo.nbCols <= 0 Then
            myConn.Close()
            Return False
        End If

        ' From here dossier is a full folder path; file names are appended to it directly, so it
        ' has to end with a backslash.
        myTableInfo.dossier = ExportInfo.localDossierData & myTableInfo.dossier

        StrSql = myTableInfo.REQ_Select

        ' The output folder and its parents are created before any file is written.
        If PC_CreateDirectory(myTableInfo.dossier) = False Then
            Return False
        End If
        If myTableInfo.XmlFile = "" Or myTableInfo.dossier = "" Then Return False

        Dim tmpCode As String

        If myTableInfo.groupBy = "" Then
            tmpCode = myTableInfo.dossier & myTableInfo.XmlFile
            ' The file is rebuilt on each run, either from the inline root/table template or as a
            ' copy of the model file, replacing any earlier output; it must contain a table
            ' element, which the next steps enter.
            If ExportInfo.DossierModeles = "" Or myTableInfo.modele = "" Then
                PC_CreateFile(infos & "<root>" & _
                                "<table name=""" & Nom & """></table></root>", "text", tmpCode, True)
            Else
                PC_CreateFile(ExportInfo.DossierModeles & myTableInfo.modele, "fichier", tmpCode, True)
            End If
            Dim myXmlInfo As XmlInfo = New XmlInfo
            If myXmlInfo.OpenFile(tmpCode) = False Then
                myConn.Close()
                Return False
            End If
            If myXmlInfo.CD("table") = False Then
                myConn.Close()
                Return False
            End If

            Dim tmpInt As Integer
            Dim myCommand1 As OleDbCommand
            Dim myOleReader1 As OleDbDataReader = Nothing
            ' With a numauto column, the database value becomes each row's numauto.
            If myTableInfo.numAuto <> "" Then
                myCommand1 = New OleDbCommand(StrSql, myConn)
                Try
                    tmpInt = 0
                    myOleReader1 = myCommand1.ExecuteReader()
                    While myOleReader1.Read()
                        ' A NUMAUTO value that Convert.ToInt32 cannot parse throws, and the Catch
                        ' returns False.
                        If myXmlInfo.MDCD("row", "", "numauto", myOleReader1("NUMAUTO").ToString) Then
                            ' Values 3, 7 and 5 leave tmpInt at 7, so the table's numauto becomes
                            ' 8.
                            If Convert.ToInt32(myOleReader1("NUMAUTO").ToString) > tmpInt Then
                                tmpInt = Convert.ToInt32(myOleReader1("NUMAUTO").ToString)
                            End If
                            For indTable = 0 To myTableInfo.nbCols - 1
                                ' Each col element holds the column value as text with a name
                                ' attribute from the configuration; a database null becomes an
                                ' empty string.
                                myXmlInfo.MD("col", myOleReader1(myTableInfo.colBName(indTable)).ToString, "name", myTableInfo.colXName(indTable), False)
                                If myTableInfo.colXDossier(indTable) <> "" Then
                                    ' The column value is taken as a file name. It is looked
                                    ' up under localDossierExternes plus the column's folder
                                    ' and copied into the table folder under the same name,
                                    ' replacing the copy of an earlier run.
                                    If File.Exists(ExportInfo.localDossierExternes & myTableInfo.colXDossier(indTable) & myOleReader1(myTableInfo.colBName(indTable)).ToString) Then
                                        File.Copy(ExportInfo.localDossierExternes & myTableInfo.colXDossier(indTable) & myOleReader1(myTableInfo.colBName(indTable)).ToString, myTableInfo.dossier & myOleReader1(myTableInfo.colBName(indTable)).ToString, True)
                                    End If
                                End If
                            Next
                            ' Saved after every row; CD("..") then returns to the table element so
                            ' the next MDCD adds a sibling row.
                            myXmlInfo.SaveXInfo()
                            myXmlInfo.CD("..")
                        End If
                        ' Sleep(0) gives up the rest of the thread's time slice once per record.
                        System.Threading.Thread.Sleep(0)
                    End While
                    myOleReader1.Close()
                    ' The table's numauto is one past the highest value read, or 1 when the query
                    ' returned no rows.
                    tmpInt += 1
                    myXmlInfo.Attribute("numauto") = tmpInt.ToString
                Catch ex As Exception
                    If myOleReader1 IsNot Nothing Then myOleReader1.Close()
                    myConn.Close()
                    Return False
                End Try
            Else
                myCommand1 = New OleDbCommand(StrSql, myConn)
                Try
                    myOleReader1 = myCommand1.ExecuteReader()
                    ' Without a numauto column, rows are numbered 1, 2, 3 in read order, so three
                    ' records give the table numauto 4.
                    tmpInt = 0
                    While myOleReader1.Read()
                        tmpInt += 1
                        If myXmlInfo.MDCD("row", "", "numauto", tmpInt.ToString, False) Then
                            For indTable = 0 To myTableInfo.nbCols - 1
                                myXmlInfo.MD("col", myOleReader1(myTableInfo.colBName(indTable)).ToString, "name", myTableInfo.colXName(indTable), False)
                                If myTableInfo.colXDossier(indTable) <> "" Then
                                    If File.Exists(ExportInfo.localDossierExternes & myTableInfo.colXDossier(indTable) & myOleReader1(myTableInfo.colBName(indTable)).ToString) Then
                                        File.Copy(ExportInfo.localDossierExternes & myTableInfo.colXDossier(indTable) & myOleReader1(myTableInfo.colBName(indTable)).ToString, myTableInfo.dossier & myOleReader1(myTableInfo.colBName(indTable)).ToString, True)
                                    End If
                                End If
                            Next
                            myXmlInfo.SaveXInfo()
                            myXmlInfo.CD("..")
                        End If
                        System.Threading.Thread.Sleep(0)
                    End While
                    myOleReader1.Close()
                    tmpInt += 1
                    myXmlInfo.Attribute("numauto") = tmpInt.ToString
                Catch ex As Exception
                    If myOleReader1 IsNot Nothing Then myOleReader1.Close()
                    myConn.Close()
                    Return False
                End Try
                myXmlInfo = Nothing
            End If
            myCommand1 = Nothing
            myOleReader1 = Nothing

        Else
            ' Grouped export requires a row child in the configuration table element; this leaves
            ' the shared configuration position inside it until the next call resets it at the
            ' root.
            If myFileInfo.CD("row") = False Then
                myConn.Close()
                Return False
            End If

            Dim tmpInt As Integer
            Dim tmpGroup As String = ""
            Dim myCommand1 As OleDbCommand
            Dim myOleReader1 As OleDbDataReader = Nothing
            ' Grouped export with a numauto column: one file per group, each keeping the highest
            ' value of its own rows.
            If myTableInfo.numAuto <> "" Then
                myCommand1 = New OleDbCommand(StrSql, myConn)
                Dim tmpInfo2 As XmlInfo = Nothing
                Try
                    myOleReader1 = myCommand1.ExecuteReader()
                    While myOleReader1.Read()
                        Dim tmpString As String
                        tmpString = myOleReader1("CGB").ToString
                        ' Comparing a String to Nothing is also True for "", so a row whose group
                        ' value is empty, a database null included, stops the export with False.
                        ' This also ensures the first row differs from the initial empty tmpGroup
                        ' and opens the first file.
                        If tmpString = Nothing Then
                            myConn.Close()
                            Return False
                        ElseIf tmpString <> tmpGroup Then
                            ' Before switching groups, the previous group's file gets numauto set
                            ' to its highest value plus one, and the counter restarts at 0.
                            If tmpInfo2 IsNot Nothing Then
                                tmpInt += 1
                                tmpInfo2.Attribute("numauto") = tmpInt.ToString
                                tmpInfo2 = Nothing
                                tmpInt = 0
                            End If
                            tmpGroup = tmpString
                            ' The group value is used as a subfolder name under dossier;
                            ' PC_CreateFile creates the missing folders before writing.
                            tmpCode = myTableInfo.dossier & tmpGroup & "\" & myTableInfo.XmlFile
                            If ExportInfo.DossierModeles = "" Or myTableInfo.modele = "" Then
                                PC_CreateFile(infos & "<root>" & _
                                              "<table name=""" & Nom & """></table></root>", "text", tmpCode, True)
                            Else
                                PC_CreateFile(ExportInfo.DossierModeles & myTableInfo.modele, "fichier", tmpCode, True)
                            End If
                            tmpInfo2 = New XmlInfo
                            tmpInfo2.OpenFile(tmpCode)
                            tmpInfo2.CD("table")
                        End If
                        ' Rows (A, 2), (A, 5), (B, 1) give group A the numauto 6 and group B the
                        ' numauto 2.
                        If tmpInfo2.MDCD("row", "", "numauto", myOleReader1("NUMAUTO").ToString) Then
                            ' This keeps the highest value of the group, whatever the configured
                            ' order of the rows.
                            tmpInt = Math.Max(tmpInt, Convert.ToInt32(myOleReader1("NUMAUTO")))
                            For indTable = 0 To myTableInfo.nbCols - 1
                                ' External files are copied into the group's own subfolder, beside
                                ' its XML file.
                                tmpInfo2.MD("col", myOleReader1(myTableInfo.colBName(indTable)).ToString, "name", myTableInfo.colXName(indTable), True)
                                If myTableInfo.colXDossier(indTable) <> "" Then
                                    If File.Exists(ExportInfo.localDossierExternes & myTableInfo.colXDossier(indTable) & myOleReader1(myTableInfo.colBName(indTable)).ToString) Then
                                        File.Copy(ExportInfo.localDossierExternes & myTableInfo.colXDossier(indTable) & myOleReader1(myTableInfo.colBName(indTable)).ToString, myTableInfo.dossier & tmpGroup & "\" & myOleReader1(myTableInfo.colBName(indTable)).ToString, True)
                                    End If
                                End If
                            Next
                            tmpInfo2.SaveXInfo()
                            tmpInfo2.CD("..")
                        Else
                            myConn.Close()
                            Return False
                        End If
                        System.Threading.Thread.Sleep(0)
                    End While
                    myOleReader1.Close()
                    ' The last group is finished here, since no later change of group value closes
                    ' it inside the loop.
                    tmpInt += 1
                    If tmpInfo2 IsNot Nothing Then
                        tmpInfo2.Attribute("numauto") = tmpInt.ToString
                    End If
                    tmpInfo2 = Nothing
                Catch ex As Exception
                    If myOleReader1 IsNot Nothing Then myOleReader1.Close()
                    myConn.Close()
                    Return False
                End Try
            Else
                ' Grouped export without a numauto column: each group's rows are numbered from 1,
                ' so groups of two rows and one row get numauto 3 and 2.
                myCommand1 = New OleDbCommand(StrSql, myConn)
                Dim tmpInfo2 As XmlInfo = Nothing
                tmpInt = 0
                Try
                    myOleReader1 = myCommand1.ExecuteReader()
                    While myOleReader1.Read()
                        Dim tmpString As String
                        tmpString = myOleReader1("CGB").ToString
                        If tmpString = Nothing Then
                            myConn.Close()
                            Return False
                        ElseIf tmpString <> tmpGroup Then
                            If tmpInfo2 IsNot Nothing Then
                                tmpInt += 1
                                tmpInfo2.Attribute("numauto") = tmpInt.ToString
                                tmpInfo2 = Nothing
                                tmpInt = 0
                            End If
                            tmpGroup = tmpString
                            tmpCode = myTableInfo.dossier & tmpGroup & "\" & myTableInfo.XmlFile
                            If ExportInfo.DossierModeles = "" Or myTableInfo.modele = "" Then
                                PC_CreateFile(infos & "<root>" & _
                                              "<table name=""" & Nom & """></table></root>", "text", tmpCode, True)
                            Else
                                PC_CreateFile(ExportInfo.DossierModeles & myTableInfo.modele, "fichier", tmpCode, True)
                            End If
                            tmpInfo2 = New XmlInfo
                            tmpInfo2.OpenFile(tmpCode)
                            tmpInfo2.CD("table")
                        End If
                        tmpInt += 1
                        If tmpInfo2.MDCD("row", "", "numauto", tmpInt.ToString) Then
                            For indTable = 0 To myTableInfo.nbCols - 1
                                tmpInfo2.MD("col", myOleReader1(myTableInfo.colBName(indTable)).ToString, "name", myTableInfo.colXName(indTable), True)
                                If myTableInfo.colXDossier(indTable) <> "" Then
                                    If File.Exists(ExportInfo.localDossierExternes & myTableInfo.colXDossier(indTable) & myOleReader1(myTableInfo.colBName(indTable)).ToString) Then
                                        File.Copy(ExportInfo.localDossierExternes & myTableInfo.colXDossier(indTable) & myOleReader1(myTableInfo.colBName(indTable)).ToString, myTableInfo.dossier & tmpGroup & "\" & myOleReader1(myTableInfo.colBName(indTable)).ToString, True)
                                    End If
                                End If
                            Next
                            tmpInfo2.SaveXInfo()
                            tmpInfo2.CD("..")
                        Else
                            myConn.Close()
                            Return False
                        End If
                        System.Threading.Thread.Sleep(0)
                    End While
                    myOleReader1.Close()
                    tmpInt += 1
                    If tmpInfo2 IsNot Nothing Then
                        tmpInfo2.Attribute("numauto") = tmpInt.ToString
                    End If
                    tmpInfo2 = Nothing
                    tmpInt = 0

                Catch ex As Exception
                    ' Only this branch shows the error in a message box before returning False.
                    MsgBox(ex.Message)
                    If myOleReader1 IsNot Nothing Then myOleReader1.Close()
                    myConn.Close()
                    Return False
                End Try
            End If
            myCommand1 = Nothing
            myOleReader1 = Nothing
        End If

        ' Closes the connection opened at the start of this call once a branch has finished.
        myConn.Close()
        myTableInfo = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Reads the export element and turns its folders into full paths based on the configuration
    ''' file's folder; it needs myFileInfoName, which the constructor sets just before calling it.
    ''' </summary>
    Public Sub LoadParams()

        myFileInfo.CD("\")
        ExportInfo = New XmlExportInfo(myFileInfo.OuterXmlValue("export"))
        ' Keeps the trailing backslash: "C:\cfg\export.xml" gives "C:\cfg\". A name with no
        ' backslash gives "", leaving the paths as written.
        myFileInfoDir = myFileInfoName.Substring(0, myFileInfoName.LastIndexOf("\") + 1)
        ExportInfo.localDossier = myFileInfoDir & ExportInfo.localDossier
        ' The external-files folder and the data source are joined to that folder only when marked
        ' relatif="1", while localDossier and the models folder are joined in every case.
        If ExportInfo.LDExternesRelatif Then
            ExportInfo.localDossierExternes = myFileInfoDir & ExportInfo.localDossierExternes
        End If
        ExportInfo.DossierModeles = myFileInfoDir & ExportInfo.DossierModeles
        If ExportInfo.DataSourceRelative Then
            ExportInfo.DataSource = myFileInfoDir & ExportInfo.DataSource
        End If
        ' The database element's dossier attribute is appended to both the local and the device
        ' folders to give the data folders used by ExportTable.
        If myFileInfo.CD("database") Then
            ExportInfo.localDossierData = ExportInfo.localDossier & myFileInfo.Attribute("dossier")
            ExportInfo.deviceDossierData = ExportInfo.deviceDossier & myFileInfo.Attribute("dossier")
            myFileInfo.CD("..")
        End If

    End Sub

    ''' <summary>
    ''' Writes dest either from text (TypeSrc "text", src is the content) or as a copy of the file
    ''' src (TypeSrc "fichier"). An existing dest is deleted first when ecraser is True, and
    ''' otherwise makes the call return False; a new dest first gets its parent folders. Any
    ''' exception gives False.
    ''' </summary>
    Private Function PC_CreateFile(ByVal src As String, ByVal TypeSrc As String, ByVal dest As String, ByVal ecraser As Boolean) As Boolean

        ' Empty src is accepted only as text, where it writes an empty file.
        If src = "" And TypeSrc <> "text" Then Return False
        If dest = "" Then Return False
        Try
            If File.Exists(dest) = True Then
                If ecraser Then
                    File.Delete(dest)
                    ' With any other TypeSrc the existing file is deleted and nothing is written,
                    ' yet the call returns True.
                    If TypeSrc = "fichier" Then
                        File.Copy(src, dest)
                        ' Exit Try skips to the final Return True.
                        Exit Try
                    Else
                        If TypeSrc = "text" Then
                            Dim MSW As System.IO.StreamWriter
                            MSW = File.CreateText(dest)
                            MSW.Write(src)
                            MSW.Flush()
                            MSW.Close()
                            MSW = Nothing
                            Exit Try
                        End If
                    End If
                Else
                    Return False
                End If
            Else
                Dim tmpDirSrv As String = ""
                Dim tmpStr2 As String = ""

                Dim tmpDirectory As String
                ' The parent folders are built level by level. "C:\a\b\f.xml" gives root "C:\"
                ' and remainder "a\b", then ensures "C:\a" and "C:\a\b" before writing. A
                ' relative dest is taken from the current folder.
                tmpDirectory = Path.GetDirectoryName(Path.GetFullPath(dest))
                ' A path that starts with two backslashes keeps "\\" as its root; otherwise the
                ' root runs through the first ":\".
                If tmpDirectory.IndexOf("\\") = 0 Then
                    tmpDirSrv = "\\"
                Else
                    tmpDirSrv = tmpDirectory.Substring(0, tmpDirectory.IndexOf(":\") + 2)
                End If
                ' When the folder is a drive root, as for dest "C:\f.xml", nothing is written and
                ' the call returns False.
                tmpDirectory = tmpDirectory.Substring(tmpDirSrv.Length)
                If tmpDirectory.LastIndexOf("\") = tmpDirectory.Length - 1 Then
                    tmpStr2 = tmpDirectory.Substring(0, tmpDirectory.LastIndexOf("\"))
                Else
                    tmpStr2 = tmpDirectory
                End If
                If tmpDirSrv <> "" And tmpStr2 <> "" Then
                    tmpDirectory = tmpDirSrv.Substring(0, tmpDirSrv.Length - 1)
                    Do While tmpStr2.IndexOf("\") >= 0
                        tmpDirectory = tmpDirectory & "\" & tmpStr2.Substring(0, tmpStr2.IndexOf("\"))
                        Try
                            If Directory.Exists(tmpDirectory) = False Then
                                Directory.CreateDirectory(tmpDirectory)
                            End If
                        Catch ex As Exception
                            Return False
                        End Try
                        tmpStr2 = tmpStr2.Substring(tmpStr2.IndexOf("\") + 1)
                    Loop
                    tmpDirectory = tmpDirectory & "\" & tmpStr2
                    Try
                        If Directory.Exists(tmpDirectory) = False Then
                            Directory.CreateDirectory(tmpDirectory)
                        End If
                    Catch ex As Exception
                        Return False
                    End Try
                    If TypeSrc = "fichier" Then
                        File.Copy(src, dest)
                    Else
                        If TypeSrc = "text" Then
                            Dim MSW As StreamWriter
                            MSW = File.CreateText(dest)
                            MSW.Write(src)
                            MSW.Flush()
                            MSW.Close()
                            MSW = Nothing
                        End If
                    End If
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Creates dir and each missing parent, one level at a time from the root: "D:\out\data"
    ''' becomes "D:\out\data\", root "D:\", remainder "out\data", then "D:\out" and "D:\out\data"
    ''' are ensured. A folder that cannot be created is reported in a message box and gives False.
    ''' </summary>
    Public Function PC_CreateDirectory(ByVal dir As String) As Boolean

        Dim tmpDirSrv As String = ""
        Dim tmpStr2 As String = ""

        Dim tmpDirectory As String
        ' A relative folder is taken from the current folder.
        tmpDirectory = Path.GetFullPath(dir)
        ' The added backslash lets plain and backslash-ended paths go through the same steps; it
        ' is stripped again from the remainder below.
        If tmpDirectory.LastIndexOf("\") < tmpDirectory.Length - 1 Then
            tmpDirectory = tmpDirectory & "\"
        End If
        If tmpDirectory.IndexOf("\\") = 0 Then
            tmpDirSrv = "\\"
        Else
            tmpDirSrv = tmpDirectory.Substring(0, tmpDirectory.IndexOf(":\") + 2)
        End If
        tmpDirectory = tmpDirectory.Substring(tmpDirSrv.Length)
        If tmpDirectory.LastIndexOf("\") = tmpDirectory.Length - 1 Then
            tmpStr2 = tmpDirectory.Substring(0, tmpDirectory.LastIndexOf("\"))
        Else
            tmpStr2 = tmpDirectory
        End If
        If tmpDirSrv <> "" And tmpStr2 <> "" Then
            tmpDirectory = tmpDirSrv.Substring(0, tmpDirSrv.Length - 1)
            Do While tmpStr2.IndexOf("\") >= 0
                tmpDirectory = tmpDirectory & "\" & tmpStr2.Substring(0, tmpStr2.IndexOf("\"))
                Try
                    If Directory.Exists(tmpDirectory) = False Then
                        Directory.CreateDirectory(tmpDirectory)
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return False
                End Try
                tmpStr2 = tmpStr2.Substring(tmpStr2.IndexOf("\") + 1)
            Loop
            tmpDirectory = tmpDirectory & "\" & tmpStr2
            Try
                If Directory.Exists(tmpDirectory) = False Then
                    Directory.CreateDirectory(tmpDirectory)
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
                Return False
            End Try
        End If
        Return True

    End Function

End Class
