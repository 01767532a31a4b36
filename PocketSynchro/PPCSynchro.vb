' Transfers database files between this PC and a connected handheld device and records the outcome
' in the local ppcsync.ini. Main reads that ini and the command line to pick a mode: upload,
' download, both, an interactive window, maintenance, or switching permanent synchronisation on or
' off. Download and Upload each open their own device connection, read the device's XML settings
' through GetPPCINI_file, and fill the shared module fields for the device folders; later steps
' such as SynchroDossier, uploadDocs and downloadPhotos read those fields. Failures are reported
' through the shared appError string and integer results, where -1 means failure.
Imports VBNorvato
Imports System.IO

Module PPCSynchro
    ''' <summary>
    ''' Settings file in the application folder. It is read for the mode, filter and options, and it
    ''' also receives the run's result in the RET and APPBIDON sections.
    ''' </summary>
    Public Const ppcsynchroFileINI As String = "ppcsync.ini"
    ''' <summary>
    ''' Relative to app.appDir. Downloaded databases that must be merged into an existing local file
    ''' are staged here first.
    ''' </summary>
    Public Const localTempDir As String = "temp\"
    ''' <summary>
    ''' These two system databases are pushed, when present locally, into the device application
    ''' folder by Upload_ppcsysDB.
    ''' </summary>
    Public Const ppcsysDbNameCaronde As String = "ppcsysR.db"
    Public Const ppcsysDbNameBarcode As String = "ppcsysM.db"

    Public app As AppTools
    Public fSynchro As FrmPocketSynchro
    Public DBFiltre As String

    ''' <summary>
    ''' Device-side path of the XML settings file that GetPPCINI_file copies to the PC and parses.
    ''' </summary>
    Public Const iniPA As String = "\windows\PocketTelvitia.ini"
    Public debugMode As Boolean
    ''' <summary>
    ''' Filled by Download and Upload from the device settings. DataDeviceDir stays empty until one
    ''' of them succeeds, and uploadDocs and SynchroDossier do nothing while it is empty.
    ''' </summary>
    Public AppDeviceDir As String
    Public DataDeviceDir As String
    ''' <summary>
    ''' Filled by GetPPCINI_file. downloadPhotos reads dirPhotos and id from it, so it only holds
    ''' useful values after a settings read has succeeded.
    ''' </summary>
    Public ppcIni As clsPocketTelvitiaInfos
    Public locDirPhotosDownload As String
    Public locDirDocs As String
    Public ppcDirDocs As String
    ''' <summary>
    ''' True only when WEBSYNCHRO names an existing executable, either as given or relative to the
    ''' application folder.
    ''' </summary>
    Public webSynchro As Boolean

    ''' <summary>
    ''' Column list used for both sides of the INSERT ... SELECT merge in ImportPPCFileToPC. The two
    ''' lists are joined from this one array, so source and destination columns always line up by
    ''' position.
    ''' </summary>
    Public DBChamps() As String = {"NUM", "CODE", "FAM", "TYPE", "SITE", "BATIMENT", "NIVEAU", "ZONE", "LIEU", "INFOS", "OPAUTOR", "NCODE", "DATE", "OBSN", "OBSA", "CARACT", "TOUREFF", "OPEFF", "NUMOP", "VALID", "OPERA", "ALERT", "NBRE", "TOURAF", "OPAF", "ENTITE", "IMAGES", "DATE_PROVERIF", "DATE_PEREM", "DATE_PROCYCLE", "DATE_PROINTERNE", "DATE_PROCTRL", "DOCUMENT", "PUCE", "DELAI"}

    ''' <summary>
    ''' Last error message. Main writes it to RET/ERROR when a mode fails, so each failing path sets
    ''' it before returning -1.
    ''' </summary>
    Public appError As String = ""
    Public webSynchroApp As String = ""
    Public synchroAfficheResultat As Boolean = False

    Sub main()
        Dim appIniFile As String
        Dim iniF As INIFile
        Dim result As Integer = -1
        Dim appMode As String = Nothing

        app = New AppTools
        ' The staging folder must exist before ImportPPCFileToPC copies device files into it.
        If Not Directory.Exists(app.appDir & "\temp\") Then
            Directory.CreateDirectory(app.appDir & "\temp\")
        End If

        AppDeviceDir = ""
        ppcIni = New clsPocketTelvitiaInfos
        appIniFile = app.appDir & "\" & ppcsynchroFileINI
        ' Without ppcsync.ini the run ends here, and no result flags are written at all.
        If File.Exists(appIniFile) Then
            iniF = New INIFile(appIniFile)
        Else
            app = Nothing
            Exit Sub
        End If
        locDirPhotosDownload = app.appDir & "PhotosDownload\"
        locDirDocs = app.appDir & "Docs\"

        debugMode = False
        If iniF.GetCle("PARAM", "DEBUG", "") = "1" Then
            debugMode = True
        End If

        ' Example: WEBSYNCHRO=ws.exe is first tested as given. If it is not found there, it is
        ' tested as appDir\ws.exe, and web synchronisation is enabled only if that second file
        ' exists.
        webSynchroApp = iniF.GetCle("PARAM", "WEBSYNCHRO", "")
        webSynchro = False
        If webSynchroApp <> "" Then
            Try
                If Not File.Exists(webSynchroApp) Then
                    webSynchroApp = app.appDir & "\" & webSynchroApp
                    If File.Exists(webSynchroApp) Then
                        webSynchro = True
                    End If
                Else
                    webSynchro = True
                End If
            Catch er As Exception
                webSynchro = False
            End Try
        End If

        If iniF.GetCle("PARAM", "AFFICHERESULTAT", "") = "1" Then
            synchroAfficheResultat = True
        End If

        ' Both ISDONE flags are reset to "0" before any work, so a run that stops early or fails
        ' leaves "0". Only the success branches below raise them to "-1".
        iniF.SetCle("APPBIDON", "ISDONE", "0", "")

        iniF.SetCle("RET", "ISDONE", "0", "")

        DBFiltre = ""
        ' Element 0 is never taken as a mode, so a mode from the command line needs at least two
        ' elements. With no such argument, the mode and filter come from the ini.
        If app.CMDLineArgs.Length > 1 Then
            appMode = getAppMode()
            ' Every argument starts with "-", so there is no mode word. The ini supplies both the
            ' mode and the filter, and any -F is ignored on this path.
            If appMode Is Nothing Then
                'on force la synchro à partir du fichier de conf
                appMode = iniF.GetCle("SYNCHRO", "type", "")
                DBFiltre = iniF.GetCle("FILTRE", "type", "")
            Else
                Dim ind As Integer = 0
                ' "auto" takes the mode and filter from the ini, but an -F given on the command
                ' line still overrides that filter below.
                If appMode.CompareTo("auto") = 0 Then
                    appMode = iniF.GetCle("SYNCHRO", "type", "")
                    DBFiltre = iniF.GetCle("FILTRE", "type", "")
                End If
                ' Example: arguments {x, "upload", "-F", "2"} give mode "upload". IndexOf finds
                ' "-F" at 2, which is below Length-1 = 3, so DBFiltre becomes "2". A trailing "-F"
                ' with no value is ignored.
                ind = System.Array.IndexOf(app.CMDLineArgs, "-F")
                If ind > 0 AndAlso ind < app.CMDLineArgs.Length - 1 Then
                    DBFiltre = app.CMDLineArgs(ind + 1)
                End If
            End If
        Else
            appMode = iniF.GetCle("SYNCHRO", "type", "")
            DBFiltre = iniF.GetCle("FILTRE", "type", "")
        End If

        Dim dl As Integer
        Select Case appMode.ToLower
            Case "upload"
                If debugMode Then
                    MsgBox("UPLOAD begin")
                End If

                ' Upload runs the web synchronisation first. Download runs it after fetching, and
                ' "both" runs it between the two transfers.
                launchWebSynchro()
                result = Upload()
                ' Upload returns -1 on failure, or else the number of files it handled. That count
                ' appears in the message.
                If result = -1 Then
                    iniF.SetCle("RET", "ERROR", appError, "")
                    iniF.SetCle("RET", "ISDONE", "0", "")
                    If debugMode Then
                        MsgBox(appError)
                    End If
                    If synchroAfficheResultat Then
                        MsgBox("Pocket Synchro erreur : " & appError)
                    End If
                Else
                    iniF.SetCle("APPBIDON", "ISDONE", "-1", "")
                    iniF.SetCle("RET", "ISDONE", "-1", "")
                    If synchroAfficheResultat Then
                        MsgBox("Pocket Synchro : " & CStr(result) & " fichier(s) envoyé(s) vers le pocket")
                    End If
                End If
            Case "download"
                result = Download()
                launchWebSynchro()
                ' Only a result of exactly 1 counts as success here. A 0, meaning nothing fetched,
                ' writes no flags, and ISDONE stays "0".
                If result = 1 Then
                    iniF.SetCle("APPBIDON", "ISDONE", "-1", "")
                    iniF.SetCle("RET", "ISDONE", "-1", "")
                    If synchroAfficheResultat Then
                        MsgBox("Pocket Synchro : " & CStr(result) & " fichier(s) récupéré(s) du pocket")
                    End If
                ElseIf result = -1 Then
                    iniF.SetCle("RET", "ERROR", appError, "")
                    iniF.SetCle("RET", "ISDONE", "0", "")
                    If synchroAfficheResultat Then
                        MsgBox("Pocket Synchro erreur : " & appError)
                    End If
                End If
            Case "both"
                ' In this path Download runs without a list box, so its success value is 1 rather
                ' than a file count.
                dl = Download()
                launchWebSynchro()
                result = Upload()
                ' Download must return 1 and Upload the number of files sent, at least 1. A 0
                ' from either side, with no -1, writes neither the success flags nor an ERROR, so
                ' ISDONE stays at the "0" written above.
                If dl = 1 And result >= 1 Then
                    iniF.SetCle("APPBIDON", "ISDONE", "-1", "")
                    iniF.SetCle("RET", "ISDONE", "-1", "")
                    If synchroAfficheResultat Then
                        MsgBox("Pocket Synchro : " & CStr(dl) & " fichier(s) récupéré(s) du pocket, " & CStr(result) & " fichier(s) envoyé(s) vers le pocket")
                    End If
                ElseIf dl = -1 Or result = -1 Then
                    iniF.SetCle("RET", "ERROR", appError, "")
                    iniF.SetCle("RET", "ISDONE", "0", "")
                    If synchroAfficheResultat Then
                        MsgBox("Pocket Synchro erreur : " & appError)
                    End If
                End If
            ' Interactive mode. Result flags are not written by this method in this case.
            Case "fenetre"
                fSynchro = New FrmPocketSynchro
                fSynchro.ShowDialog()
            Case "maint"
                maintenance()
            ' Stores mode "both" in the ini, so later runs without a mode argument perform a full
            ' synchronisation. The nonpermanent case clears the mode, and an empty mode matches no
            ' case.
            Case "permanent", "permanente"
                iniF.SetCle("SYNCHRO", "type", "both", "")
                iniF.SetCle("SYNCHRO", "synchro", "-1", "")
            Case "nonpermanent", "nonpermanente"
                iniF.SetCle("SYNCHRO", "type", "", "")
                iniF.SetCle("SYNCHRO", "synchro", "0", "")
        End Select

        ' After any transfer mode, the two model folders are mirrored to the device. This relies
        ' on DataDeviceDir having been set by Download or Upload during this run.
        Select Case appMode.ToLower
            Case "upload", "download", "both"
                SynchroDossier("modelsr\")
                SynchroDossier("modelsm\")
        End Select
    End Sub

    ''' <summary>
    ''' Runs the external web synchronisation program and blocks until it exits, with a one-step
    ''' progress window shown meanwhile. A start failure is only shown in a message box and does not
    ''' stop the caller. The function sets no return value.
    ''' </summary>
    Private Function launchWebSynchro() As Boolean
        If webSynchro Then
            GC.Collect()
            Dim frm As FrmPatience
            frm = New FrmPatience
            frm.InitProgressBar(1)
            frm.Text = "Synchronisation Web : le délai peut être très long, veuillez patienter!"
            frm.Show()
            Try
                Process.Start(webSynchroApp).WaitForExit()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            frm.Close()
            frm = Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the first argument after element 0 that does not begin with "-". It returns Nothing
    ''' when there is none, which Main treats as "use the ini".
    ''' </summary>
    Private Function getAppMode() As String
        Dim arg As String
        If app.CMDLineArgs.Length > 1 Then
            Dim i As Integer
            For i = 1 To app.CMDLineArgs.Length - 1
                arg = app.CMDLineArgs(i)
                If arg.Substring(0, 1).CompareTo("-") <> 0 Then
                    Return arg
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Brings one device database to the PC. It returns 1 when the data was copied or merged, 0
    ''' when the database type does not match DBFiltre, and -1 on failure with appError set. An
    ''' existing local file is merged into, never overwritten.
    ''' </summary>
    Function ImportPPCFileToPC(ByVal deviceFile As String, ByVal dstFile As String, ByVal ppc As PPCTransfert) As Integer
        Dim dstDB As SQLiteDBTools = Nothing
        Dim srcF As String = ""
        Dim joinStart As Long = 0
        Dim result As Integer

        ' The local file already exists, so the device copy is staged under a temporary name and
        ' its rows are appended to the existing file.
        If File.Exists(dstFile) Then
            ' The tick count gives a staging name that does not clash with earlier downloads in
            ' the same folder.
            srcF = Now.Ticks.ToString & ".db"
            If ppc.PPCtoPC_CopyFile(deviceFile, app.appDir & localTempDir & srcF) Then
                'on fait la concatenation des données dans la base

                If DBFiltre = "" Then
                    '!!!! methode ATTACH ne marchant pas avec logiciel eScan !!!
                    dstDB = New SQLiteDBTools(dstFile)
                    If dstDB.OpenConnexion = False Then
                        appError = "Le fichier " & deviceFile.Substring(deviceFile.LastIndexOf("\")) & " existe déjà. Impossible de se connecter à la base temporaire pour effectuer une concaténation des données."
                        Return -1
                    End If
                    ' ATTACH opens the staged copy as a second schema named DBSOURCE inside the
                    ' destination connection, so one INSERT ... SELECT can move the rows across.
                    If dstDB.ExecuteSimpleSQL("ATTACH DATABASE """ & Path.GetFullPath(app.appDir & localTempDir & srcF) & """ AS DBSOURCE") IsNot Nothing Then
                        ' Only rows with VALID='Y' are appended. The result must be a positive row
                        ' count, so a source with no valid rows is reported as a failed merge
                        ' (-1).
                        If dstDB.ExecuteSimpleSQL("INSERT INTO ELEMENTS (" & Join(DBChamps, ",") & ") SELECT " & Join(DBChamps, ",") & " FROM DBSOURCE.ELEMENTS WHERE VALID='Y'") > 0 Then
                            ' The staged file is detached before deletion so it is no longer held
                            ' by the connection. It is removed whether the merge succeeded or not.
                            dstDB.ExecuteSimpleSQL("DETACH DATABASE DBSOURCE")
                            File.Delete(app.appDir & localTempDir & srcF)
                            result = 1
                        Else
                            dstDB.ExecuteSimpleSQL("DETACH DATABASE DBSOURCE")
                            File.Delete(app.appDir & localTempDir & srcF)
                            result = -1
                            appError = "la concaténation des données de " & deviceFile.Substring(deviceFile.LastIndexOf("\")) & " a échouée. " & dstDB.getLastError()
                        End If
                    Else
                        File.Delete(app.appDir & "\temp\" & srcF)
                        result = -1
                        appError = "Echec de la commande ATTACH avec " & deviceFile.Substring(deviceFile.LastIndexOf("\"))
                    End If

                    ' The connection is released only when closing reports success.
                    If dstDB.CloseConnexion = True Then
                        dstDB = Nothing
                        GC.Collect()
                    End If
                Else
                    'on filtre par rapport à la nature de la base (numéro de type dans param)
                    If GetDBType(app.appDir & "\temp\" & srcF).CompareTo(DBFiltre) = 0 Then
                        'on copie les enregistrements
                        dstDB = New SQLiteDBTools(dstFile)
                        ' This is the filtered merge path. It is entered only when the staged
                        ' database's GENERAL type equals DBFiltre; otherwise the staged copy is
                        ' deleted and 0 is returned.
                        If dstDB.OpenConnexion = False Then
                            appError = "Le fichier " & deviceFile.Substring(deviceFile.LastIndexOf("\")) & " existe déjà. Impossible de se connecter à la base temporaire pour effectuer une concaténation des données."
                            Return -1
                        End If
                        If dstDB.ExecuteSimpleSQL("ATTACH DATABASE """ & Path.GetFullPath(app.appDir & "\temp\" & srcF) & """ AS DBSOURCE") IsNot Nothing Then
                            If dstDB.ExecuteSimpleSQL("INSERT INTO ELEMENTS (" & Join(DBChamps, ",") & ") SELECT " & Join(DBChamps, ",") & " FROM DBSOURCE.ELEMENTS WHERE VALID='Y'") > 0 Then
                                dstDB.ExecuteSimpleSQL("DETACH DATABASE DBSOURCE")
                                File.Delete(app.appDir & "\temp\" & srcF)
                                result = 1
                            Else
                                dstDB.ExecuteSimpleSQL("DETACH DATABASE DBSOURCE")
                                File.Delete(app.appDir & "\temp\" & srcF)
                                result = -1
                                appError = "la concaténation des données de " & deviceFile.Substring(deviceFile.LastIndexOf("\")) & " à échouée."
                            End If
                        Else
                            File.Delete(app.appDir & "\temp\" & srcF)
                            result = -1
                            appError = "Echec de la commande ATTACH avec " & deviceFile.Substring(deviceFile.LastIndexOf("\"))
                        End If

                        dstDB.CloseConnexion()
                        dstDB = Nothing
                    Else
                        File.Delete(app.appDir & "\temp\" & srcF)
                        result = 0
                    End If
                End If
            Else
                appError = "impossible de copier localement " & deviceFile.Substring(deviceFile.LastIndexOf("\")) & " en " & app.appDir & "\temp\" & srcF
                Return -1
            End If
        Else
            ' New local file: the device file is copied straight to its final name. With a filter
            ' set, the copy is then checked and deleted again if its type does not match, which
            ' gives 0.
            If ppc.PPCtoPC_CopyFile(deviceFile, dstFile) Then
                If DBFiltre = "" Then Return 1
                'on filtre par rapport à la nature de la base (numéro de type dans param)
                If GetDBType(dstFile).CompareTo(DBFiltre) = 0 Then
                    Return 1
                Else
                    File.Delete(dstFile)
                    Return 0
                End If
            Else
                appError = "impossible de copier localement " & dstFile
                Return -1
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Fetches every *.db file from the device return folder into download\&lt;id&gt;\ and removes
    ''' each successfully imported file from the device. With a ListBox as Sortie, progress is shown
    ''' as list lines; otherwise a progress window is used. The result is -1 on any failure and 0
    ''' when there is nothing to fetch.
    ''' </summary>
    Function Download(Optional ByVal Sortie As Object = Nothing) As Integer
        Dim i As Integer
        Dim result As Integer
        Dim ppc As PPCTransfert = New PPCTransfert
        Dim ppcFile As String = "temp.xml"
        Dim ppcRetourDir As String = ""
        Dim ppcDataDir As String = ""
        Dim ppcAppDir As String = ""
        Dim localDir As String = ""
        Dim ID As String = ""
        Dim lbFiles() As String
        Dim stt As Integer = 1
        Dim sortieType As String = ""

        If Sortie IsNot Nothing Then
            ' The output mode is chosen by the runtime type name of Sortie, so only an actual
            ' ListBox gets the list display.
            sortieType = Sortie.GetType().Name.ToLower
        End If
        ' Message boxes on failure appear only when the interactive window exists; in command-line
        ' modes the error goes to appError alone.
        If ppc.connect = False Then
            appError = "Impossible de se connecter au périphérique"
            If fSynchro IsNot Nothing Then
                MsgBox(appError)
            End If
            Return -1
        End If

        ' GetPPCINI_file leaves the ByRef folders empty when the device settings cannot be read,
        ' and the empty return folder is treated as failure below.
        GetPPCINI_file(ppc, ppcFile, ppcAppDir, ppcDataDir, ppcRetourDir, ID)
        If ppcRetourDir <> "" Then

            AppDeviceDir = ppcAppDir
            ' Example: a return folder "\App\retour\" gives DataDeviceDir "\App\", the parent of
            ' the return folder.
            DataDeviceDir = ppcRetourDir.Replace("\retour\", "\")

            Select Case sortieType
                Case "listbox"
                    CType(Sortie, ListBox).Items.Clear()
            End Select

            localDir = app.appDir & "\download\"
            ' Each device id gets its own local subfolder, so files from different devices with
            ' the same name do not collide.
            If ID.Length > 0 Then localDir &= ID & "\"
            If Not Directory.Exists(localDir) Then Directory.CreateDirectory(localDir)

            lbFiles = ppc.PPC_GetFiles(ppcRetourDir, "*.db")
            If Not (lbFiles Is Nothing) Then
                ' An empty listing returns 0, so the photo download and progress display are
                ' skipped. A Nothing listing is handled in the Else branch below.
                If lbFiles.Length = 0 Then
                    ppc = Nothing
                    Return 0
                End If

                Dim rc As Integer
                ' In list mode the result starts at the file count and drops to -1 on any failure.
                ' In progress-window mode it starts at 1.
                stt = lbFiles.Length
                Select Case sortieType
                    Case "listbox"
                        For i = 0 To lbFiles.Length - 1
                            CType(Sortie, ListBox).Items.Add(lbFiles(i) & "...")
                            CType(Sortie, ListBox).Refresh()
                            rc = ImportPPCFileToPC(ppcRetourDir & lbFiles(i), localDir & lbFiles(i), ppc)
                            If rc = 1 Then
                                CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) = CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) & " OK"
                                ' The device file is deleted only after a successful import.
                                ' Failed or filtered-out files (0) stay on the device for a later
                                ' run.
                                ppc.PPC_DeleteFile(ppcRetourDir & lbFiles(i))
                            ElseIf rc = -1 Then
                                CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) = CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) & " ECHEC"
                                stt = -1
                                MsgBox(appError)
                            End If
                            ' Photos are fetched for every listed database, whether or not its
                            ' import succeeded.
                            downloadPhotos(lbFiles(i), ppc)
                        Next
                    Case Else
                        Dim frmP As FrmPatience = New FrmPatience
                        frmP.InitProgressBar(lbFiles.Length)
                        frmP.Text = "Synchronisation : Récupération des fichiers"
                        frmP.Show()
                        stt = 1
                        For i = 0 To lbFiles.Length - 1
                            rc = ImportPPCFileToPC(ppcRetourDir & lbFiles(i), localDir & lbFiles(i), ppc)
                            If rc = 1 Then
                                ppc.PPC_DeleteFile(ppcRetourDir & lbFiles(i))
                            ElseIf rc = -1 Then
                                stt = -1
                            End If
                            downloadPhotos(lbFiles(i), ppc)
                            frmP.SetProgressBarValue(i + 1)
                        Next
                        frmP = Nothing
                End Select
                result = stt
            Else
                If fSynchro IsNot Nothing Then
                    MsgBox("Aucun fichier à récupérer trouvé")
                    MsgBox(appError)
                End If
                ' A Nothing listing gives 0, not -1.
                stt = 0
                result = stt
            End If
        Else
            stt = -1
            result = stt
        End If

        ppc = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Moves the photo folder that belongs to one database file from the device to
    ''' PhotosDownload\&lt;id&gt;\. The device folder is deleted only after a successful copy, and
    ''' any exception results in False.
    ''' </summary>
    Public Function downloadPhotos(dbFileName As String, ByVal ppc As PPCTransfert) As Boolean
        Dim ok As Boolean = False
        Dim f As String

        If (locDirPhotosDownload = "") Then
            Return False
        End If
        If Not Directory.Exists(locDirPhotosDownload) Then Directory.CreateDirectory(locDirPhotosDownload)

        ' Example: "R12.db" gives "R12", so the device folder dirPhotos\R12\ is copied to
        ' PhotosDownload\<id>\R12.
        f = dbFileName.Substring(0, dbFileName.LastIndexOf(".db"))

        ok = False
        Try
            ok = ppc.PPCtoPC_CopyFolder(ppcIni.dirPhotos & f & "\", locDirPhotosDownload & ppcIni.id & "\" & f)
            If ok = True Then
                ppc.PPC_DeleteFolder(ppcIni.dirPhotos & f)
            End If
        Catch e As Exception
        End Try
        Return ok
    End Function

    ''' <summary>
    ''' Copies the local Docs folder into a docs folder under DataDeviceDir. The final True argument
    ''' is passed to PCtoPPC_CopyFolder. The method does nothing until Download or Upload has set
    ''' DataDeviceDir.
    ''' </summary>
    Function uploadDocs(ByVal PPC As PPCTransfert) As Boolean
        'on prepare le dossier docs
        If DataDeviceDir <> "" Then
            Dim frm As FrmPatience
            frm = New FrmPatience
            frm.InitProgressBar(1)
            frm.Text = "Synchronisation : copie des fichiers docs"
            Try
                ' Any error from creating the device folder is ignored, and the folder copy is
                ' still attempted.
                PPC.createDir(DataDeviceDir & "docs")
            Catch ex As Exception
            End Try
            PPC.PCtoPPC_CopyFolder(locDirDocs, DataDeviceDir & "docs", True)
            frm.Close()
            frm = Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns -1 on any failure. Otherwise it returns the number of upload files, or 0 when
    ''' there are none.
    ''' </summary>
    Function Upload(Optional ByVal Sortie As Object = Nothing) As Integer
        Dim i As Integer
        Dim dirList As String
        Dim result As Integer
        Dim ppc As PPCTransfert = New PPCTransfert
        Dim ppcFile As String = "temp.xml"
        Dim ppcRetourDir As String = ""
        Dim ppcDataDir As String = ""
        Dim ppcAppDir As String = ""
        Dim ID As String = ""
        Dim lbFiles() As String
        Dim stt As Integer = 1
        Dim PPCDeviceFile As String
        Dim sortieType As String = ""

        If Sortie IsNot Nothing Then
            sortieType = Sortie.GetType().Name.ToLower
        End If
        ' Each transfer opens its own connection, so Upload does not depend on a connection left
        ' by Download in "both" mode.
        If ppc.connect = False Then
            appError = "Impossible de se connecter au périphérique"
            If fSynchro IsNot Nothing Then
                MsgBox(appError)
            End If
            Return -1
        End If

        GetPPCINI_file(ppc, ppcFile, ppcAppDir, ppcDataDir, ppcRetourDir, ID)
        If ppcDataDir <> "" Then
            AppDeviceDir = ppcAppDir
            ' Example: a data folder "\App\data\" gives DataDeviceDir "\App\".
            DataDeviceDir = ppcDataDir.Replace("\data\", "\")

            ' The device data and return folders are created up front so the copies below have a
            ' target.
            ppc.createDir(ppcDataDir)
            ppc.createDir(ppcRetourDir)

            ' Docs and system databases are pushed before the data files, whatever happens to the
            ' data files afterwards.
            uploadDocs(ppc)

            Select Case sortieType
                Case "listbox"
                    CType(Sortie, ListBox).Items.Clear()
            End Select

            'On synchronise le ppcsys.db
            Upload_ppcsysDB(ppc, app.appDir & "\", ppcAppDir)

            ' The local upload folder is required; without it the whole upload fails with -1.
            dirList = app.appDir & "\upload\"

            If Not Directory.Exists(dirList) Then
                ppc = Nothing
                appError = dirList & " introuvable"
                Return -1
            End If

            ' Entries are kept as full local paths so the optional device-id subfolder files can
            ' be appended in the same form.
            lbFiles = Array.ConvertAll(Directory.GetFiles(dirList, "*.db"), Function(f) dirList & Path.GetFileName(f))
            Dim dblen As Integer = lbFiles.Length
            Dim files() As String
            Dim a As Integer
            ' Files from the subfolder named after the device ID are appended to the root files.
            If ID.Length > 0 Then
                dblen = lbFiles.Length
                ID = ID & "\"
                If Directory.Exists(dirList & ID) = True Then
                    files = Directory.GetFiles(dirList & ID, "*.db")
                    For a = 0 To files.Length - 1
                        ' Example: 2 root files and 3 files in the id subfolder give indices 2, 3
                        ' and 4, for a final length of 5.
                        ReDim Preserve lbFiles(dblen + a)
                        lbFiles(dblen + a) = dirList & ID & Path.GetFileName(files(a))
                    Next
                    ReDim files(0)
                End If
            End If
            If lbFiles.Length = 0 Then
                ppc = Nothing
                Return 0
            End If
            ' The result is the number of files found, including any skipped by the filter, unless
            ' a failure sets it to -1.
            stt = lbFiles.Length


            Select Case sortieType
                Case "listbox"
                    If DBFiltre = "" Then
                        For i = 0 To lbFiles.Length - 1
                            ' The entry is reduced to a path relative to the upload folder, for
                            ' example "DEV1\x.db" for a file in the id subfolder.
                            lbFiles(i) = lbFiles(i).Replace(dirList, "")
                            CType(Sortie, ListBox).Items.Add(lbFiles(i) & "... EXPORT")
                            CType(Sortie, ListBox).Refresh()
                            If ID.Length > 0 Then
                                ' Example: with id "DEV1", ID is now "DEV1\". "DEV1\x.db" loses
                                ' that prefix and goes to ppcDataDir & "x.db", so all files land
                                ' flat in the device data folder.
                                PPCDeviceFile = ppcDataDir & lbFiles(i).Replace(ID, "")
                            Else
                                PPCDeviceFile = ppcDataDir & lbFiles(i)
                            End If

                            ' An existing device file is never overwritten. The local file stays
                            ' and the run is marked -1.
                            If ppc.isPPCFileExist(PPCDeviceFile) Then
                                CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) = CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) & " ECHEC"
                                stt = -1
                            Else
                                If ID.Length > 0 Then
                                    PPCDeviceFile = ppcDataDir & lbFiles(i).Replace(ID, "")
                                Else
                                    PPCDeviceFile = ppcDataDir & lbFiles(i)
                                End If
                                If ppc.PCtoPPC_CopyFile(dirList & lbFiles(i), PPCDeviceFile) = True Then
                                    CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) = CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) & " OK"
                                    ' The local file is deleted only after a successful copy, so
                                    ' it is not sent again on the next run.
                                    File.Delete(dirList & lbFiles(i))
                                Else
                                    CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) = CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) & " ECHEC"
                                    stt = -1
                                End If
                            End If
                        Next
                    Else
                        For i = 0 To lbFiles.Length - 1
                            ' The type is read while the entry is still a full local path. Files
                            ' of another type are skipped silently and are neither sent nor
                            ' deleted.
                            If DBFiltre.CompareTo(GetDBType(lbFiles(i))) = 0 Then
                                lbFiles(i) = lbFiles(i).Replace(dirList, "")
                                CType(Sortie, ListBox).Items.Add(lbFiles(i) & "... EXPORT")
                                CType(Sortie, ListBox).Refresh()
                                If ID.Length > 0 Then
                                    PPCDeviceFile = ppcDataDir & lbFiles(i).Replace(ID, "")
                                Else
                                    PPCDeviceFile = ppcDataDir & lbFiles(i)
                                End If
                                If ppc.isPPCFileExist(PPCDeviceFile) Then
                                    CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) = CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) & " ECHEC"
                                    stt = -1
                                Else
                                    If ID.Length > 0 Then
                                        PPCDeviceFile = ppcDataDir & lbFiles(i).Replace(ID, "")
                                    Else
                                        PPCDeviceFile = ppcDataDir & lbFiles(i)
                                    End If

                                    If ppc.PCtoPPC_CopyFile(dirList & lbFiles(i), PPCDeviceFile) = True Then
                                        CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) = CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) & " OK"
                                        File.Delete(dirList & lbFiles(i))
                                    Else
                                        CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) = CType(Sortie, ListBox).Items(CType(Sortie, ListBox).Items.Count - 1) & " ECHEC"
                                        stt = -1
                                    End If
                                End If
                            End If
                        Next

                    End If
                Case Else
                    Dim frmP As FrmPatience
                    frmP = New FrmPatience
                    frmP.InitProgressBar(lbFiles.Length)
                    frmP.Text = "Synchronisation : envoi des fichiers"
                    ' This progress-window path does the same work as the list-box path, but
                    ' records the reason for each failure in appError instead of marking a list
                    ' line.
                    If DBFiltre = "" Then
                        frmP.Show()
                        For i = 0 To lbFiles.Length - 1
                            lbFiles(i) = lbFiles(i).Replace(dirList, "")
                            If ID.Length > 0 Then
                                PPCDeviceFile = ppcDataDir & lbFiles(i).Replace(ID, "")
                            Else
                                PPCDeviceFile = ppcDataDir & lbFiles(i)
                            End If
                            If ppc.isPPCFileExist(PPCDeviceFile) Then
                                appError = "le fichier " & PPCDeviceFile & " existe déjà"
                                stt = -1
                            Else
                                If ID.Length > 0 Then
                                    PPCDeviceFile = ppcDataDir & lbFiles(i).Replace(ID, "")
                                Else
                                    PPCDeviceFile = ppcDataDir & lbFiles(i)
                                End If

                                If ppc.PCtoPPC_CopyFile(dirList & lbFiles(i), PPCDeviceFile) = True Then
                                    File.Delete(dirList & lbFiles(i))
                                Else
                                    ' The transfer object's gErreur text is added to the message.
                                    appError = "la copie du fichier " & dirList & lbFiles(i) & " vers " & PPCDeviceFile & " a échoué." & ppc.gErreur
                                    stt = -1
                                    If debugMode Then
                                        If ID.Length > 0 Then
                                            PPCDeviceFile = ppcDataDir & lbFiles(i).Replace(ID, "")
                                        Else
                                            PPCDeviceFile = ppcDataDir & lbFiles(i)
                                        End If
                                        MsgBox("PCtoPPC_CopyFile " & dirList & lbFiles(i) & " vers " & PPCDeviceFile)
                                    End If
                                End If
                            End If
                            frmP.SetProgressBarValue(i + 1)
                        Next
                    Else
                        frmP.Show()
                        For i = 0 To lbFiles.Length - 1
                            If DBFiltre.CompareTo(GetDBType(lbFiles(i))) = 0 Then
                                lbFiles(i) = lbFiles(i).Replace(dirList, "")
                                If ID.Length > 0 Then
                                    PPCDeviceFile = ppcDataDir & lbFiles(i).Replace(ID, "")
                                Else
                                    PPCDeviceFile = ppcDataDir & lbFiles(i)
                                End If
                                If ppc.isPPCFileExist(PPCDeviceFile) Then
                                    appError = "le fichier " & PPCDeviceFile & " existe déjà"
                                    stt = -1
                                Else
                                    If ID.Length > 0 Then
                                        PPCDeviceFile = ppcDataDir & lbFiles(i).Replace(ID, "")
                                    Else
                                        PPCDeviceFile = ppcDataDir & lbFiles(i)
                                    End If

                                    If ppc.PCtoPPC_CopyFile(dirList & lbFiles(i), PPCDeviceFile) = True Then
                                        File.Delete(dirList & lbFiles(i))
                                    Else
                                        appError = "la copie du fichier " & dirList & lbFiles(i) & " vers " & PPCDeviceFile & " a échoué." & ppc.gErreur
                                        stt = -1
                                        If debugMode Then
                                            If ID.Length > 0 Then
                                                PPCDeviceFile = ppcDataDir & lbFiles(i).Replace(ID, "")
                                            Else
                                                PPCDeviceFile = ppcDataDir & lbFiles(i)
                                            End If
                                            MsgBox("PCtoPPC_CopyFile " & dirList & lbFiles(i) & " vers " & PPCDeviceFile)
                                        End If
                                    End If
                                End If
                            End If
                            frmP.SetProgressBarValue(i + 1)
                        Next

                    End If

                    frmP.Close()
                    frmP = Nothing
            End Select
            ' When the device data folder cannot be resolved, the settings read failed and nothing
            ' is sent.
            result = stt
        Else
            appError = "Impossible de localiser l'application PelvaDor sur le PDA."
            If fSynchro IsNot Nothing Then
                MsgBox(appError)
            End If
            stt = -1
            result = stt
        End If

        ppc = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Pushes the two system databases into the device application folder. A missing local file
    ''' counts as success. The result is True only when neither existing file failed to copy. If the
    ''' first copy fails, the second is still attempted, but the result stays False.
    ''' </summary>
    Function Upload_ppcsysDB(ByVal PPC As PPCTransfert, ByVal localDir As String, ByVal PPCdir As String) As Boolean
        Dim result As Boolean = False
        Dim localFile As String
        Dim ppcFile As String
        If (PPC Is Nothing) Then Return False
        If (PPCdir = "") Then Return False
        If (localDir = "") Then Return False

        ppcFile = PPCdir & ppcsysDbNameCaronde
        localFile = localDir & ppcsysDbNameCaronde
        ' The first database decides whether the second is sent through the plain path or the
        ' debug-reporting path below.
        If File.Exists(localFile) Then
            result = PPC.PCtoPPC_CopyFile(localFile, ppcFile)
        Else
            result = True
        End If
        If result Then
            ppcFile = PPCdir & ppcsysDbNameBarcode
            localFile = localDir & ppcsysDbNameBarcode
            If File.Exists(localFile) Then
                result = PPC.PCtoPPC_CopyFile(localFile, ppcFile)
            Else
                result = True
            End If
        Else
            ppcFile = PPCdir & ppcsysDbNameBarcode
            localFile = localDir & ppcsysDbNameBarcode
            If File.Exists(localFile) Then
                If debugMode Then
                    MsgBox("Upload " & localFile)
                End If
                If PPC.PCtoPPC_CopyFile(localFile, ppcFile) = False Then
                    If debugMode Then
                        MsgBox("Upload sysfile error")
                    End If

                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the VALEUR stored under the GENERAL parameter of a database, or "" when the file is
    ''' missing, the query fails, there is no row, or the value is NULL. Callers compare this with
    ''' DBFiltre using String.CompareTo, which is case-sensitive.
    ''' </summary>
    Function GetDBType(ByVal f As String) As String
        Dim sdb As SQLiteDBTools
        Dim s As String
        If File.Exists(f) Then
            sdb = New SQLiteDBTools(f)
            s = ""
            ' Only the first matching row is read, and the reader is closed before the connection.
            If sdb.ExecuteSimpleSQL("SELECT [VALEUR] FROM [PARAMS] WHERE [PARAM] like 'GENERAL'") IsNot Nothing Then
                If sdb.dr.Read Then
                    If Convert.IsDBNull(sdb.dr(0)) = False Then
                        s = CStr(sdb.dr(0))
                    End If
                End If
                sdb.dr.Close()
            End If
            sdb.CloseConnexion()
            sdb = Nothing
            Return s
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Copies the device's XML settings file to appDir &amp; localPA and reads the application,
    ''' data, return and photo folders and the device id from its general node. It returns False,
    ''' leaving the ByRef values unchanged, when the file is missing, cannot be copied, or has no
    ''' general node.
    ''' </summary>
    Function GetPPCINI_file(ByRef PPC As PPCTransfert, ByVal localPA As String, ByRef PPCAppDir As String, ByRef PPCDataDir As String, ByRef PPCRetourDir As String, ByRef PPCID As String) As Boolean
        Dim localPA_fn As String
        Dim xml As XmlInfo

        localPA_fn = app.appDir & localPA

        If PPC.isPPCFileExist(iniPA) Then
            If PPC.PPCtoPC_CopyFile(iniPA, localPA_fn) Then
                xml = New XmlInfo
                xml.OpenFile(localPA_fn)
                ' Every value read below is also stored in the shared ppcIni, which downloadPhotos
                ' uses later.
                If xml.CD("general") Then
                    PPCAppDir = xml.Value("appDir")
                    ppcIni.appDir = PPCAppDir

                    PPCDataDir = xml.Value("dirDB")
                    ppcIni.dirDB = PPCDataDir
                    If xml.CD("dirDB") Then
                        ' A relatif="1" attribute means the folder is relative to the application
                        ' folder. Example: appDir "\App\" with dirDB "data\" gives "\App\data\".
                        If xml.Attribute("relatif") = "1" Then
                            PPCDataDir = PPCAppDir & PPCDataDir
                            ppcIni.dirDB = PPCDataDir
                        End If
                        ' Moves back up to general so the next Value call reads a sibling of
                        ' dirDB.
                        xml.CD("..")
                    End If
                    PPCRetourDir = xml.Value("dirRetour")
                    ppcIni.dirRetour = PPCRetourDir
                    If xml.CD("dirRetour") Then
                        If xml.Attribute("relatif") = "1" Then
                            PPCRetourDir = PPCAppDir & PPCRetourDir
                            ppcIni.dirRetour = PPCRetourDir
                        End If
                        xml.CD("..")
                    End If

                    PPCID = xml.Value("id")
                    ppcIni.id = PPCID

                    ' The photo folder goes only into ppcIni. Like the other folders, it is made
                    ' absolute when marked relatif.
                    ppcIni.dirPhotos = xml.Value("dirPhotos")
                    If xml.CD("dirPhotos") Then
                        If xml.Attribute("relatif") = "1" Then
                            ppcIni.dirPhotos = ppcIni.appDir & ppcIni.dirPhotos
                        End If
                        xml.CD("..")
                    End If
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Connects, reads the device folders, and hands the open transfer object and the folders to
    ''' the maintenance dialog. The dialog opens only when the settings read succeeds.
    ''' </summary>
    Function maintenance() As Boolean
        Dim ppc As PPCTransfert = New PPCTransfert
        Dim ppcRetourDir As String = ""
        Dim ppcDataDir As String = ""
        Dim ppcAppDir As String = ""
        Dim ID As String = ""

        If ppc.connect = False Then
            appError = "Impossible de se connecter au périphérique"
            MsgBox(appError)
            Return False
        End If

        If GetPPCINI_file(ppc, "temp.xml", ppcAppDir, ppcDataDir, ppcRetourDir, ID) Then
            Dim maintFrm As FrmMaintenance

            maintFrm = New FrmMaintenance
            maintFrm.DataDir = ppcDataDir
            maintFrm.RetourDir = ppcRetourDir
            maintFrm.PPC = ppc
            maintFrm.ShowDialog()
            maintFrm = Nothing
        End If
        ppc = Nothing
    End Function

    ''' <summary>
    ''' Mirrors one local folder, such as modelsr\, into the same relative folder under
    ''' DataDeviceDir. The device folder is deleted and recreated, then each top-level local file is
    ''' copied. It returns 0 when done or when there is nothing to copy, and -1 on a connection
    ''' failure or exception.
    ''' </summary>
    Private Function SynchroDossier(ByVal path As String) As Integer
        Dim files() As String
        Dim i As Integer
        Dim copyOk As Boolean
        Dim dstDir As String
        Dim srcDir As String
        Dim ppc As PPCTransfert = New PPCTransfert
        If ppc.connect = False Then
            appError = "Impossible de se connecter au périphérique"
            If fSynchro IsNot Nothing Then
                MsgBox(appError)
            End If
            Return -1
        End If

        ' DataDeviceDir is empty until Download or Upload has read the device settings; in that
        ' case nothing is copied and 0 is returned.
        If DataDeviceDir <> "" Then
            dstDir = DataDeviceDir & path
            srcDir = app.appDir & path
            If Not Directory.Exists(srcDir) Then Return 0
            Try
                files = Directory.GetFiles(srcDir)
                i = UBound(files)

                ' An empty listing gives UBound -1 and returns 0 before the device folder is
                ' touched, so an empty local folder never clears the device copy.
                If (i = 0) Then
                    If files(i) = "" Then
                        Return 0
                    End If
                ElseIf (i < 0) Then
                    Return 0
                End If

            Catch ex As Exception
                Return 0
            End Try

            Try
                ' Deleting first means files removed locally also disappear from the device
                ' folder.
                ppc.PPC_DeleteFolder(dstDir)
                ppc.createDir(dstDir)
                For i = 0 To UBound(files)
                    files(i) = IO.Path.GetFileName(files(i))
                    copyOk = ppc.PCtoPPC_CopyFile(srcDir & files(i), dstDir & files(i))
                Next
            Catch ex As Exception
                Return -1
            End Try
        End If
        ppc = Nothing
        Return 0
    End Function

    ''' <summary>
    ''' Plain holder for the folders and id read from the device settings by GetPPCINI_file.
    ''' </summary>
    Public Class clsPocketTelvitiaInfos
        Public appDir As String
        Public id As String
        Public dirRetour As String
        Public dirPhotos As String
        Public dirDB As String
    End Class
End Module
