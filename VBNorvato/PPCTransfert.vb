' Moves files and folders between the desktop and a Pocket PC through one shared RAPI instance,
' and deletes, lists and checks files on the device. connect must succeed first, because every
' other member calls gRapi directly and only PPC_DeleteFile checks the connection itself. The
' folder methods turn their path argument into a folder ending in a backslash plus an optional
' wildcard filter. They list that folder, call themselves for each subfolder, and use the
' single-file copy or delete calls for each file. Most failures come back as False or Nothing, and
' only connect writes a message into gErreur.
Imports OpenNETCF.Desktop.Communication

Public Class PPCTransfert
    Private gRapi As New RAPI
    Private gDossier As String
    ''' <summary>
    ''' Message of the last connection failure; it is emptied at the start of each connect call.
    ''' </summary>
    Public gErreur As String

    Public Function connect() As Boolean
        gErreur = ""

        'tester si present
        If gRapi.DevicePresent Then
            Try
                'connexion au PPC
                gRapi.Connect(True)
                Return True
            Catch ex As Exception
                gErreur = "Echec de la connexion au Pocket PC"
                Return False
            End Try
        Else
            ' No device: the result is False with gErreur left empty, which is how a caller tells
            ' this case from a failed connection.
            Return False
        End If
    End Function

    ''' <summary>
    ''' Creates the folder only when it is missing, then checks again instead of trusting the create
    ''' call, so the result reflects the device's real state; an existing folder gives True.
    ''' </summary>
    Public Function createDir(ByVal myDir As String) As Boolean

        'tester si le répertoire existe
        If gRapi.DeviceFileExists(myDir) = False Then
            gRapi.CreateDeviceDirectory(myDir)
        End If

        If gRapi.DeviceFileExists(myDir) = False Then Return False
        Return True

    End Function

    Public Function PCtoPPC_CopyFile(ByVal srcFile As String, ByVal dstFile As String) As Boolean
        Try
            ' Overwrites any existing device file; any exception from the transfer becomes False.
            gRapi.CopyFileToDevice(srcFile, dstFile, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function PPCtoPC_CopyFile(ByVal srcFile As String, ByVal dstFile As String) As Boolean
        Try
            ' CopyFileFromDevice takes the desktop path first and the device path second, so
            ' dstFile comes before srcFile; an existing desktop file is overwritten.
            gRapi.CopyFileFromDevice(dstFile, srcFile, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' With delSrc, each desktop file is deleted only after its copy returned True, so a failed
    ''' copy keeps the original.
    ''' </summary>
    Public Function PCtoPPC_CopyFolder(ByVal srcDir As String, ByVal destDir As String, Optional ByVal delSrc As Boolean = False) As Boolean
        Dim fEntries() As String
        Dim vFilter As String = "*"
        Dim i As Integer
        Dim fAttr As Integer
        Dim fName As String
        Dim dirSource As String
        Dim dirDestination As String

        ' Splits srcDir into a folder and a filter: "C:\data\*.txt" gives "C:\data\" and "*.txt",
        ' "C:\data\" is kept with "*", and "C:\data" gives "C:\" with "*", because a last segment
        ' without a wildcard is dropped.
        If srcDir.LastIndexOf("\") = srcDir.Length - 1 Then
            dirSource = srcDir
        Else
            dirSource = srcDir.Substring(0, srcDir.LastIndexOf("\") + 1)
            If (srcDir.LastIndexOf("*") > 0) Or (srcDir.LastIndexOf("?") > 0) Then
                vFilter = srcDir.Substring(srcDir.LastIndexOf("\") + 1)
            End If
        End If

        If destDir.LastIndexOf("\") = destDir.Length - 1 Then
            dirDestination = destDir
        Else
            dirDestination = destDir & "\"
        End If

        'check if source directory exist
        Try
            If IO.Directory.Exists(dirSource) = False Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Try
            ' Returns full paths of files and folders matching vFilter; a folder that cannot be
            ' listed makes the whole call False.
            fEntries = IO.Directory.GetFileSystemEntries(dirSource, vFilter)
        Catch ex As Exception
            Return False
        End Try

        If fEntries.GetLength(0) = 0 Then Return True
        For i = 0 To fEntries.GetLength(0) - 1
            fAttr = IO.File.GetAttributes(fEntries(i))

            fName = IO.Path.GetFileName(fEntries(i))

            ' Subfolders are listed only when their names match vFilter, and the same filter is
            ' passed down, so "*.txt" applies at every level.
            If (fAttr And IO.FileAttributes.Directory) = IO.FileAttributes.Directory Then 'on crée le sous dossier
                If gRapi.DeviceFileExists(dirDestination & fName) = False Then
                    gRapi.CreateDeviceDirectory(dirDestination & fName)
                End If
                ' The recursive result is ignored, so a failure inside a subfolder still leaves
                ' this call returning True.
                PCtoPPC_CopyFolder(dirSource & fName & "\" & vFilter, dirDestination & fName & "\", delSrc)
                ' Directory.Delete without the recursive flag needs the subfolder empty, which
                ' depends on every file below it having been copied and deleted.
                If delSrc = True Then IO.Directory.Delete(dirSource & fName)
            Else
                If PCtoPPC_CopyFile(dirSource & fName, dirDestination & fName) Then
                    If delSrc = True Then IO.File.Delete(dirSource & fName)
                End If
            End If
        Next
        fEntries = Nothing
        Return True
    End Function


    Public Function PPCtoPC_CopyFolder(ByVal srcDir As String, ByVal destDir As String) As Boolean
        Dim liste As FileList
        Dim vFilter As String = "*"
        Dim i As Integer
        Dim fAttr As Integer
        Dim fName As String
        Dim dirSource As String
        Dim dirDestination As String

        'creation des chaines terminant par \ pour les nanipulations des fichiers
        If srcDir.LastIndexOf("\") = srcDir.Length - 1 Then
            dirSource = srcDir
        Else
            dirSource = srcDir.Substring(0, srcDir.LastIndexOf("\") + 1)
            If (srcDir.LastIndexOf("*") > 0) Or (srcDir.LastIndexOf("?") > 0) Then
                vFilter = srcDir.Substring(srcDir.LastIndexOf("\") + 1)
            End If
        End If

        If destDir.LastIndexOf("\") = destDir.Length - 1 Then
            dirDestination = destDir
        Else
            dirDestination = destDir & "\"
        End If

        'Controle de l'existance dossier destination
        If IO.Directory.Exists(dirDestination) = False Then
            ' The desktop destination is created before the device source is checked, so it exists
            ' even when the call then returns False.
            IO.Directory.CreateDirectory(dirDestination)
        End If

        'check if source directory exist
        Try
            ' The device check uses the folder without its trailing backslash, so "\Temp\" is
            ' tested as "\Temp".
            If gRapi.DeviceFileExists(dirSource.Substring(0, dirSource.Length - 1)) = False Then Return False
        Catch ex As Exception
            Return False
        End Try

        'lister les fichiers et dossiers que contient la source
        Try
            liste = gRapi.EnumFiles(dirSource & vFilter)
        Catch ex As Exception
            Return False
        End Try

        ' A Nothing or empty listing means there is nothing to copy and counts as success.
        If liste Is Nothing Then Return True
        If liste.Count = 0 Then Return True

        For i = 0 To liste.Count - 1
            fAttr = liste.Item(i).FileAttributes
            ' Keeps only the text after the last backslash, so the name is right whether or not
            ' the listing includes the folder path.
            fName = liste.Item(i).FileName.Substring(liste.Item(i).FileName.LastIndexOf("\") + 1)

            ' 16 is the directory attribute. Entries without it are copied as files.
            If (fAttr And IO.FileAttributes.Directory) = IO.FileAttributes.Directory Then
                If IO.Directory.Exists(dirDestination & fName) = False Then
                    'Cree le répertoire
                    IO.Directory.CreateDirectory(dirDestination & fName)
                End If
                ' Recursive and file-copy results are ignored; once the listing succeeded the
                ' method returns True.
                PPCtoPC_CopyFolder(dirSource & fName & "\" & vFilter, dirDestination & fName & "\")
            Else
                PPCtoPC_CopyFile(dirSource & fName, dirDestination & fName)
            End If
        Next

        Return True
    End Function


    ''' <summary>
    ''' Works depth-first: files are deleted and subfolders recursed into before the folder itself
    ''' is removed, so the removal meets an empty folder when every deletion below succeeded.
    ''' </summary>
    Public Function PPC_DeleteFolder(ByVal dirName As String) As Boolean
        Dim liste As FileList
        Dim i As Integer
        Dim fAttr As Integer
        Dim fName As String
        Dim dirPath As String
        'creation des chaines terminant par \ pour les nanipulations des fichiers
        If dirName.LastIndexOf("\") = dirName.Length - 1 Then
            dirPath = dirName
        Else
            dirPath = dirName & "\"
        End If

        'check if source directory exist
        Try
            If gRapi.DeviceFileExists(dirPath.Substring(0, dirPath.Length - 1)) = False Then Return False
        Catch ex As Exception
            Return False
        End Try
        'lister les fichiers et dossiers que contient la source
        Try
            liste = gRapi.EnumFiles(dirPath & "*")
        Catch ex As Exception
            Return False
        End Try

        ' An empty listing still removes the folder itself.
        If liste Is Nothing Then
            gRapi.RemoveDeviceDirectory(dirPath.Substring(0, dirPath.Length - 1))
            Return True
        End If
        If liste.Count = 0 Then
            gRapi.RemoveDeviceDirectory(dirPath.Substring(0, dirPath.Length - 1))
            Return True
        End If

        For i = 0 To liste.Count - 1
            fAttr = liste.Item(i).FileAttributes
            fName = liste.Item(i).FileName.Substring(liste.Item(i).FileName.LastIndexOf("\") + 1)

            If (fAttr And IO.FileAttributes.Directory) = IO.FileAttributes.Directory Then
                PPC_DeleteFolder(dirPath & fName & "\")
            Else
                gRapi.DeleteDeviceFile(dirPath & fName)
            End If
        Next

        gRapi.RemoveDeviceDirectory(dirPath.Substring(0, dirPath.Length - 1))
        Return True
    End Function

    ''' <summary>
    ''' An absent file gives True; after a delete, existence is rechecked so a file that is still
    ''' there gives False. Without a connection the result is False before the device is touched.
    ''' </summary>
    Public Function PPC_DeleteFile(ByVal f As String) As Boolean
        If gRapi.Connected Then
            If gRapi.DeviceFileExists(f) Then
                gRapi.DeleteDeviceFile(f)
                If gRapi.DeviceFileExists(f) Then Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    Public Function isPPCFileExist(ByVal f As String) As Boolean
        Try
            Return gRapi.DeviceFileExists(f)
        Catch ex As Exception
            ' Shows the exception in a message box before answering False, so errors are not
            ' silent here.
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the FileName entries as the listing gives them, not trimmed like in the folder
    ''' methods; Nothing when the folder is missing, the listing fails or nothing matches.
    ''' </summary>
    Public Function PPC_GetFiles(ByVal srcDir As String, Optional ByVal filtre As String = "*") As String()
        Dim j As Integer
        Dim liste As FileList
        Dim fichierName() As String = Nothing

        If srcDir.LastIndexOf("\") < srcDir.Length - 1 Then srcDir = srcDir & "\"


        ' The existence check is made without the trailing backslash, as in the other methods.
        If gRapi.DeviceFileExists(srcDir.Substring(0, srcDir.Length - 1)) = True Then
            Try
                liste = gRapi.EnumFiles(srcDir & filtre)
            Catch ex As Exception
                Return Nothing
            End Try

            If liste Is Nothing Then Return Nothing
            If liste.Count = 0 Then Return Nothing
            For j = 0 To liste.Count - 1
                ReDim Preserve fichierName(j)
                fichierName(j) = liste.Item(j).FileName
            Next
        End If
        'Return ma liste de fichier
        Return fichierName
    End Function
End Class
