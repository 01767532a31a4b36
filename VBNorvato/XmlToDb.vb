Imports System.data.oledb
Imports System.data
Imports system.environment
Imports System.String
Imports System.IO
Imports System.io.FileStream
Public Class XmlToDb


    '   Objet de connection à la base de données
    Private oconn As System.Data.OleDb.OleDbConnection

    Private oconnStateOpen As Boolean

    Public ImportInfo As XmlImportInfo


    Private myXInfo As XmlInfo = Nothing

    Private XmlFile As String 'fichier xml source (contenant les infos sql de traitement)

    Private ConversionColonnes As String
    Private ConversionValues As String
    Private ConversionNumauto As String
    Private ConversionImportFile As String

    'if a file has to be imported with the file
    Private LienExterneSortant As Boolean
    Private LienExterneEntrant As Boolean
    Private LienInterne As Boolean
    Private LienExterneSortantDossier As String
    Private LienExterneEntrantColonne As String
    Private LienInterneColonne As String

    Private DestinationTable As String

    'to store the relative roots to import the file
    Private ConversionDirImportFile As String


    'used to find base to import during 'liensortant'
    Public LEE_OldValue As String
    Public LEE_NewValue As String

    'When LienExterneSortant, the differents files are imported in the same directory.
    'this to show correctly the files (in TXTDESCRIPTION for example)
    'the string contains the dir where the different files are imported
    Public DirFiles As String


    'constructeur à partir d'un fichier xml contenant les
    'infos du fichier xml source (la base) et la localisation
    'du fichier cible
    'les données seront localisées par rapport au dossier contenant le fichier LOCAL
    Public Sub New(ByVal file As String)
        Dim mypos As Integer
        Dim fileRoot As String
        Dim myXInfo As New XmlInfo
        If myXInfo.OpenFile(file) = True Then
            'recherche du dernier blackslash
            fileRoot = file.Substring(0, file.LastIndexOf("\") + 1)
            If myXInfo.CD("import") = True Then
                ImportInfo = New XmlImportInfo(myXInfo.OuterXmlValue(""))
                If ImportInfo.DataSourceRelative Then
                    ImportInfo.DataSource = fileRoot & ImportInfo.DataSource
                End If
                For mypos = 0 To ImportInfo.nbSource - 1
                    ImportInfo.localDossier(mypos) = fileRoot & ImportInfo.localDossier(mypos)
                    ImportInfo.localDossierExternes(mypos) = fileRoot & ImportInfo.localDossierExternes(mypos)
                Next
                oconnStateOpen = True
            End If
        End If
        myXInfo = Nothing
    End Sub



    'constructeur à partir d'une connexion avec la base
    'et d'un fichier xml contenant les infos
    'pour export directe vers la base
    Public Sub New(conx As System.Data.OleDb.OleDbConnection, file As String)
        oconn = conx
        XmlFile = file
        myXInfo = New XmlInfo
        ReadInfo()
        DirFiles = ""
        ImportInfo = Nothing
    End Sub

    'lecture des infos pour import vers la base
    Private Function ReadInfo() As Boolean
        If myXInfo.OpenFile(XmlFile) Then
            If myXInfo.CD("info") = False Then
                'aucune info ==> impossible d'importer
                Return False
            End If
            'on recherche le passage d'informations de conversion
            If myXInfo.CD("conversion") Then
                ConversionColonnes = myXInfo.Item("colonnes")
                If ConversionColonnes Is Nothing OrElse ConversionColonnes = "" Then
                    'aucune info precise n'est disponible ==> import impossible
                    Return False
                End If
                ConversionValues = myXInfo.Item("values")
                ConversionNumauto = myXInfo.Item("numauto")
                ConversionImportFile = myXInfo.Item("importFile")
                If ConversionImportFile <> "" Then
                    Dim s1() As String = Split(ConversionImportFile, ",")
                    Dim s2() As String

                    ConversionDirImportFile = myXInfo.Item("DirImportFile")

                    s2 = Split(ConversionDirImportFile, ",")

                    If s2.Length > 0 Then
                        If s1.Length <> s2.Length Then
                            ConversionDirImportFile = ""
                        End If
                    End If

                    ReDim s1(0)
                    ReDim s2(0)
                Else
                    ConversionDirImportFile = ""
                End If
                If myXInfo.CD("lien") Then
                    LienExterneSortant = myXInfo.CD("externesortant")
                    If LienExterneSortant Then
                        LienExterneSortantDossier = myXInfo.Item("dossier")
                        myXInfo.CD("..")
                    End If
                    LienExterneEntrant = myXInfo.CD("externeentrant")
                    If LienExterneEntrant Then
                        LienExterneEntrantColonne = myXInfo.Item("colonne")
                        myXInfo.CD("..")
                    End If
                    LienInterne = myXInfo.CD("interne")
                    If LienInterne Then
                        LienInterneColonne = myXInfo.Item("colonne")
                        myXInfo.CD("..")
                    End If

                    myXInfo.CD("..")
                End If
                myXInfo.CD("..")
            End If
            myXInfo.CD("..")
            'recherche de la table destination
            If myXInfo.CD("table") Then
                DestinationTable = myXInfo.Attribute("name")
                myXInfo.CD("..")
                If DestinationTable Is Nothing OrElse DestinationTable = "" Then
                    'aucune info precise n'est disponible ==> import impossible
                    Return False
                End If
            End If
            Return True
        Else
            Return False
        End If
    End Function

    'charge les infos pour chaque base possible de ImportInfo
    'puis créer un objet pour chaque base dont le fichier et stocke les infos
    Public Function Import() As Boolean
        Dim mypos As Integer
        Dim xToDb As XmlToDb

        'ouvrir la db
        Try
            oconn = New OleDb.OleDbConnection("Provider=" & ImportInfo.Provider & "; Data Source=" & ImportInfo.DataSource)
            oconn.Open()

        Catch ex As Exception
            MsgBox("connexion à la base impossible")
            Return False
        End Try

        If (ImportInfo.nbSource > 0) Then
            For mypos = 0 To ImportInfo.nbSource - 1
                'lire le fichier xml contenant les infos pour la suite
                xToDb = New XmlToDb(oconn, ImportInfo.localDossier(mypos) & ImportInfo.fichierSource(mypos))

                'lire le fichier xml contenant les infos à importer

                xToDb.DirFiles = ImportInfo.localDossierExternes(mypos)
                xToDb.ImportXml()
                xToDb = Nothing
            Next
            oconn.Close()

            Return True
        Else
            Return False
        End If
    End Function


    'import vers la base XML ouverte
    Public Function ImportXml() As Boolean
        Dim FileRoot As String
        Dim mypos As Integer
        Dim cmd As System.Data.OleDb.OleDbCommand

        Dim cvals() As String
        Dim cfiles() As String
        Dim cImportDir() As String

        Dim iNumFichMax As Integer = -1

        Dim iRetour As Integer

        Dim aNewValue() As Long
        Dim aOldValue() As Long = New Long() {}
        Dim id, id2, sNumauto As String
        Dim ident As Integer
        Dim iconv As Integer

        Dim mySelFich As XmlInfo
        Dim mystr As String
        Dim myio As IOMethodes

        'determination des parametres d'importation vers la base
        oconnStateOpen = True

        If LEE_OldValue = "" And LienExterneEntrant Then
            If Not oconnStateOpen Then
                Try
                    oconn.Close()
                Catch ex As Exception
                End Try
            End If
            Return False
        End If
        cvals = Split(ConversionColonnes, ",")

        If ConversionImportFile <> "" Then
            cfiles = Split(ConversionImportFile, ",")
            iNumFichMax = cfiles.Length

            If ConversionDirImportFile <> "" Then
                cImportDir = Split(ConversionDirImportFile, ",")
            Else
                ReDim cImportDir(cfiles.Length - 1)

                For mypos = 0 To cImportDir.Length - 1
                    cImportDir(mypos) = ""
                Next
            End If

            If XmlFile.IndexOf("\") > 0 Then
                FileRoot = XmlFile.Substring(0, XmlFile.LastIndexOf("\") + 1)
            Else
                FileRoot = CurrentDirectory & "\"
            End If

        End If

        'se positionner sur les données à importer (attention à .. après l'utilisation)
        myXInfo.CD("\")
        myXInfo.CD("table")
        ident = 0
        While myXInfo.CDNextChild >= 0
            mystr = ConversionValues

            mySelFich = New XmlInfo(myXInfo.OuterXmlValue(""))

            sNumauto = mySelFich.Attribute("numauto")

            If LienExterneEntrant Then
                If mySelFich.FindTagWith("name", LienExterneEntrantColonne) Then
                    If mySelFich.Item("").CompareTo(LEE_OldValue) = 0 Then
                        mySelFich.CD("..")
                        'monter d'un niveau
                        For mypos = 0 To cvals.Length - 1
                            If mySelFich.FindTagWith("name", cvals(mypos)) Then
                                If cvals(mypos).CompareTo(LienExterneEntrantColonne) = 0 Then
                                    mystr = Replace(mystr, "_" & cvals(mypos) & "_", Replace(Trim(LEE_NewValue), "'", "''"))
                                Else
                                    If LienInterne Then
                                        'the correspondang numauto has to be find from the table
                                        If cvals(mypos).CompareTo(LienInterneColonne) = 0 Then
                                            'find new value replacement
                                            If mySelFich.Item("").CompareTo("0") = 0 Then
                                                mystr = Replace(mystr, "_" & cvals(mypos) & "_", "0")
                                            Else
                                                'look into array for conversion
                                                Dim mystr2 As String = mySelFich.Item("")
                                                For iconv = 0 To UBound(aOldValue)
                                                    If mystr2.CompareTo(aOldValue(iconv).ToString) = 0 Then
                                                        mystr2 = aNewValue(iconv).ToString
                                                        Exit For
                                                    End If
                                                Next
                                                mystr = Replace(mystr, "_" & cvals(mypos) & "_", mystr2)
                                            End If
                                        Else
                                            mystr = Replace(mystr, "_" & cvals(mypos) & "_", Replace(Trim(mySelFich.Item("")), "'", "''"))
                                        End If
                                    Else
                                        mystr = Replace(mystr, "_" & cvals(mypos) & "_", Replace(Trim(mySelFich.Item("")), "'", "''"))
                                    End If
                                End If
                                mySelFich.CD("..")
                            End If
                        Next
                    Else
                        mystr = ""
                    End If
                Else
                    For mypos = 0 To cvals.Length - 1
                        If mySelFich.FindTagWith("name", cvals(mypos)) Then
                            mystr = Replace(mystr, "_" & cvals(mypos) & "_", Replace(Trim(mySelFich.Item("")), "'", "''"))
                            mySelFich.CD("..")
                            'monter d'un niveau
                        Else
                            If cvals(mypos).CompareTo(LienExterneEntrantColonne) = 0 Then
                                mystr = Replace(mystr, "_" & cvals(mypos) & "_", Replace(Trim(LEE_NewValue), "'", "''"))
                            End If
                        End If
                    Next
                End If

            Else
                For mypos = 0 To cvals.Length - 1
                    If mySelFich.FindTagWith("name", cvals(mypos)) Then
                        mystr = Replace(mystr, "_" & cvals(mypos) & "_", Replace(Trim(mySelFich.Item("")), "'", "''"))
                        mySelFich.CD("..")
                        'monter d'un niveau
                    End If
                Next
            End If

            'import des fichiers annexes
            If iNumFichMax > 0 Then
                myio = New IOMethodes

                mySelFich.CD("\")
                For mypos = 0 To cfiles.Length - 1
                    If mySelFich.FindTagWith("name", cfiles(mypos)) Then
                        'va chercher le repertoire de l'enregistrement, créer le répertoire sous gw puis copier

                        id = Replace(mySelFich.Item(""), vbCr, "")
                        id = Replace(id, vbLf, "")

                        If id <> "" Then
                            Try
                                If IsRelativeFileName(id) Then
                                    myio.DIR_Create(DirFiles & cImportDir(mypos))
                                    File.Copy(FileRoot & id, DirFiles & cImportDir(mypos) & id)
                                End If
                            Catch ex As Exception

                            End Try

                        End If
                        mySelFich.CD("..") 'monter d'un niveau
                    End If
                Next

                myio = Nothing
            End If

            mySelFich = Nothing



            'recherche de INSERT
            If mystr <> "" Then

                Try

                    cmd = New OleDb.OleDbCommand("insert into [" & DestinationTable & "] ([" & Replace(ConversionColonnes, ",", "],[") & "]) values (" & mystr & ")", oconn)

                    iRetour = cmd.ExecuteNonQuery()

                    'destruction de l'objet de traitement
                    cmd.Dispose()

                    If iRetour > 0 Then

                        'recherche du numauto du nouvel enregistrement
                        If LienInterne Or LienExterneSortant Then
                            Dim cmd2 As New OleDb.OleDbCommand("Select Max([" & ConversionNumauto & "]) from " & DestinationTable, oconn)
                            Dim prevrow As OleDb.OleDbDataReader
                            prevrow = cmd2.ExecuteReader()
                            prevrow.Read()
                            id2 = prevrow.Item(0).ToString
                            prevrow.Close()
                            prevrow = Nothing

                            cmd2 = Nothing
                        End If

                        If LienInterne Then
                            'gestion d'une conversion des numauto
                            ReDim Preserve aOldValue(ident)
                            ReDim Preserve aNewValue(ident)
                            aOldValue(ident) = Convert.ToInt64(sNumauto)
                            aNewValue(ident) = Convert.ToInt64(id2)
                            ident += 1
                        End If

                        If LienExterneSortant Then
                            'lien vers la table du tempe à tempe.....
                            ImportBasesExternes(sNumauto, id2)
                        End If
                    End If

                Catch ex As Exception
                    iRetour = 0
                    MsgBox(ex.Message)
                End Try

            End If
        End While
        ReDim aNewValue(0)
        ReDim aOldValue(0)
        ReDim cvals(0)

        If Not oconnStateOpen Then
            Try
                oconn.Close()
                oconnStateOpen = False
            Catch ex As Exception : End Try
        End If

        myXInfo = Nothing
    End Function


    'vérifie qu'un nom de fichier reste relatif au dossier qui le contient
    Private Function IsRelativeFileName(ByVal relName As String) As Boolean
        If Path.IsPathRooted(relName) Then Return False
        For Each part As String In relName.Split("\"c, "/"c)
            If part.Length > 1 AndAlso part.Trim(" "c, "."c).Length = 0 Then Return False
        Next
        Return True
    End Function

    'export ou import vers une seconde base
    'iOld: old value, iNew: new value replcae into new database
    Public Function ImportBasesExternes(ByVal iOld As String, ByVal iNew As String) As Boolean

        Dim FileRoot As String
        Dim mydir As String
        If (LienExterneSortantDossier <> "") Then
            If XmlFile.IndexOf("\") > 0 Then
                FileRoot = XmlFile.Substring(0, XmlFile.LastIndexOf("\") + 1)
            Else
                FileRoot = CurrentDirectory & "\"
            End If
            'on recherche la sous base

            mydir = FileRoot & LienExterneSortantDossier & iOld & "\"
            Dim filestab() As String
            Dim Filenumber As Integer
            Dim ifil As Integer

            Try
                Filenumber = -1
                filestab = System.IO.Directory.GetFiles(mydir, "*.xml")
                Filenumber = filestab.Length
            Catch e As Exception
                Return False
            End Try
            If Filenumber >= 0 Then
                For ifil = 0 To Filenumber - 1
                    Dim importer As New XmlToDb(oconn, filestab(ifil))
                    importer.LEE_OldValue = iOld
                    importer.LEE_NewValue = iNew
                    importer.DirFiles = DirFiles
                    importer.ImportXml()
                    importer = Nothing
                Next
            End If
        End If
    End Function

    Public Function SimpleImportXml() As Boolean
        Dim cvals() As String
        Dim cmd As System.Data.OleDb.OleDbCommand

        If LEE_OldValue = "" And LienExterneEntrant Then
            Return False
        End If

        cvals = Split(ConversionColonnes, ",")
        'se positionner sur les données à importer (attention à .. après l'utilisation)
        myXInfo.CD("\")
        myXInfo.CD("table")
        Dim mystr As String
        Dim mypos As Integer
        Dim iRetour As Integer
        While myXInfo.CDNextChild() >= 0
            mystr = ConversionValues

            Dim mySelFich As New XmlInfo("<root>" & myXInfo.XmlValue("") & "</root>")

            For mypos = 0 To cvals.Length - 1
                mySelFich.FindTagWith("name", cvals(mypos))
                mystr = Replace(mystr, "[" & cvals(mypos) & "]", Replace(Trim(mySelFich.Item("")), "'", "''"))
                mySelFich.CD("..")
                'monter d'un niveau
            Next
            mySelFich = Nothing

            'recherche de INSERT
            Try
                cmd = New OleDb.OleDbCommand("insert into " & DestinationTable & " (" & ConversionColonnes & ") values (" & mystr & ")", oconn)
                iRetour = cmd.ExecuteNonQuery()
            Catch ex As Exception
                iRetour = 0
            End Try
        End While
    End Function
End Class
