' Synchronises database files, photos and model files between this PC and an Android device over
' adb, and records the outcome in an INI file. Main reads the application INI and ppcsync.ini,
' resolves the adb executable and the sync mode, and either rewrites the SYNCHRO keys or hands off
' to synchroByManagedADB. That routine builds a NorvaToice device object and runs Download,
' Upload, both or Maintenance, then pushes models and ppcsys files. The steps share module-level
' state (myDevice, fPatience, iniF, mode, firstTimeInit), so Main must fill appPath, adbExe and
' mode before any transfer runs. synchroByAdbCmd does a similar exchange by calling adb.exe
' directly through adb_cmd.
Imports Managed.Adb
Imports System.IO
Imports System.Threading


Module ModAndroidSynchro

    ''' <summary>
    ''' Class utilisée pour récupérer la configuration au format json de Android
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class ClsAndroidConfig

        ''' <summary>
        ''' Remote data directory read from the device's config.ini; synchroByAdbCmd appends "/" to
        ''' it to form remoteDataPath.
        ''' </summary>
        Public Property DATADIR As String

        ''' <summary>
        ''' When non-empty, used as an extra subfolder name under the local download and upload
        ''' folders.
        ''' </summary>
        Public Property MOBILEID As String

        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' Pairs the product name and serial number of a device; GetFirstConnectedDeviceSerialNumber
    ''' fills it from the first listed device.
    ''' </summary>
    Public Class AndroidDevice
        Public Sub New(name As String, sn As String)
            TargetName = name
            TargetSerialNumber = sn
        End Sub
        Public TargetName As String
        Public TargetSerialNumber As String
    End Class

    ''' <summary>
    ''' Local folder names are relative to appPath and end in a backslash; the remote ones below get
    ''' their backslashes turned into "/" before being sent to adb.
    ''' </summary>
    Const cDownloadFolder As String = "download\"
    Const cUploadFolder As String = "upload\"
    Const cAppPhotosFolder As String = "photos\"
    Const cModelsR As String = "modelsr\"
    Const cModelsM As String = "modelsm\"
    Const cRetourFolder As String = "retour\"
    Const cRemoteDataFolder As String = "bdd\"
    Const cRemotePpcsysFolder As String = "ppcsys\"
    Const cRemotePhotosFolder As String = "photos\"
    Const cRemoteModelsR As String = "modelsr\"
    Const cRemoteModelsM As String = "modelsm\"
    Const cPpcsysR As String = "ppcsysr.db"
    Const cPpcsysM As String = "ppcsysm.db"


    ''' <summary>
    ''' Read from GENERAL/ADBEXE; Main makes it absolute when it contains no colon.
    ''' </summary>
    Dim adbExe As String
    Dim appPath As String
    ''' <summary>
    ''' Set only by synchroByAdbCmd, from DATADIR plus a trailing "/".
    ''' </summary>
    Dim remoteDataPath As String
    Dim myApp As AppTools
    ''' <summary>
    ''' Objet Log tracing
    ''' </summary>
    ''' <remarks></remarks>
    Public myLog As LogTracing
    ''' <summary>
    ''' Objet INIFile pour la gestion du fichier ppcsync.ini
    ''' </summary>
    ''' <remarks></remarks>
    Dim iniF As INIFile
    ''' <summary>
    ''' Created by synchroByManagedADB; initDevice reuses it instead of building a second one.
    ''' </summary>
    Dim myDevice As NorvaToice

    ''' <summary>
    ''' Fichier de configuration
    ''' </summary>
    ''' <remarks></remarks>
    Const ppcsynchroFileINI = "ppcsync.ini"

    ''' <summary>
    ''' Mode de synchro PERMANENT ou NONPERMANENT
    ''' </summary>
    ''' <remarks></remarks>
    Dim mode As String
    ''' <summary>
    ''' Filtre sur la synchro
    ''' </summary>
    ''' <remarks></remarks>
    Dim DBFiltre As String
    ''' <summary>
    ''' Created on first use by PatienceMsg and shared by every step; closeMe is called between
    ''' steps.
    ''' </summary>
    Dim fPatience As FrmPatience

    ''' <summary>
    ''' Les fichiers de Models Caronde et Code Barre Metier pour AppPaie sont dans /sdcard/android/legacy/telbevan/modelsr et modelsm/
    ''' Pour AppTour ils sont dans /storage/emulated/0/telbevan/modelsr et modelsm
    ''' </summary>
    ''' <remarks></remarks>
    Dim legacyMode As Boolean = False
    ''' <summary>
    ''' From GENERAL/ADBSHELL: "0" turns it off and any other value, including empty, turns it on.
    ''' Passed to NorvaToice as the shell mode.
    ''' </summary>
    Dim adbShell As Boolean = True

    ''' <summary>
    ''' Mode debug
    ''' </summary>
    ''' <remarks></remarks>
    Dim debugMode As Boolean = False

    ''' <summary>
    ''' Executable path from PARAM/WEBSYNCHRO; Main tries it as given, then relative to the
    ''' application folder.
    ''' </summary>
    Dim webSynchroApp As String = ""
    ''' <summary>
    ''' Web synchro, il y a survenance d'un web service lors de l'opération de récupération
    ''' ou d'envoi des données
    ''' </summary>
    ''' <remarks></remarks>
    Dim webSynchro As Boolean = False

    ''' <summary>
    ''' Affiche le résultat i.e err.description from objet INIfile
    ''' </summary>
    ''' <remarks></remarks>
    Dim synchroAfficheResultat As Boolean = False

    ''' <summary>
    ''' Only the first initDevice call shows the connection wait window; after that the flag stays
    ''' False.
    ''' </summary>
    Dim firstTimeInit As Boolean = True

    ''' <summary>
    ''' Runs a whole exchange through adb.exe command lines. It pulls the device's config.ini, then
    ''' the remote retour folder. It copies each db into download, pulls the matching photo folder
    ''' and removes the remote copies. It then pushes the upload dbs, the models and the ppcsys
    ''' files. Any failure in the first two stages writes to the console, waits for a key and stops
    ''' before anything is pushed.
    ''' </summary>
    Private Sub synchroByAdbCmd()
        Dim macadr As String = ""
        Dim localdownloadfolder As String = cDownloadFolder
        Dim localuploadfolder As String = cUploadFolder

        ' Removes a stale copy so that the Exists check after the pull reflects only this pull.
        If (System.IO.File.Exists(appPath & "config.ini")) Then System.IO.File.Delete(appPath & "config.ini")
        ' The local path is quoted and given forward slashes because it is passed on adb's command
        ' line.
        adb_cmd("pull", "/sdcard/Telbevan/config.ini " & Chr(34) & appPath.Replace("\", "/") & Chr(34))
        If (System.IO.File.Exists(appPath & "config.ini")) Then
            Dim conf As ClsAndroidConfig
            Dim jsonstring As String
            jsonstring = System.IO.File.ReadAllText(appPath & "config.ini")
            ' config.ini holds JSON whose DATADIR and MOBILEID fields map onto ClsAndroidConfig.
            conf = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ClsAndroidConfig)(jsonstring)
            ' DATADIR "/storage/emulated/0/telbevan/data" gives ".../data/". In legacy mode,
            ' "storage/emulated/0/" becomes "storage/emulated/legacy/".
            remoteDataPath = conf.DATADIR & "/"
            If legacyMode Then remoteDataPath = remoteDataPath.Replace("storage/emulated/0/", "storage/emulated/legacy/")
            macadr = conf.MOBILEID
            ' Example: MOBILEID "ABC" turns "download\" into "download\ABC\"; the upload subfolder
            ' gets the same suffix later.
            If macadr <> "" Then
                localdownloadfolder &= macadr & "\"
            End If

            ' A failed delete of the temporary config copy is ignored, because the configuration
            ' has already been read.
            Try
                System.IO.File.Delete(appPath & "config.ini")
            Catch ex As Exception
            End Try
        Else
            Console.Out.WriteLine("fichier " & appPath & "config.ini introuvable, vérifier la connexion avec le mobile, débogage actif")
            Console.ReadKey()
            Exit Sub
        End If


        ' Clears any earlier local retour folder so that only files from this pull are processed;
        ' if it cannot be removed, the run stops.
        If (System.IO.Directory.Exists(appPath & cRetourFolder)) Then
            Try
                System.IO.Directory.Delete(appPath & cRetourFolder, True)
            Catch ex As Exception
                Console.Out.WriteLine(ex.Message)
                Console.ReadKey()
                Exit Sub
            End Try
        End If
        Console.Out.WriteLine("Récupération des données dans " & remoteDataPath & "retour\vers " & appPath.Replace("\", "/"))
        ' Pulling the remote retour directory creates appPath\retour\ locally, which the next
        ' check relies on.
        adb_cmd("pull", Chr(34) & remoteDataPath & cRetourFolder.Replace("\", "/") & Chr(34) & " " & Chr(34) & appPath.Replace("\", "/") & Chr(34))
        If (System.IO.Directory.Exists(appPath & cRetourFolder)) Then
            Try
                Dim fileListR As String()
                Dim i As Integer
                fileListR = Directory.GetFiles(appPath & cRetourFolder)

                If (Not System.IO.Directory.Exists(appPath & localdownloadfolder)) Then
                    System.IO.Directory.CreateDirectory(appPath & localdownloadfolder)
                End If
                If (Not System.IO.Directory.Exists(appPath & cAppPhotosFolder)) Then
                    System.IO.Directory.CreateDirectory(appPath & cAppPhotosFolder)
                End If
                For i = 0 To fileListR.Length - 1
                    Dim fname As String
                    fname = Path.GetFileName(fileListR(i))
                    ' copydb does not overwrite: an existing target gets a renamed copy instead.
                    copydb(fileListR(i), appPath & localdownloadfolder & fname)

                    '/telbevan/data/photos/xxxxxxxxxxxxxx(=non du fichier db)/*.png
                    Dim id As String = fname.Substring(0, fname.IndexOf("."))
                    ' Pulls the remote photos/<id>/ folder into the local photos folder, which
                    ' yields photos\<id>\ when it exists on the device.
                    adb_cmd("pull", Chr(34) & remoteDataPath & cRemotePhotosFolder.Replace("\", "/") & id & "/" & Chr(34) & " " & Chr(34) & appPath.Replace("\", "/") & cAppPhotosFolder.Replace("\", "/") & Chr(34))
                    '/telbevan/data/photos/xxxxxxxxxxxxxx(=non du fichier db)/*.png
                    If (System.IO.Directory.Exists(appPath & cAppPhotosFolder & id & "\")) Then
                        If (Directory.EnumerateFiles(appPath & cAppPhotosFolder & id & "\").Count > 0) Then
                            adb_cmd("shell rm -r", Chr(34) & remoteDataPath & cRemotePhotosFolder.Replace("\", "/") & id.Replace(" ", "\ ") & "/" & Chr(34))
                        End If
                    End If

                    ' The remote retour db is deleted in every loop pass that reaches this line,
                    ' whatever copydb returned.
                    adb_cmd("shell rm -f", Chr(34) & remoteDataPath & cRetourFolder.Replace("\", "/") & id.Replace(" ", "\ ") & ".db" & Chr(34))
                Next
                ' The local staging folder is removed once all files have been distributed.
                System.IO.Directory.Delete(appPath & cRetourFolder, True)
            Catch ex As Exception
                Console.Out.WriteLine(ex.Message)
                Console.ReadKey()
                Exit Sub
            End Try
        End If
        'Upload
        Dim fileList As String()
        Dim j As Integer
        ' Pushes the top-level *.db files of upload\ into the remote bdd folder; the MOBILEID
        ' subfolder is checked only when upload\ itself exists.
        If (System.IO.Directory.Exists(appPath & localuploadfolder)) Then
            fileList = Directory.GetFiles(appPath & localuploadfolder, "*.db", SearchOption.TopDirectoryOnly)
            For j = 0 To fileList.Length - 1
                Console.Out.WriteLine("push " & Chr(34) & fileList(j).Replace("\", "/") & Chr(34) & " " & Chr(34) & "/" & remoteDataPath & cRemoteDataFolder.Replace("\", "/") & Chr(34))
                adb_cmd("push", Chr(34) & fileList(j).Replace("\", "/") & Chr(34) & " " & Chr(34) & "/" & remoteDataPath & cRemoteDataFolder.Replace("\", "/") & Chr(34))
            Next
            If (macadr <> "") Then
                localuploadfolder &= macadr & "\"
                If (System.IO.Directory.Exists(appPath & localuploadfolder)) Then
                    fileList = Directory.GetFiles(appPath & localuploadfolder, "*.db", SearchOption.TopDirectoryOnly)
                    For j = 0 To fileList.Length - 1
                        Console.Out.WriteLine("push " & Chr(34) & fileList(j).Replace("\", "/") & Chr(34) & " " & Chr(34) & "/" & remoteDataPath & cRemoteDataFolder.Replace("\", "/") & Chr(34))
                        adb_cmd("push", Chr(34) & fileList(j).Replace("\", "/") & Chr(34) & " " & Chr(34) & "/" & remoteDataPath & cRemoteDataFolder.Replace("\", "/") & Chr(34))
                    Next
                End If
            End If
        End If

        'Envoi des modèles modelsr
        Dim fileListModelsR As String()
        Dim k As Integer
        ' Model files from modelsr\ and then modelsm\ are pushed into the matching remote folders;
        ' subfolders are not scanned.
        If (System.IO.Directory.Exists(appPath & cModelsR)) Then
            fileListModelsR = Directory.GetFiles(appPath & cModelsR, "*.db", SearchOption.TopDirectoryOnly)
            For k = 0 To fileListModelsR.Length - 1
                Console.Out.WriteLine("push " & Chr(34) & fileListModelsR(k).Replace("\", "/") & Chr(34) & " " & Chr(34) & "/" & remoteDataPath & cRemoteModelsR.Replace("\", "/") & Chr(34))
                adb_cmd("push", Chr(34) & fileListModelsR(k).Replace("\", "/") & Chr(34) & " " & Chr(34) & "/" & remoteDataPath & cRemoteModelsR.Replace("\", "/") & Chr(34))
            Next
        End If

        'Envoi des modèles modelsm
        If (System.IO.Directory.Exists(appPath & cModelsM)) Then
            Dim fileListModelsM As String()
            Dim l As Integer
            fileListModelsM = Directory.GetFiles(appPath & cModelsM, "*.db", SearchOption.TopDirectoryOnly)
            For l = 0 To fileListModelsM.Length - 1
                Console.Out.WriteLine("push " & Chr(34) & fileListModelsM(l).Replace("\", "/") & Chr(34) & " " & Chr(34) & "/" & remoteDataPath & cRemoteModelsM.Replace("\", "/") & Chr(34))
                adb_cmd("push", Chr(34) & fileListModelsM(l).Replace("\", "/") & Chr(34) & " " & Chr(34) & "/" & remoteDataPath & cRemoteModelsM.Replace("\", "/") & Chr(34))
            Next
        End If

        'Envoi du fichier ppcsysm.db
        If (System.IO.File.Exists(appPath & cPpcsysM)) Then
            Console.Out.WriteLine("push " & Chr(34) & appPath.Replace("\", "/") & cPpcsysM & Chr(34) & " " & Chr(34) & "/" & remoteDataPath & cRemotePpcsysFolder.Replace("\", "/") & Chr(34))
            adb_cmd("push", Chr(34) & appPath.Replace("\", "/") & cPpcsysM & Chr(34) & " " & Chr(34) & "/" & remoteDataPath & cRemotePpcsysFolder.Replace("\", "/") & Chr(34))
        End If
        If (System.IO.File.Exists(appPath & cPpcsysR)) Then
            Console.Out.WriteLine("push " & Chr(34) & appPath.Replace("\", "/") & cPpcsysR & Chr(34) & " " & Chr(34) & "/" & remoteDataPath & cRemotePpcsysFolder.Replace("\", "/") & Chr(34))
            adb_cmd("push", Chr(34) & appPath.Replace("\", "/") & cPpcsysR & Chr(34) & " " & Chr(34) & "/" & remoteDataPath & cRemotePpcsysFolder.Replace("\", "/") & Chr(34))
        End If
    End Sub

    ''' <summary>
    ''' Returns the first command-line argument after index 0 that does not start with "-", or
    ''' Nothing. Example: {"app", "download", "-F", "vip"} gives "download".
    ''' </summary>
    Private Function getAppMode() As String
        If myApp.CMDLineArgs.Length > 1 Then
            For i As Integer = 1 To myApp.CMDLineArgs.Length - 1
                If myApp.CMDLineArgs(i).Substring(0, 1).CompareTo("-") <> 0 Then Return myApp.CMDLineArgs(i)
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Log then Trace si Debug Mode actif
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    Public Sub logme(ByVal msg As String)
        ' debugMode is set only after Main has read ppcsync.ini, so messages logged before that
        ' are dropped.
        If debugMode Then
            myLog.Trace(msg)
        End If
    End Sub

    ''' <summary>
    ''' Order matters: read the application INI for adb settings, check adb, switch iniF to
    ''' ppcsync.ini, read PARAM keys, reset RET/ISDONE, resolve mode and filter, then dispatch. The
    ''' process ends with End, so nothing runs after Main.
    ''' </summary>
    Sub Main()
        myApp = New AppTools

        ' This first INI is the application's own file and supplies the GENERAL keys; iniF is
        ' replaced by ppcsync.ini below.
        iniF = New INIFile(myApp.appDir & myApp.appINIFile)
        'Lecture du fichier de conf
        adbExe = iniF.GetCle("GENERAL", "ADBEXE")
        ' Any non-empty LEGACY value turns legacy mode on.
        If iniF.GetCle("GENERAL", "LEGACY") <> "" Then legacyMode = True
        If iniF.GetCle("GENERAL", "ADBSHELL") = "0" Then
            adbShell = False
        Else
            adbShell = True
        End If


        myLog = New LogTracing(myApp.appDir, "adb_", True) 'Pour forcer la trace utiliser le paramètre de démarrage /debug
        appPath = myApp.appDir

        ' A path with no colon is treated as relative to the application folder, e.g.
        ' "adb\adb.exe" becomes appDir & "adb\adb.exe".
        If adbExe.IndexOf(":") < 0 Then
            If System.IO.File.Exists(myApp.appDir & adbExe) Then
                adbExe = myApp.appDir & adbExe
            Else
                MsgBox("Adb introuvable")
                Exit Sub
            End If
        Else
            If Not System.IO.File.Exists(adbExe) Then
                MsgBox("Adb introuvable")
                Exit Sub
            End If
        End If

        Dim iniFileName = myApp.appDir & ppcsynchroFileINI
        ' Without ppcsync.ini the program ends silently, with no message and no RET keys written.
        If Not System.IO.File.Exists(iniFileName) Then
            myApp = Nothing
            Exit Sub
        Else
            iniF = New INIFile(iniFileName)
        End If

        debugMode = False
        If iniF.GetCle("PARAM", "DEBUG") = "1" Then
            debugMode = True
        End If

        webSynchroApp = iniF.GetCle("PARAM", "WEBSYNCHRO")
        webSynchro = False
        ' A failure while checking either path leaves webSynchro False, so web synchronisation is
        ' skipped.
        If webSynchroApp <> "" Then
            Try
                If Not System.IO.File.Exists(webSynchroApp) Then
                    webSynchroApp = myApp.appDir & "\" & webSynchroApp
                    If System.IO.File.Exists(webSynchroApp) Then
                        webSynchro = True
                    End If
                Else
                    webSynchro = True
                End If
            Catch ex As Exception
                webSynchro = False
            End Try
        End If
        If iniF.GetCle("PARAM", "AFFICHERESULTAT") = "1" Then
            synchroAfficheResultat = True
        End If

        ' RET/ISDONE is reset to "0" before any work, so it reads as not done unless a transfer
        ' later sets "-1".
        iniF.SetCle("RET", "ISDONE", "0")
        DBFiltre = ""
        ' The mode comes from the first non-dash argument; "auto" or no argument falls back to
        ' SYNCHRO/type and FILTRE/type. A "-F value" pair then overrides the filter, but only when
        ' an argument was given. Example: {"app", "auto", "-F", "vip"} takes the mode from the INI
        ' and sets DBFiltre to "vip".
        If myApp.CMDLineArgs.Length > 1 Then
            mode = getAppMode()
            If mode IsNot Nothing Then
                Dim i As Integer = 0
                If mode.CompareTo("auto") = 0 Then
                    mode = iniF.GetCle("SYNCHRO", "type")
                    DBFiltre = iniF.GetCle("FILTRE", "type")
                End If
                'Traitement du filtre -F typeFiltre par la ligne de commande
                i = Array.IndexOf(myApp.CMDLineArgs, "-F")
                ' i > 0 skips index 0, and i < Length - 1 ensures a value follows "-F".
                If i > 0 AndAlso i < myApp.CMDLineArgs.Length - 1 Then
                    DBFiltre = myApp.CMDLineArgs(i + 1)
                End If
            Else
                mode = iniF.GetCle("SYNCHRO", "type")
                DBFiltre = iniF.GetCle("FILTRE", "type")
            End If
        Else
            mode = iniF.GetCle("SYNCHRO", "type")
            DBFiltre = iniF.GetCle("FILTRE", "type")
        End If
        ' The permanent and non-permanent modes only rewrite the SYNCHRO keys and transfer nothing
        ' in this run; every other value, including unrecognised ones, goes to the managed adb
        ' path.
        Select Case mode.ToLower
            Case "permanent", "permanente"
                iniF.SetCle("SYNCHRO", "type", "both")
                iniF.SetCle("SYNCHRO", "synchro", "-1")
            Case "nonpermanent", "nonpermanente"
                iniF.SetCle("SYNCHRO", "type", "")
                iniF.SetCle("SYNCHRO", "synchro", "0")

            Case Else
                If File.Exists(adbExe) Then
                    Try
                        synchroByManagedADB(adbShell)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                Else
                    Console.Out.WriteLine("Fichier adb introuvable")
                End If

        End Select
        GC.Collect()
        End
    End Sub


    ''' <summary>
    ''' Starts the adb bridge and returns the first listed device. The "no device" exception is
    ''' caught by its own Catch and rethrown with the "ADB error" prefix.
    ''' </summary>
    Private Function GetFirstConnectedDevice() As Device
        Try
            AndroidDebugBridge.CreateBridge(adbExe, True).Start()
            Dim devices As System.Collections.Generic.List(Of Device) = AdbHelper.Instance.GetDevices(AndroidDebugBridge.SocketAddress)
            If devices.Count < 1 Then
                Throw New SystemException("synchroByManagedADB - Aucun périphérique trouvé. Veuillez connecter un périphérique android")
            End If
            Return devices(0)
        Catch ex As Exception
            Throw New SystemException("synchroByManagedADB - ADB error " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like GetFirstConnectedDevice, but it logs the first device's properties and environment
    ''' variables (in debug mode only) and returns its product name and serial number. The bridge is
    ''' stopped on failure and left running on success.
    ''' </summary>
    Private Function GetFirstConnectedDeviceSerialNumber() As AndroidDevice
        Dim adb As AndroidDebugBridge = Nothing
        Try

            adb = AndroidDebugBridge.CreateBridge(adbExe, True)
            adb.Start()
            Dim devices As System.Collections.Generic.List(Of Device) = AdbHelper.Instance.GetDevices(AndroidDebugBridge.SocketAddress)
            If devices.Count < 1 Then
                If adb IsNot Nothing Then adb.Stop()
                Throw New SystemException("synchroByManagedADB - Aucun périphérique trouvé. Veuillez connecter un périphérique android")
            End If

            For Each kp In devices(0).Properties
                logme(String.Format("Propriétés du périphérique : {0} Key {1} : {2}", devices(0).SerialNumber, kp.Key, kp.Value))
            Next
            For Each item In devices(0).EnvironmentVariables
                logme(String.Format("Environnement variables du périphérique : {0} Key {1} : {2}", devices(0).SerialNumber, item.Key, item.Value))
            Next

            Return (New AndroidDevice(devices(0).Product, devices(0).SerialNumber))
        Catch ex As Exception
            If adb IsNot Nothing Then adb.Stop()
            Throw New SystemException("synchroByManagedADB - ADB error " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns the listed device whose serial number matches, or Nothing after logging when none
    ''' matches. It throws when no device is connected at all; the bridge is stopped only on the
    ''' exception path.
    ''' </summary>
    Public Function ADBConnectedAndroidDevice(serialNumber As String) As Device
        Dim adb As AndroidDebugBridge = Nothing
        Try
            adb = AndroidDebugBridge.CreateBridge(adbExe, True)
            adb.Start()

            Dim devices As System.Collections.Generic.List(Of Device) = AdbHelper.Instance.GetDevices(AndroidDebugBridge.SocketAddress)
            If devices.Count < 1 Then
                adb.Stop()
                Throw New SystemException("synchroByManagedADB - Aucun périphérique trouvé. Veuillez connecter un périphérique android")
            End If
            For Each dev In devices
                If dev.SerialNumber = serialNumber Then
                    logme("ADBConnectedAndroidDevice - périphérique trouvé : " & serialNumber)
                    Return dev
                End If
            Next
        Catch ex As Exception
            If adb IsNot Nothing Then adb.Stop()
            logme("synchroByManagedADB - ADB error " & ex.ToString)
            Throw New SystemException("synchroByManagedADB - ADB error " & ex.Message)
        End Try
        logme("ADBConnectedAndroidDevice périphérique introuvable. Vérifier la connexion. Numéro de série recherché : " & serialNumber)
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs the transfer for the current mode. "upload" runs the web synchronisation before
    ''' pushing, "download" runs it after pulling, and "both" does download, web, then upload. With
    ''' "both" the upload result overwrites the RET keys written by the download. APPBIDON/ISDONE is
    ''' set to "-1" on success and is never reset here.
    ''' </summary>
    Private Sub synchroByManagedADB(modeShell As Boolean)
        myDevice = New NorvaToice(appPath, adbExe, modeShell)
        ' myDevice was just assigned, so initDevice takes its reuse branch and returns
        ' isInitialized.
        If initDevice() Then

            Select Case mode.ToLower
                Case "upload"
                    launchWebSynchro()
                    If Upload() Then
                        iniF.SetCle("APPBIDON", "ISDONE", "-1")
                        iniF.SetCle("RET", "ISDONE", "-1")
                        iniF.SetCle("RET", "ERROR", "")
                    Else
                        iniF.SetCle("RET", "ERROR", myDevice.getLastError)
                        iniF.SetCle("RET", "ISDONE", "0")
                    End If
                Case "download"
                    If Download() Then
                        iniF.SetCle("APPBIDON", "ISDONE", "-1")
                        iniF.SetCle("RET", "ISDONE", "-1")
                        iniF.SetCle("RET", "ERROR", "")
                    Else
                        iniF.SetCle("RET", "ERROR", myDevice.getLastError)
                        iniF.SetCle("RET", "ISDONE", "0")
                    End If
                    launchWebSynchro()
                Case "both"
                    If Download() Then
                        iniF.SetCle("APPBIDON", "ISDONE", "-1")
                        iniF.SetCle("RET", "ISDONE", "-1")
                        iniF.SetCle("RET", "ERROR", "")
                    Else
                        iniF.SetCle("RET", "ERROR", myDevice.getLastError)
                        iniF.SetCle("RET", "ISDONE", "0")
                    End If
                    launchWebSynchro()
                    If Upload() Then
                        iniF.SetCle("APPBIDON", "ISDONE", "-1")
                        iniF.SetCle("RET", "ISDONE", "-1")
                        iniF.SetCle("RET", "ERROR", "")
                    Else
                        iniF.SetCle("RET", "ERROR", myDevice.getLastError)
                        iniF.SetCle("RET", "ISDONE", "0")
                    End If
                Case "maint"
                    Maintenance()
            End Select
            Select Case mode.ToLower
                ' Models and ppcsys files are pushed after every transfer mode, whether or not the
                ' transfer succeeded; "maint" skips them.
                Case "upload", "download", "both"
                    UploadModeles()
                    uploadPpcSysM()
                    uploadPpcSysR()
            End Select
        End If

        ' The device's adb is stopped even when initialisation failed.
        myDevice.stopADB()

        fPatience.Close()
    End Sub

    ''' <summary>
    ''' Blocks until the external web-sync program exits; errors are shown in a message box and do
    ''' not stop the transfer. Does nothing when webSynchro is False.
    ''' </summary>
    Private Function launchWebSynchro() As Boolean
        If webSynchro Then
            GC.Collect()
            PatienceMsg("Synchronisation Web : le délai peut être très long, veuillez patienter!", 1)
            Try
                Process.Start(webSynchroApp).WaitForExit()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            fPatience.closeMe()
        End If
    End Function


    ''' <summary>
    ''' Runs adbExe with "cmd prm" and overwrites the log file with that command line on each call.
    ''' Returns the process id as text when launch(3000) succeeds, else "0"; callers in this module
    ''' ignore the result.
    ''' </summary>
    Private Function adb_cmd(ByVal cmd, ByVal prm) As String
        Dim iReturn As String
        Dim cpt As New ProcessThreading(adbExe, cmd & " " & prm)
        System.IO.File.WriteAllText(myApp.appDir & myApp.appLogFile, adbExe & " " & cmd & " " & prm)
        If cpt.launch(3000) Then
            iReturn = cpt.pid.ToString
        Else
            iReturn = "0"
        End If
        Return iReturn
    End Function

    ''' <summary>
    ''' Returns True when src is missing (nothing copied) or the copy succeeds, and False on any
    ''' exception. If dst exists, it waits one second and inserts "_" plus the GetUnicName6 value
    ''' before ".db", e.g. "T1.db" becomes "T1_&lt;value&gt;.db". A dst without ".db" makes
    ''' Substring throw and returns False.
    ''' </summary>
    Private Function copydb(ByVal src As String, ByVal dst As String) As Boolean
        Try
            If File.Exists(src) Then
                If File.Exists(dst) Then
                    Thread.Sleep(1000)
                    dst = dst.Substring(0, dst.LastIndexOf(".db")) & "_" & VBNorvato.Unic.GetUnicName6 & ".db"
                End If
                File.Copy(src, dst)

            End If
            copydb = True
        Catch ex As Exception
            copydb = False
        End Try
    End Function

    ''' <summary>
    ''' Creates and shows the wait window once, then resets its bar to max and updates the text.
    ''' Refresh repaints it at once, because the calling thread stays busy with the transfer.
    ''' </summary>
    Private Sub PatienceMsg(msg As String, Optional max As Integer = 1)
        If fPatience Is Nothing Then
            fPatience = New FrmPatience
            fPatience.Show()
        End If
        fPatience.InitProgressBar(max)
        fPatience.setMsg(msg)
        fPatience.Refresh()
    End Sub

    ''' <summary>
    ''' Builds and initialises a NorvaToice (shell mode off) only when none exists; otherwise it
    ''' reports the existing one's isInitialized. Every transfer step calls it first, so a failed
    ''' device makes them all return their failure value.
    ''' </summary>
    Private Function initDevice() As Boolean
        Dim ok As Boolean
        If myDevice Is Nothing Then
            If firstTimeInit Then PatienceMsg("Connexion au périphérique. Veuillez patienter...", 1)
            myDevice = New NorvaToice(appPath, adbExe, False)
            ok = myDevice.init()
            If firstTimeInit Then fPatience.closeMe()
        Else
            If firstTimeInit Then PatienceMsg("Connexion au périphérique. Veuillez patienter...", 1)
            ok = myDevice.isInitialized
            If firstTimeInit Then fPatience.closeMe()
        End If
        firstTimeInit = False
        Return ok
    End Function

    ''' <summary>
    ''' Pulls every file of the remote retour folder into download, along with any photo folder of
    ''' the same base name. The remote copies are removed only after the local copy succeeds. An
    ''' empty name returned by copyFile_RemoteToPC stops the loop with False, leaving the rest on
    ''' the device.
    ''' </summary>
    Private Function Download() As Boolean
        If Not initDevice() Then Return False

        PatienceMsg("Récupération de la liste des fichiers à récupérer du périphérique.", 1)
        Dim files As List(Of String) = myDevice.getRemoteFolderListFiles(NorvaToice.RemoteFolderEnum.RETOUR)
        fPatience.closeMe()
        ' Loops backwards so that RemoveAt does not shift items that have not been checked yet.
        For i As Integer = files.Count - 1 To 0 Step -1
            If files(i).Length <= 0 Then files.RemoveAt(i)
        Next

        PatienceMsg("Nombre de fichier à récupérer : " & files.Count, files.Count)
        For i As Integer = 0 To files.Count - 1
            Dim tourid As String
            tourid = myDevice.copyFile_RemoteToPC(files(i), NorvaToice.RemoteFolderEnum.RETOUR, NorvaToice.LocalFolderEnum.DOWNLOAD)
            If tourid <> "" Then
                ' Example: "T12.db" has its photos in the remote folder "T12"; they are stored
                ' under the base of the returned local name, which may be a renamed copy.
                If myDevice.isFolderExist(files(i).Replace(".db", ""), NorvaToice.RemoteFolderEnum.PHOTOS) Then
                    ' The photo folder and the retour file are deleted only when the folder copy
                    ' succeeds; otherwise both stay on the device for a later run.
                    If myDevice.copyFolder_RemoteToPC(files(i).Replace(".db", ""), NorvaToice.RemoteFolderEnum.PHOTOS, NorvaToice.LocalFolderEnum.PHOTOS, tourid.Replace(".db", "")) Then
                        myDevice.deleteFolder(files(i).Replace(".db", ""), NorvaToice.RemoteFolderEnum.PHOTOS)
                        myDevice.deleteFile(files(i), NorvaToice.RemoteFolderEnum.RETOUR)
                    End If
                Else
                    myDevice.deleteFile(files(i), NorvaToice.RemoteFolderEnum.RETOUR)
                End If
            Else
                Return False
            End If
            fPatience.SetProgressBarValue(i + 1)
        Next
        fPatience.setMsg(files.Count & " fichiers récupérés")
        fPatience.closeMe()
        Return True
    End Function

    ''' <summary>
    ''' Pushes the upload folder and then the mobile-id upload folder, deleting each local file once
    ''' it is sent. AndAlso skips the second folder when the first fails. A count of 0, for an empty
    ''' folder path, still counts as success.
    ''' </summary>
    Private Function Upload() As Boolean
        If Not initDevice() Then Return False
        If uploadFolder(NorvaToice.LocalFolderEnum.UPLOAD, NorvaToice.RemoteFolderEnum.DATA, True) > -1 AndAlso uploadFolder(NorvaToice.LocalFolderEnum.UPLOADMOBILEID, NorvaToice.RemoteFolderEnum.DATA, True) > -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Opens the maintenance form modally, with the connected device passed in.
    ''' </summary>
    Private Function Maintenance() As Boolean
        If Not initDevice() Then Return False
        Dim f As FrmMaintenance
        f = New FrmMaintenance
        f.PPC = myDevice
        f.ShowDialog()
    End Function


    ''' <summary>
    ''' Deletes each non-empty file name listed in the remote folder dst; -1 is returned only when
    ''' the device is not ready.
    ''' </summary>
    Private Function deleteFolder(dst As NorvaToice.RemoteFolderEnum) As Integer
        If Not initDevice() Then Return -1

        Dim files As List(Of String) = myDevice.getRemoteFolderListFiles(dst)

        If files.Count > 0 Then
            For i As Integer = 0 To files.Count - 1
                If files(i) <> "" Then
                    myDevice.deleteFile(files(i), dst)
                End If
            Next
        End If

    End Function


    ''' <summary>
    ''' Returns the number of files pushed, 0 when the local folder path is empty, or -1 when the
    ''' device is not ready or a copy fails. Files sent before a failure stay sent and, with the
    ''' delete flag, are already removed locally. A failed local delete throws, and Main's catch
    ''' reports it.
    ''' </summary>
    Private Function uploadFolder(src As NorvaToice.LocalFolderEnum, dst As NorvaToice.RemoteFolderEnum, Optional deleteFileAfterUploaded As Boolean = False) As Integer
        If Not initDevice() Then Return -1
        Dim begMsg As String

        Dim localfolder As String = myDevice.getLocalFolder(src)
        If localfolder.Length > 0 Then
            begMsg = "Récupération de la liste des fichiers à envoyer sur le périphérique."
            PatienceMsg(begMsg, 1)
            Dim files As List(Of String) = IO.Directory.EnumerateFiles(localfolder, "*.db", SearchOption.TopDirectoryOnly).ToList
            fPatience.closeMe()

            ' UPLOADMOBILEID has no case here, so the window keeps the listing message for that
            ' folder.
            Select Case src
                Case NorvaToice.LocalFolderEnum.UPLOAD
                    begMsg = "Envoi sur le périphérique des fichiers dédiés : " & files.Count
                Case NorvaToice.LocalFolderEnum.MODELSM
                    begMsg = "Envoi sur le périphérique des fichiers Models de Barcode : " & files.Count
                Case NorvaToice.LocalFolderEnum.MODELSR
                    begMsg = "Envoi sur le périphérique des fichiers Models de Caronde : " & files.Count
            End Select
            PatienceMsg(begMsg, files.Count)
            For i As Integer = 0 To files.Count - 1
                If Not myDevice.copyFile_PcToRemote(files.Item(i).Replace(localfolder, ""), src, dst) Then
                    Return -1
                Else
                    If deleteFileAfterUploaded Then
                        Try
                            File.Delete(files.Item(i))
                        Catch ex As Exception
                            Throw New SystemException("uploadFolder - suppression " & ex.Message)
                        End Try
                    End If
                    fPatience.SetProgressBarValue(i + 1)
                End If
            Next
            fPatience.setMsg(files.Count & " fichiers envoyés")
            fPatience.closeMe()
            Return files.Count
        Else
            Return 0
        End If
    End Function


    ''' <summary>
    ''' Clears each remote model folder before pushing the local one, keeping the local copies. The
    ''' results of the individual calls are ignored, so it returns True whenever the device is
    ''' ready.
    ''' </summary>
    Private Function UploadModeles() As Boolean
        If Not initDevice() Then Return False

        deleteFolder(NorvaToice.RemoteFolderEnum.MODELSR)
        uploadFolder(NorvaToice.LocalFolderEnum.MODELSR, NorvaToice.RemoteFolderEnum.MODELSR, False)

        deleteFolder(NorvaToice.RemoteFolderEnum.MODELSM)
        uploadFolder(NorvaToice.LocalFolderEnum.MODELSM, NorvaToice.RemoteFolderEnum.MODELSM, False)
        Return True
    End Function

    ''' <summary>
    ''' Pushes ppcsysm.db from the local PPCSYS folder to the remote one; synchroByManagedADB
    ''' ignores the returned result.
    ''' </summary>
    Private Function uploadPpcSysM() As Boolean
        Dim bOk As Boolean
        PatienceMsg("Envoi du fichier PPCSYSM.db", 1)
        bOk = myDevice.copyFile_PcToRemote(cPpcsysM, NorvaToice.LocalFolderEnum.PPCSYS, NorvaToice.RemoteFolderEnum.PPCSYS)
        fPatience.closeMe()
        Return bOk
    End Function

    ''' <summary>
    ''' Same as uploadPpcSysM, for ppcsysr.db.
    ''' </summary>
    Private Function uploadPpcSysR() As Boolean
        Dim bOk As Boolean
        PatienceMsg("Envoi du fichier PPCSYSR.db", 1)
        bOk = myDevice.copyFile_PcToRemote(cPpcsysR, NorvaToice.LocalFolderEnum.PPCSYS, NorvaToice.RemoteFolderEnum.PPCSYS)
        fPatience.closeMe()
        Return bOk
    End Function
End Module
