Imports System.Text
Imports Newtonsoft.Json
Imports Managed.Adb

''' <summary>
''' Wraps one adb connection to one Android device and copies, lists and deletes files between a
''' local sync folder and folders on the device. It has two transports. The default uses the
''' Managed.Adb sync and file services. When modeShell is True it runs adb.exe and reads its text
''' output instead. The usual order is: construct, connect (also reached through isConnected), then
''' init, which reads the device's config.ini; the file methods call isInitialized themselves.
''' Failures set lastError and throw a SystemException, so callers must handle exceptions rather
''' than only check return values.
''' </summary>
Public Class NorvaToice

    'static strings
    Private Const cConfigIniName As String = "config.ini"

    'separators
    Private Const cSepPathRemote As String = "/"
    ''' <summary>
    ''' Remote paths are built with "/" and local paths with "\"; the two kinds are never mixed in
    ''' one string, except where copyFolder_RemoteToPC joins a remote folder and file with
    ''' cSepPathRemote.
    ''' </summary>
    Private Const cSepPathlocal As String = "\"

    'folders literals
    Private Const cDownloadLocalPath As String = "download\"
    ''' <summary>
    ''' Local folder names are appended to localPath, which the constructor guarantees ends with
    ''' "\", so each constant carries its own trailing separator.
    ''' </summary>
    Private Const cUploadLocalPath As String = "upload\"
    ''' <summary>
    ''' Remote folder names are appended to remotePath, which init sets from the DATADIR entry of
    ''' the device's config.ini plus "/".
    ''' </summary>
    Private Const cDataRemotePath As String = "BDD/"
    Private Const cRetourRemotePath As String = "retour/"
    Private Const cPpcSysRemotePath As String = "ppcsys/"
    Private Const cModelsRRemotePath As String = "modelsr/"
    Private Const cModelsMRemotePath As String = "modelsm/"
    Private Const cModelsRLocalPath As String = "modelsr\"
    Private Const cModelsMLocalPath As String = "modelsm\"
    Private Const cPhotosRemotePath As String = "photos/"
    Private Const cPhotosLocalPath As String = "photosDownload\"
    Private Const cTempLocalPath As String = "temp\"

    'private var
    Private lastError As String
    ''' <summary>
    ''' Nothing means no device is selected yet; isConnected treats it as "not connected" and calls
    ''' connect, and connect resets it to Nothing on failure.
    ''' </summary>
    Private adbDevice As Device
    Private localPath As String
    ''' <summary>
    ''' Stays Nothing until init succeeds, so before that the remote path properties return only the
    ''' bare suffix such as "BDD/".
    ''' </summary>
    Private remotePath As String
    Private adbPath As String
    ''' <summary>
    ''' Cleared at the start of connect and init, and set only at the end of a successful init, so
    ''' any reconnect forces a new init.
    ''' </summary>
    Private _initialized As Boolean
    Private _legacyMode As Boolean
    Private _mobileID As String
    ''' <summary>
    ''' Taken from the device's EXTERNAL_STORAGE variable and used as the root for locating
    ''' Cara/config.ini.
    ''' </summary>
    Private externalStorage As String
    ''' <summary>
    ''' Chooses the adb.exe text-output transport over the Managed.Adb services; connect can switch
    ''' it to True when it cannot read the device's environment.
    ''' </summary>
    Private modeShell As Boolean

    ''' <summary>
    ''' A missing adb.exe does not fail here: adbPath becomes empty, and connect throws later. The
    ''' optional flag forces shell mode from the start.
    ''' </summary>
    Public Sub New(ByVal lPath As String, ByVal adbexe As String, Optional ByVal isModeShell As Boolean = False)
        If IO.File.Exists(adbexe.Trim) Then
            adbPath = adbexe
        Else
            adbPath = ""
        End If
        ' Ensures localPath ends with "\": "C:\sync" becomes "C:\sync\" and "C:\sync\" is kept.
        ' For an empty lPath, LastIndexOf returns -1, which equals Length - 1, so the empty string
        ' is kept as is.
        If lPath.LastIndexOf(cSepPathlocal) = lPath.Length - cSepPathlocal.Length Then
            localPath = lPath
        Else
            localPath = lPath & cSepPathlocal
        End If
        modeShell = isModeShell
        adbDevice = Nothing
        lastError = ""
    End Sub

    ''' <summary>
    ''' Reading this property has side effects: with no device it runs connect, which can start adb
    ''' and throw instead of returning False.
    ''' </summary>
    Public ReadOnly Property isConnected() As Boolean
        Get
            If IsNothing(adbDevice) Then
                Return connect()
            Else
                Return True
            End If
        End Get
    End Property
    ''' <summary>
    ''' Reading this property also has side effects: when not yet initialized it runs init, which
    ''' may connect first. A failure surfaces as an exception; False is returned only when adb fails
    ''' to start.
    ''' </summary>
    Public ReadOnly Property isInitialized() As Boolean
        Get
            If Not _initialized Then
                Return init()
            Else
                Return _initialized
            End If
        End Get
    End Property

    Public ReadOnly Property isLegacyMode() As Boolean
        Get
            Return _legacyMode
        End Get
    End Property

    ''' <summary>
    ''' Maps Nothing to "" so the local path properties can test mobileID &lt;&gt; "" without a null
    ''' check.
    ''' </summary>
    Public ReadOnly Property mobileID() As String
        Get
            If _mobileID Is Nothing Then
                Return ""
            Else
                Return _mobileID
            End If
        End Get
    End Property

    Public ReadOnly Property remoteDataPath() As String
        Get
            Return remotePath & cDataRemotePath
        End Get
    End Property

    Public ReadOnly Property remoteRetourPath() As String
        Get
            Return remotePath & cRetourRemotePath
        End Get
    End Property

    Public ReadOnly Property remotePPCSYSPath() As String
        Get
            Return remotePath & cPpcSysRemotePath
        End Get
    End Property

    Public ReadOnly Property remotePhotosPath() As String
        Get
            Return remotePath & cPhotosRemotePath
        End Get
    End Property

    Public ReadOnly Property remoteModelsMPath() As String
        Get
            Return remotePath & cModelsMRemotePath
        End Get
    End Property

    Public ReadOnly Property remoteModelsRPath() As String
        Get
            Return remotePath & cModelsRRemotePath
        End Get
    End Property

    ''' <summary>
    ''' With a mobile ID the download folder is split per device. With localPath "C:\sync\" and ID
    ''' "M1" this gives "C:\sync\download\M1\"; without an ID it gives "C:\sync\download\".
    ''' </summary>
    Public ReadOnly Property localDownloadPath() As String
        Get
            If mobileID <> "" Then
                Return localPath & cDownloadLocalPath & mobileID & cSepPathlocal
            Else
                Return localPath & cDownloadLocalPath
            End If
        End Get
    End Property

    Public ReadOnly Property localUploadPath() As String
        Get
            Return localPath & cUploadLocalPath
        End Get
    End Property

    Public ReadOnly Property localModelsRPath() As String
        Get
            Return localPath & cModelsRLocalPath
        End Get
    End Property

    Public ReadOnly Property localModelsMPath() As String
        Get
            Return localPath & cModelsMLocalPath
        End Get
    End Property

    ''' <summary>
    ''' Same per-device split as localDownloadPath, under photosDownload\.
    ''' </summary>
    Public ReadOnly Property localPhotosPath() As String
        Get
            If mobileID <> "" Then
                Return localPath & cPhotosLocalPath & mobileID & cSepPathlocal
            Else
                Return localPath & cPhotosLocalPath
            End If
        End Get
    End Property

    Public ReadOnly Property localTempPath() As String
        Get
            Return localPath & cTempLocalPath
        End Get
    End Property

    Public ReadOnly Property getLastError() As String
        Get
            Return lastError
        End Get
    End Property


    ''' <summary>
    ''' Resolves both paths to absolute form and compares prefixes case-insensitively. A file name
    ''' such as "..\x.txt" resolves above the folder, fails the StartsWith test, and the copy
    ''' methods reject it.
    ''' </summary>
    Private Function isInsideFolder(ByVal folder As String, ByVal filePath As String) As Boolean
        Dim baseFull As String = IO.Path.GetFullPath(folder)
        Dim fullPath As String = IO.Path.GetFullPath(filePath)
        Return fullPath.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function norvaToicePath() As String
        Return """" & localPath & "norvatoice"""
    End Function

    ''' <summary>
    ''' Reads the "norvatoice" file in localPath and keeps only the text before its last CRLF. It
    ''' then tries to delete the file; a failed delete is only written to the console.
    ''' </summary>
    Private Function getNorvaToiceTxt() As String
        If IO.File.Exists(localPath & "norvatoice") Then
            Dim txt As String = IO.File.ReadAllText(localPath & "norvatoice")
            If txt.Length > 0 Then
                txt = txt.Substring(0, txt.LastIndexOf(vbCrLf))
            End If
            Try
                IO.File.Delete(localPath & "norvatoice")
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            Return txt
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Starts the adb server from adbPath and selects the first device adb reports, so with several
    ''' devices attached the choice depends on adb's listing order.
    ''' </summary>
    Public Function connect() As Boolean
        lastError = ""
        _initialized = False
        Dim adb As AndroidDebugBridge

        ' Throws before the Try, so this message reaches the caller unwrapped.
        If adbPath.Length = 0 Then
            lastError = "NorvaToice connect - chemin d'adb.exe inconnu"
            Throw New SystemException("NorvaToice connect - chemin d'adb.exe inconnu")
        End If
        Try
            adb = AndroidDebugBridge.CreateBridge(adbPath, True)
            ' A server that fails to start is the one case that returns False rather than
            ' throwing.
            If Not adb.Start() Then
                Return False
            End If
            Dim devList As List(Of Device) = AdbHelper.Instance.GetDevices(AndroidDebugBridge.SocketAddress)
            ' This exception is thrown inside the Try, so the Catch below stops adb again and
            ' replaces lastError and the message with the "ADB error" form.
            If devList.Count < 1 Then
                adb.Stop()
                lastError = "NorvaToice connect - Aucun périphérique trouvé. Veuillez connecter un périphérique android"
                Throw New SystemException("NorvaToice connect - Aucun périphérique trouvé. Veuillez connecter un périphérique android")
            End If
            adbDevice = devList(0)
            adbDevice.RefreshEnvironmentVariables()
            ' Legacy mode is detected by the word "legacy" anywhere in the storage path; init uses
            ' the flag to rewrite the remote data path.
            If adbDevice.EnvironmentVariables.Count > 0 Then
                If adbDevice.EnvironmentVariables.ContainsKey("EXTERNAL_STORAGE") Then
                    externalStorage = adbDevice.EnvironmentVariables("EXTERNAL_STORAGE")
                    If adbDevice.EnvironmentVariables("EXTERNAL_STORAGE").IndexOf("legacy") > -1 Then
                        _legacyMode = True
                    Else
                        _legacyMode = False
                    End If
                Else
                    _legacyMode = False
                End If
            Else
                ' When the device exposes no environment variables through the library, the object
                ' switches permanently to shell mode and asks adb for EXTERNAL_STORAGE. An empty
                ' answer leaves externalStorage and _legacyMode unchanged.
                modeShell = True
                Dim rep As String = shellADBDirect("shell echo $EXTERNAL_STORAGE")
                If rep.Length > 0 Then
                    externalStorage = rep
                    logme("externalStorage : " & externalStorage)
                    If rep.IndexOf("legacy") > -1 Then
                        _legacyMode = True
                    Else
                        _legacyMode = False
                    End If
                    logme("legacy : " & _legacyMode)
                End If
            End If
            Return True
        Catch ex As Exception
            ' adb is declared without a value and is set only when CreateBridge returns, so this
            ' guard covers a failure inside CreateBridge itself.
            If Not adb Is Nothing Then
                adb.Stop()
            End If
            adbDevice = Nothing
            lastError = "NorvaToice connect - ADB error " & ex.ToString
            logme("lasterror : " & lastError)
            Throw New SystemException("NorvaToice connect - ADB error " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Callers often pass a path already wrapped in quotes. In shell mode spaces are also escaped
    ''' with a backslash, and the listing is treated as "missing" when it is empty, starts with
    ''' "ls:", or contains the "No such file" message.
    ''' </summary>
    Private Function adbFileExists(ByVal filePath As String) As Boolean
        If modeShell Then
            Dim rep As String = shellADBDirect("shell ls " & filePath.Replace(" ", "\ "))
            If rep.Length = 0 Or rep.IndexOf("ls:") = 0 Or rep.IndexOf(": No such file or directory") > 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Dim fs As FileSystem = adbDevice.FileSystem
            Return fs.Exists(filePath)
        End If
    End Function

    ''' <summary>
    ''' Never returns False: a failed pull throws in both modes. In shell mode, success means adb's
    ''' output contains "[100%]"; in library mode it means SyncResult code 0.
    ''' </summary>
    Private Function adbPullFile(ByVal src As String, ByVal dst As String) As Boolean
        If modeShell Then
            Dim rep As String = shellADBDirect(" pull " & """" & src & """ """ & dst & """")
            If rep.IndexOf("[100%]") < 0 Then
                lastError = "ADB shell Pull File - error " & src & " vers " & dst & " : "
                logme("lasterror : " & lastError)
                Throw New SystemException("ADB shell Pull Filee - error " & src & " vers " & dst & " : ")
            Else
                Return True
            End If
        Else
            Dim result As SyncResult = adbDevice.SyncService.PullFile(src, dst, New NullSyncProgressMonitor)
            If result.Code <> 0 Then
                lastError = "ADB PullFile - error " & src & " vers " & dst & " : " & result.Message
                logme("lasterror : " & lastError)
                Throw New SystemException("ADB PullFile - error " & src & " vers " & dst & " : " & result.Message)
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Connects if needed, pulls config.ini from externalStorage/Cara/ into localPath, and parses
    ''' it as JSON to get the remote data root and the mobile ID. Every remote and per-device local
    ''' path depends on this.
    ''' </summary>
    Public Function init() As Boolean
        lastError = ""
        _initialized = False
        If Not isConnected() Then
            Return _initialized
        End If
        Dim fsPathConfig As String, dosPathConfig As String
        Dim sync As SyncService = adbDevice.SyncService
        Try
            dosPathConfig = localPath & cConfigIniName
            ' A stale local copy is deleted first, so the File.Exists test after the pull reflects
            ' only this pull.
            If IO.File.Exists(dosPathConfig) Then
                IO.File.Delete(dosPathConfig)
            End If
            fsPathConfig = externalStorage & "/Cara/config.ini"
            If Not adbFileExists(fsPathConfig) Then
                lastError = "NorvaToice init - fichier config introuvable"
                logme("lasterror : " & lastError)
                Throw New SystemException("NorvaToice init - fichier config introuvable")
            End If
            'copy du fichier config.ini dans le répertoire sync
            Dim result As SyncResult
            ' The pull goes through SyncService in both modes; adbFileExists above follows
            ' modeShell.
            result = sync.PullFile(fsPathConfig, dosPathConfig, New NullSyncProgressMonitor)
            If result.Code = 0 And IO.File.Exists(dosPathConfig) Then
                Dim conf As ClsAndroidConfig = JsonConvert.DeserializeObject(Of ClsAndroidConfig)(IO.File.ReadAllText(dosPathConfig))
                remotePath = conf.DATADIR & cSepPathRemote
                ' For example, a DATADIR of "/storage/emulated/0/Cara" becomes
                ' "/storage/emulated/legacy/Cara/" on a legacy device.
                If isLegacyMode Then
                    remotePath = remotePath.Replace("/emulated/0/", "/emulated/legacy/")
                End If
                _mobileID = conf.MOBILEID
                conf = Nothing
                ' The local copy is deleted once parsed, so config.ini never stays in the sync
                ' folder.
                IO.File.Delete(dosPathConfig)
            Else
                lastError = "NorvaToice init - récupération de config.ini impossible " & result.Message
                logme("lasterror : " & lastError)
                Throw New SystemException("NorvaToice init - récupération de config.ini impossible " & result.Message)
            End If
            _initialized = True
        Catch ex As Exception
            lastError = "NorvaToice init - ADB error " & ex.ToString
            logme("lasterror : " & lastError)
            Throw New SystemException("NorvaToice init - ADB error " & ex.Message)
        End Try
        Return _initialized
    End Function
    ''' <summary>
    ''' Selects which subfolder of remotePath an operation uses; getRemoteFolder maps each value.
    ''' </summary>
    Public Enum RemoteFolderEnum
        DATA = 1
        RETOUR = 2
        PPCSYS = 3
        PHOTOS = 4
        MODELSR = 5
        MODELSM = 6
    End Enum

    ''' <summary>
    ''' PPCSYS maps to the localPath root itself, and UPLOADMOBILEID to upload\ followed by the
    ''' mobile ID.
    ''' </summary>
    Public Enum LocalFolderEnum
        DOWNLOAD = 1
        UPLOAD = 2
        PPCSYS = 3
        PHOTOS = 4
        MODELSR = 5
        MODELSM = 6
        TEMP = 7
        UPLOADMOBILEID = 8
    End Enum

    ''' <summary>
    ''' A value outside the enum gives "", which every caller treats as "nothing to do" and returns
    ''' early.
    ''' </summary>
    Private Function getRemoteFolder(ByVal rf As RemoteFolderEnum) As String
        Dim fsFolder As String = ""
        Select Case rf
            Case RemoteFolderEnum.DATA
                fsFolder = remoteDataPath
            Case RemoteFolderEnum.RETOUR
                fsFolder = remoteRetourPath
            Case RemoteFolderEnum.PPCSYS
                fsFolder = remotePPCSYSPath
            Case RemoteFolderEnum.PHOTOS
                fsFolder = remotePhotosPath
            Case RemoteFolderEnum.MODELSM
                fsFolder = remoteModelsMPath
            Case RemoteFolderEnum.MODELSR
                fsFolder = remoteModelsRPath
        End Select
        Return fsFolder
    End Function
    ''' <summary>
    ''' Resolves the folder and creates it on disk if needed, so callers can write into it at once.
    ''' UPLOADMOBILEID gives "" when no mobile ID is known, and callers then return early.
    ''' </summary>
    Public Function getLocalFolder(ByVal rf As LocalFolderEnum) As String
        Dim dosFolder As String = ""
        Select Case rf
            Case LocalFolderEnum.DOWNLOAD
                dosFolder = localDownloadPath
            Case LocalFolderEnum.UPLOAD
                dosFolder = localUploadPath
            Case LocalFolderEnum.PPCSYS
                dosFolder = localPath
            Case LocalFolderEnum.PHOTOS
                dosFolder = localPhotosPath
            Case LocalFolderEnum.MODELSR
                dosFolder = localModelsRPath
            Case LocalFolderEnum.MODELSM
                dosFolder = localModelsMPath
            Case LocalFolderEnum.TEMP
                dosFolder = localTempPath
            Case LocalFolderEnum.UPLOADMOBILEID
                If mobileID.Length > 0 Then
                    dosFolder = localUploadPath & mobileID
                Else
                    dosFolder = ""
                End If
        End Select
        If dosFolder.Length > 0 Then
            Try
                If Not IO.Directory.Exists(dosFolder) Then
                    IO.Directory.CreateDirectory(dosFolder)
                End If
            Catch ex As Exception
                logme("lasterror : " & dosFolder & " : " & ex.Message)
                Throw New SystemException("getLocalFolder - error " & dosFolder & " : " & ex.Message)
            End Try
        End If
        Return dosFolder
    End Function

    ''' <summary>
    ''' Returns bare entry names, or an empty list when not initialized or the folder enum is
    ''' unknown.
    ''' </summary>
    Public Function getRemoteFolderListFiles(ByVal rf As RemoteFolderEnum) As List(Of String)
        Dim liste As New List(Of String)
        If Me.isInitialized Then
            Dim fsFolder As String = getRemoteFolder(rf)
            If fsFolder = "" Then
                Return liste
            End If
            If modeShell Then
                Dim rep As String = shellADBDirect("shell ls " & """" & fsFolder & """")
                ' The split uses CR and LF as separate characters with empty entries removed, so
                ' each CRLF-terminated line of ls output becomes one name.
                Dim lignes() As String = rep.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                If lignes.Length > 0 Then
                    If lignes(0) <> "" Then
                        For i As Integer = 0 To lignes.Length - 1
                            liste.Add(lignes(i))
                        Next
                    End If
                End If
            Else
                Dim fs As FileListingService = adbDevice.FileListingService
                Dim fe As FileEntry = fs.FindFileEntry(fsFolder)
                Dim fea() As FileEntry = fs.GetChildren(fe, False, Nothing)
                If fea.Length > 0 Then
                    For i As Integer = 0 To fea.Length - 1
                        ' Replace removes every occurrence of the folder path from the entry's
                        ' full path, leaving the name relative to the folder.
                        liste.Add(fea(i).FullPath.Replace(fsFolder, ""))
                    Next
                End If
            End If
        End If
        Return liste
    End Function

    ''' <summary>
    ''' Stops the adb server through a bridge created with forceNewBridge False; it does not clear
    ''' adbDevice, so isConnected still reports True afterwards.
    ''' </summary>
    Public Function stopADB() As Boolean
        lastError = ""
        Try
            AndroidDebugBridge.CreateBridge(adbPath, False).Stop()
            Return True
        Catch ex As Exception
            lastError = "ADB stop - error " & ex.ToString
            Throw New SystemException("ADB stop - error " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the local file name actually written. This may differ from filename when a file with
    ''' that name already exists locally. It returns "" when a folder cannot be resolved, and
    ''' filename unchanged when not initialized.
    ''' </summary>
    Public Function copyFile_RemoteToPC(ByVal filename As String, ByVal rf As RemoteFolderEnum, ByVal lf As LocalFolderEnum) As String
        lastError = ""
        Dim filenameFinal As String = filename
        If Not isInitialized() Then Return filenameFinal

        '########### constitution des chemins
        Dim fsFolder As String = getRemoteFolder(rf)
        If fsFolder = "" Then
            Return ""
        End If
        Dim dosFolder As String = getLocalFolder(lf)
        If dosFolder = "" Then
            Return ""
        End If

        Dim fsPath As String = fsFolder & filename
        Dim dosPath As String = dosFolder & filename

        Try
            ' The quotes keep the path in one piece when adbFileExists passes it to a shell ls.
            If Not adbFileExists("""" & fsPath & """") Then
                lastError = "copyFile_RemoteToPC - error " & fsPath & " introuvable"
                Throw New SystemException("copyFile_RemoteToPC - error " & fsPath & " introuvable")
            End If
            ' An existing local file is never overwritten. "rapport.txt" becomes "rapport" plus
            ' the Unic.GetUnicName6 result plus ".txt"; a name with no dot gets the suffix at its
            ' end.
            If IO.File.Exists(dosPath) Then
                Dim Extension As String = ""
                Dim nomFichier As String = ""
                If filename.LastIndexOf(".") > -1 Then
                    Extension = filename.Substring(filename.LastIndexOf("."))
                    nomFichier = filename.Substring(0, filename.LastIndexOf("."))
                Else
                    nomFichier = filename
                End If
                'ajout d'identifiant unique
                nomFichier &= Unic.GetUnicName6("", False) & Extension
                filenameFinal = nomFichier
                dosPath = dosFolder & nomFichier
            End If
            ' Blocks names containing ".." or rooted paths that would place the pulled file
            ' outside the chosen local folder.
            If Not isInsideFolder(dosFolder, dosPath) Then
                lastError = "copyFile_RemoteToPC - error " & dosPath & " hors de " & dosFolder
                Throw New SystemException("copyFile_RemoteToPC - error " & dosPath & " hors de " & dosFolder)
            End If
            If Not adbPullFile(fsPath, dosPath) Then
                lastError = "ADB PullFile - error " & fsPath & " vers " & dosPath & " : "
                Throw New SystemException("ADB PullFile - error " & fsPath & " vers " & dosPath & " : ")
            End If
        Catch ex As Exception
            lastError = "ADB PullFile - error " & fsPath & " vers " & dosPath & " : " & ex.Message
            Throw New SystemException("ADB PullFile - error " & fsPath & " vers " & dosPath & " : " & ex.Message)
        End Try

        Return filenameFinal

    End Function

    ''' <summary>
    ''' Writes cmd as the whole content of caraADB.bat in localPath and runs it, blocking until it
    ''' ends. The file is overwritten on each call, and the output is redirected but not read.
    ''' </summary>
    Public Sub shellADB(ByVal cmd As String)
        'commande dans le fichier bat caraADB
        IO.File.WriteAllText(localPath & "caraADB.bat", cmd, Encoding.Default)
        'lancement du bat
        Dim proc As New Process
        proc.StartInfo.UseShellExecute = False
        proc.StartInfo.RedirectStandardOutput = True
        proc.StartInfo.FileName = localPath & "caraADB.bat"
        proc.StartInfo.Arguments = ""
        proc.Start()
        'attente de la fin du bat
        proc.WaitForExit()
    End Sub

    ''' <summary>
    ''' Runs adb.exe with cmd as its argument line and returns its standard output, minus one
    ''' trailing CRLF. Only standard output is captured; anything adb writes to standard error is
    ''' not in the returned string.
    ''' </summary>
    Public Function shellADBDirect(ByVal cmd As String) As String
        'lancement d'adb en direct avec la commande
        Dim proc As New Process
        proc.StartInfo.UseShellExecute = False
        proc.StartInfo.RedirectStandardOutput = True
        proc.StartInfo.FileName = adbPath
        proc.StartInfo.Arguments = cmd
        proc.StartInfo.StandardOutputEncoding = Encoding.UTF8
        proc.Start()
        ' Reading all output before WaitForExit keeps the child process from blocking on a full
        ' output pipe.
        Dim reponse As String = proc.StandardOutput.ReadToEnd
        proc.WaitForExit()
        If reponse.Length > 0 Then
            ' "abc" & vbCrLf has length 5 and its CRLF at index 3 = 5 - 2, so "abc" is returned.
            ' Output ending in a bare LF is returned unchanged.
            If reponse.LastIndexOf(vbCrLf) = reponse.Length - 2 Then ' crlf
                Return reponse.Substring(0, reponse.Length - 2)
            Else
                Return reponse
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Pushes dosFolder &amp; filename to fsFolder &amp; filename. It returns False when not
    ''' initialized, when a folder cannot be resolved, or when the local file does not exist. A
    ''' missing local file is not treated as an error and leaves lastError empty.
    ''' </summary>
    Public Function copyFile_PcToRemote(ByVal filename As String, ByVal lf As LocalFolderEnum, ByVal rf As RemoteFolderEnum) As Boolean
        lastError = ""
        Dim retour As Boolean = False
        If isInitialized() Then

            '########### constitution des chemins

            Dim fsFolder As String = getRemoteFolder(rf)
            If fsFolder = "" Then
                Return False
            End If
            Dim dosFolder As String = getLocalFolder(lf)
            If dosFolder = "" Then
                Return False
            End If
            Dim fsPath As String = fsFolder & filename
            Dim dosPath As String = dosFolder & filename
            '########### constitution des chemins
            If IO.File.Exists(dosPath) Then
                Try
                    Dim repCmd As String
                    If modeShell Then
                        'methode de secours avec demande de lancement direct d'adb
                        logme(""""+adbPath+""" push """ & dosPath & """ """ & fsPath & """>" & norvaToicePath())
                        repCmd = shellADBDirect("push """ & dosPath & """ """ & fsPath & """")
                        ' In shell mode a push without "[100%]" in adb's output returns False
                        ' after logging that output, without setting lastError or throwing.
                        If repCmd.IndexOf("[100%]") >= 0 Then
                            'cool!
                        Else
                            logme(repCmd)
                            Return False
                        End If
                    Else
                        'methode propre avec le sync
                        Dim result As SyncResult
                        result = adbDevice.SyncService.PushFile(dosPath, fsPath, New NullSyncProgressMonitor)
                        If result.Code <> 0 Then
                            lastError = "ADB PushFile - error " & dosPath & " vers " & fsPath & " : " & result.Message
                            Throw New SystemException("ADB PushFile - error " & dosPath & " vers " & fsPath & " : " & result.Message)
                        End If
                    End If
                    retour = True
                Catch ex As Exception
                    lastError = "ADB PushFile - error " & dosPath & " vers " & fsPath & " : " & ex.Message
                    Throw New SystemException("ADB PushFile - error " & dosPath & " vers " & fsPath & " : " & ex.Message)
                End Try
            End If
        End If
        Return retour
    End Function

    ''' <summary>
    ''' Pulls one remote folder into the temp folder, then moves it into the local folder lf under
    ''' folderNameDest. Spaces in folderName are turned into dots on the device side: "mon dossier"
    ''' is looked up as "mon.dossier".
    ''' </summary>
    Public Function copyFolder_RemoteToPC(ByVal folderName As String, ByVal rf As RemoteFolderEnum, ByVal lf As LocalFolderEnum, ByVal folderNameDest As String) As Boolean
        lastError = ""
        Dim retour As Boolean = False
        If isInitialized() Then
            Dim fsFolderSource As String = getRemoteFolder(rf)
            If fsFolderSource = "" Then
                Return False
            End If

            ' Staging in temp\ first means the final folder only appears through one
            ' Directory.Move, once the pull has produced files.
            Dim dosFolderDest As String = getLocalFolder(LocalFolderEnum.TEMP)
            If dosFolderDest = "" Then
                Return False
            End If
            Dim dosFolderReal As String = getLocalFolder(lf)
            If dosFolderReal = "" Then
                Return False
            End If

            Try
                Dim modifName As String = folderName.Replace(" ", ".")
                If Not adbFileExists("""" & fsFolderSource & modifName & "/""") Then
                    lastError = "copyFolder_RemoteToPC - error " & fsFolderSource & modifName & " introuvable"
                    Throw New SystemException("copyFolder_RemoteToPC - error " & fsFolderSource & modifName & " introuvable")
                End If
                If modeShell Then
                    '# première erreur : vérification de la présence de fichiers dans le répertoire
                    Dim reponseLevel_1 As String = shellADBDirect("shell ls " & ("""" & fsFolderSource & modifName & "/""").Replace(" ", "\ "))
                    If reponseLevel_1.Length > 0 And reponseLevel_1.IndexOf("ls:") < 0 And reponseLevel_1.IndexOf(": No such file or directory") < 0 Then
                        ' Each ls line is one file name; stray CRs are stripped below, before the
                        ' name is used in a path.
                        Dim tabFichiers() As String = Split(reponseLevel_1, vbCrLf)
                        Dim atLeastOne As Boolean = False
                        If Not IO.Directory.Exists(dosFolderDest & modifName & cSepPathlocal) Then
                            IO.Directory.CreateDirectory(dosFolderDest & modifName & cSepPathlocal)
                        End If
                        For i As Integer = 0 To tabFichiers.Count - 1
                            tabFichiers(i) = tabFichiers(i).Replace(vbCr, "")
                            ' Names that would resolve outside the staging folder are logged and
                            ' skipped rather than pulled.
                            If Not isInsideFolder(dosFolderDest & modifName & cSepPathlocal, dosFolderDest & modifName & cSepPathlocal & tabFichiers(i)) Then
                                logme("copyFolder_RemoteToPC - fichier ignoré : " & tabFichiers(i))
                                Continue For
                            End If
                            ' adbPullFile throws on failure, so the first failed file ends the
                            ' loop through the Catch, and the files already staged stay in temp\.
                            If adbPullFile(fsFolderSource & modifName & cSepPathRemote & tabFichiers(i), dosFolderDest & modifName & cSepPathlocal & tabFichiers(i)) Then
                                atLeastOne = True
                            End If
                        Next
                        ' Directory.Move throws when the destination already exists, and the Catch
                        ' turns that into this method's error.
                        If atLeastOne Then
                            IO.Directory.Move(dosFolderDest & modifName, dosFolderReal & folderNameDest) ' on a récupéré au moins un fichier
                        End If
                        retour = atLeastOne
                    Else
                        ' An empty or error listing counts as success with nothing copied.
                        retour = True ' aucun fichier dans le répertoire folder
                    End If

                Else

                    Dim sync As SyncService
                    Dim fe As FileEntry
                    '# cas deux : on récupère un répertoire de folder et on le bascule dans la racine
                    fe = adbDevice.FileListingService.FindFileEntry(fsFolderSource & modifName)
                    sync = adbDevice.SyncService
                    Dim entries() As FileEntry = {fe}
                    ' Pulling the folder's entry into the temp root creates temp\<modifName>,
                    ' which is the folder the next Move expects.
                    Dim result As SyncResult = sync.Pull(entries, dosFolderDest, New NullSyncProgressMonitor)
                    If result.Code <> 0 Then
                        lastError = "copyFolder_RemoteToPC - error " & fsFolderSource & folderName & " vers " & dosFolderDest & " : " & result.Message
                        Throw New SystemException("copyFolder_RemoteToPC - error " & fsFolderSource & folderName & " vers " & dosFolderDest & " : " & result.Message)
                    End If
                    IO.Directory.Move(dosFolderDest & modifName, dosFolderReal & folderNameDest)
                    retour = True
                End If
            Catch ex As Exception
                lastError = "copyFolder_RemoteToPC - error " & fsFolderSource & folderName & " vers " & dosFolderReal & folderNameDest & " : " & ex.Message
                Throw New SystemException("copyFolder_RemoteToPC - error " & fsFolderSource & folderName & " vers " & dosFolderReal & folderNameDest & " : " & ex.Message)
            End Try

        End If
        Return retour
    End Function

    ''' <summary>
    ''' teste si un dossier existe sur le mobile
    ''' </summary>
    Public Function isFolderExist(ByVal folderName As String, ByVal rf As RemoteFolderEnum) As Boolean
        lastError = ""
        Dim retour As Boolean = False
        If isInitialized() Then
            Dim fsFolderSource As String = getRemoteFolder(rf)
            If fsFolderSource = "" Then
                Return False
            End If
            Try
                Dim modifName As String = folderName.Replace(" ", ".")
                If Not adbFileExists("""" & fsFolderSource & modifName & "/""") Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As Exception
                lastError = "isFolderExist - error " & fsFolderSource & folderName & " : " & ex.Message
                Throw New SystemException("isFolderExist - error " & fsFolderSource & folderName & " : " & ex.Message)
            End Try

        End If
        Return retour
    End Function

    ''' <summary>
    ''' verifie l'existence d'un fichier
    ''' </summary>
    Public Function isFileExist(ByVal fileName As String, ByVal rf As RemoteFolderEnum) As Boolean
        lastError = ""
        Dim retour As Boolean = False
        If isInitialized() Then
            Dim remoteFolder As String = getRemoteFolder(rf)
            If remoteFolder = "" Then
                Return False
            End If

            Try
                Dim fe As FileEntry = adbDevice.FileListingService().FindFileEntry(remoteFolder & fileName)
                If fe Is Nothing Then
                    Return False
                End If
                Return True
            Catch ex As Exception
                retour = False
            End Try
        End If
        Return retour
    End Function

    ''' <summary>
    ''' supression d'un dossier complet du smartphone
    ''' </summary>
    Public Function deleteFolder(ByVal folderName As String, ByVal rf As RemoteFolderEnum) As Boolean
        lastError = ""
        Dim retour As Boolean = False
        If isInitialized() Then
            Dim fsFolderSource As String = getRemoteFolder(rf)
            If fsFolderSource = "" Then
                Return False
            End If
            Try
                Dim modifName As String = folderName.Replace(" ", ".")
                Dim fs As FileSystem = adbDevice.FileSystem
                ' Unlike the other existence checks, this path is passed without quotes.
                If Not adbFileExists(fsFolderSource & modifName & "/") Then
                    lastError = "deleteFolder - error " & fsFolderSource & modifName & " introuvable"
                    Throw New SystemException("deleteFolder - error " & fsFolderSource & modifName & " introuvable")
                End If
                If modeShell Then
                    If Not adbDeleteFolder(fsFolderSource & modifName & "/") Then
                        lastError = "deleteFolder - error " & fsFolderSource & modifName & " suppression impossible"
                        Throw New SystemException("deleteFolder - error " & fsFolderSource & modifName & " suppression impossible")
                    End If
                Else
                    fs.Delete(fsFolderSource & modifName & "/")
                End If
            Catch ex As Exception
                lastError = "deleteFolder - error " & fsFolderSource & folderName & ex.Message
                Throw New SystemException("deleteFolder - error " & fsFolderSource & folderName & ex.Message)
            End Try
            retour = True
        End If
        Return retour
    End Function

    ''' <summary>
    ''' Success is judged only by silence: rm -f prints nothing on standard output when it works, so
    ''' any output counts as failure.
    ''' </summary>
    Private Function adbDeleteFile(ByVal fPath As String) As Boolean
        Dim rep As String = shellADBDirect("shell rm -f """ & fPath & """")
        If rep.Length > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same silence rule as adbDeleteFile, with rm -r removing the folder and its contents.
    ''' </summary>
    Private Function adbDeleteFolder(ByVal fPath As String) As Boolean
        Dim rep As String = shellADBDirect("shell rm -r """ & fPath & """")
        If rep.Length > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns True when the file was deleted and also when it was already absent; only an ADB
    ''' failure throws.
    ''' </summary>
    Public Function deleteFile(ByVal fileName As String, ByVal rf As RemoteFolderEnum) As Boolean
        lastError = ""
        Dim retour As Boolean = False
        If isInitialized() Then
            Dim fsFolderSource As String = getRemoteFolder(rf)
            If fsFolderSource = "" Then
                Return False
            End If

            Try
                If adbFileExists("""" & fsFolderSource & fileName & """") Then
                    If modeShell Then
                        ' Spaces are escaped as well as quoted here, so the path survives both the
                        ' local argument parsing and the device shell.
                        Dim rep As String = shellADBDirect("shell rm -f """ & fsFolderSource.Replace(" ", "\ ") & fileName.Replace(" ", "\ ") & """")
                        If rep.Length > 0 Then
                            Throw New SystemException("deleteFile - error " & fsFolderSource & fileName & " " & rep)
                        End If
                    Else
                        ' Output is discarded through NullOutputReceiver, so in library mode a
                        ' failed rm is not detected and True is still returned.
                        adbDevice.ExecuteShellCommand("rm -f """ & fsFolderSource & fileName & """", NullOutputReceiver.Instance)
                    End If
                End If
            Catch ex As Exception
                lastError = "deleteFile - error " & fsFolderSource & fileName & ex.Message
                Throw New SystemException("deleteFile - error " & fsFolderSource & fileName & ex.Message)
            End Try
            retour = True
        End If
        Return retour
    End Function

End Class
