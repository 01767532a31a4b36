Imports System.Data.SQLite
Imports VBNorvato

' PocketSynchro.exe lancé dans un dossier temporaire (prog\) avec un appareil dossier (dev\),
' xvfb-run ; les fenêtres sont pilotées au clavier par xdotool.
Public Class PocketSynchroTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own unique root, so tests never share files. Dispose removes the
    ''' whole tree.
    ''' </summary>
    Private ReadOnly racine As String = Path.Combine(Path.GetTempPath(), "pps" & Guid.NewGuid().ToString("N"))
    Private ReadOnly prog As String = Path.Combine(racine, "prog")
    Private ReadOnly dev As String = Path.Combine(racine, "dev")
    ''' <summary>
    ''' Every process started by Lancer is kept here, so Dispose can kill any still running, for
    ''' example one left waiting on a window.
    ''' </summary>
    Private ReadOnly enfants As New List(Of Process)

    Public Sub New()
        ' The built program files are found by going four levels up from the test assembly and are
        ' copied into prog. The program then runs and writes ppcsync.ini inside the throwaway
        ' folder.
        Dim bin As String = Path.Combine(Path.GetDirectoryName(GetType(PocketSynchroTests).Assembly.Location), "..", "..", "..", "..", "PocketSynchro", "bin", "Debug")
        Directory.CreateDirectory(prog)
        For Each f As String In Directory.GetFiles(bin)
            File.Copy(f, Path.Combine(prog, Path.GetFileName(f)))
        Next
        ' Folder 7 matches the <id> in the device's PocketTelvitia.ini, which the tests use for
        ' per-device subfolders.
        Directory.CreateDirectory(P("upload/7"))
        Directory.CreateDirectory(D("App/data"))
        Directory.CreateDirectory(D("App/retour"))
        Directory.CreateDirectory(D("windows"))
        ' appDir \App\ with relative data, retour and photos dirs gives the device paths App/data,
        ' App/retour and App/photos checked by the tests.
        File.WriteAllText(D("windows/PocketTelvitia.ini"), "<?xml version=""1.0""?><config><general><appDir>\App\</appDir>" &
            "<dirDB relatif=""1"">data\</dirDB><dirRetour relatif=""1"">retour\</dirRetour><dirPhotos relatif=""1"">photos\</dirPhotos><id>7</id></general></config>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each c As Process In enfants
            ' Children are killed before the tree is deleted.
            If Not c.HasExited Then c.Kill()
        Next
        Directory.Delete(racine, True)
    End Sub

    Private Function P(ByVal rel As String) As String
        Return Path.Combine(prog, rel)
    End Function

    Private Function D(ByVal rel As String) As String
        Return Path.Combine(dev, rel)
    End Function

    ''' <summary>
    ''' A new INIFile is built on each call, so every read sees what the program last wrote to disk.
    ''' </summary>
    Private Function Ini() As INIFile
        Return New INIFile(P("ppcsync.ini"))
    End Function

    ''' <summary>
    ''' Base creates ELEMENTS with all these columns, but fills only NUM and VALID.
    ''' </summary>
    Private Const Champs As String = "NUM,CODE,FAM,TYPE,SITE,BATIMENT,NIVEAU,ZONE,LIEU,INFOS,OPAUTOR,NCODE,DATE,OBSN,OBSA,CARACT,TOUREFF,OPEFF,NUMOP,VALID,OPERA,ALERT,NBRE,TOURAF,OPAF,ENTITE,IMAGES,DATE_PROVERIF,DATE_PEREM,DATE_PROCYCLE,DATE_PROINTERNE,DATE_PROCTRL,DOCUMENT,PUCE,DELAI"

    ' une base de tournée : PARAMS GENERAL = type, ELEMENTS avec les lignes (NUM, VALID)
    Private Shared Sub Base(ByVal f As String, ByVal type As String, ParamArray lignes() As String)
        Directory.CreateDirectory(Path.GetDirectoryName(f))
        Using c As New SQLiteConnection("Data Source=" & f)
            c.Open()
            ' The type and each row are pasted into the SQL text as they are. Each lignes entry
            ' must therefore be a value list such as "2, 'Y'".
            Dim sql As String = "CREATE TABLE PARAMS (PARAM, VALEUR); INSERT INTO PARAMS VALUES ('GENERAL', '" & type & "'); CREATE TABLE ELEMENTS (" & Champs & ");"
            For Each l As String In lignes
                sql &= "INSERT INTO ELEMENTS (NUM, VALID) VALUES (" & l & ");"
            Next
            Using cmd As New SQLiteCommand(sql, c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Function Lignes(ByVal f As String) As String
        ' Rows are read in NUM order, with NUM and VALID concatenated and joined by commas: rows
        ' (1,'Y') and (2,'Y') give "1Y,2Y".
        Using c As New SQLiteConnection("Data Source=" & f), cmd As New SQLiteCommand("SELECT group_concat(NUM || VALID) FROM (SELECT * FROM ELEMENTS ORDER BY NUM)", c)
            c.Open()
            Return CStr(cmd.ExecuteScalar())
        End Using
    End Function

    Private Function Lancer(ByVal args As String, Optional ByVal appareil As Boolean = True) As Process
        ' MONO_IOMAP=all lets the program's backslash and mixed-case paths resolve on Linux.
        Dim si As New ProcessStartInfo("mono", "PocketSynchro.exe " & args) With {.WorkingDirectory = prog, .UseShellExecute = False}
        si.EnvironmentVariables("MONO_IOMAP") = "all"
        ' POCKETPC_DEVICE points at the dev folder, or at a path never created to simulate a
        ' missing device.
        si.EnvironmentVariables("POCKETPC_DEVICE") = If(appareil, dev, Path.Combine(racine, "absent"))
        Dim c As Process = Process.Start(si)
        enfants.Add(c)
        Return c
    End Function

    Private Sub Executer(ByVal args As String, Optional ByVal appareil As Boolean = True)
        Assert.True(Lancer(args, appareil).WaitForExit(60000), "PocketSynchro " & args & " ne s'est pas terminé")
    End Sub

    ' xdotool, 20 s au plus ; après une recherche de fenêtre on lui laisse le temps de s'ouvrir
    Private Shared Function Xdo(ByVal args As String) As String
        ' Standard output is read to the end before WaitForExit. The 1 s sleep after every call
        ' gives a window found by search, or a key press, time to take effect. The first output
        ' line is the window id that search prints.
        Using x As Process = Process.Start(New ProcessStartInfo("timeout", "20 xdotool " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim s As String = x.StandardOutput.ReadToEnd()
            x.WaitForExit()
            Threading.Thread.Sleep(1000)
            Return s.Split(ControlChars.Lf)(0).Trim()
        End Using
    End Function

    Private Shared Sub Attendre(ByVal f As String, ByVal present As Boolean)
        Dim fin As Date = Now.AddSeconds(30)
        ' The file is polled every 200 ms for up to 30 s. The final assert fails with the real
        ' state when time runs out.
        While File.Exists(f) <> present AndAlso Now < fin
            Threading.Thread.Sleep(200)
        End While
        Assert.Equal(present, File.Exists(f))
    End Sub

    <Fact>
    Public Sub UploadSendsDocsSysDbAndIdFolder()
        File.WriteAllText(P("upload/7/B.db"), "b")
        Directory.CreateDirectory(P("Docs"))
        File.WriteAllText(P("Docs/d.txt"), "d")
        File.WriteAllText(P("ppcsysR.db"), "r")
        Executer("upload")
        Assert.True(File.Exists(D("App/data/B.db")))
        Assert.False(File.Exists(P("upload/7/B.db")))
        Assert.Equal("d", File.ReadAllText(D("App/docs/d.txt")))
        Assert.False(File.Exists(P("Docs/d.txt")))
        Assert.True(File.Exists(D("App/ppcsysR.db")))
        ' Success is recorded as ISDONE=-1 in the RET section of ppcsync.ini.
        Assert.Equal("-1", Ini.GetCle("RET", "ISDONE"))
    End Sub

    <Fact>
    Public Sub DownloadMergesValidRowsCopiesNewAndFetchesPhotos()
        Base(P("download/7/R1.db"), "3", "1, 'Y'")
        ' The local R1 holds 1Y. The device R1 adds 2Y and 102N, and only the 'Y' row is merged,
        ' giving "1Y,2Y". R2 has no local copy, so it arrives whole, including its 'N' row.
        Base(D("App/retour/R1.db"), "3", "2, 'Y'", "102, 'N'")
        Base(D("App/retour/R2.db"), "3", "5, 'N'")
        Directory.CreateDirectory(D("App/photos/R1"))
        File.WriteAllText(D("App/photos/R1/p.jpg"), "p")
        Executer("download")
        Assert.Equal("1Y,2Y", Lignes(P("download/7/R1.db")))
        Assert.Equal("5N", Lignes(P("download/7/R2.db")))
        ' The retour and photo folders on the device are emptied once their contents are fetched.
        Assert.Empty(Directory.GetFiles(D("App/retour")))
        Assert.True(File.Exists(P("PhotosDownload/7/R1/p.jpg")))
        Assert.False(Directory.Exists(D("App/photos/R1")))
        Assert.Equal("-1", Ini.GetCle("RET", "ISDONE"))
    End Sub

    <Fact>
    Public Sub BothDownloadsThenUploads()
        Base(D("App/retour/R1.db"), "3", "1, 'Y'")
        ' These files sit directly in upload, not in the id folder 7, and are still sent to
        ' App/data.
        File.WriteAllText(P("upload/A.db"), "a")
        File.WriteAllText(P("upload/B.db"), "b")
        Executer("both")
        Assert.True(File.Exists(P("download/7/R1.db")))
        Assert.True(File.Exists(D("App/data/A.db")))
        Assert.True(File.Exists(D("App/data/B.db")))
        ' A run with "both" marks success in both the APPBIDON and RET sections.
        Assert.Equal("-1", Ini.GetCle("APPBIDON", "ISDONE"))
        Assert.Equal("-1", Ini.GetCle("RET", "ISDONE"))
    End Sub

    <Fact>
    Public Sub ModelFoldersAreMirrored()
        Directory.CreateDirectory(P("modelsr"))
        Directory.CreateDirectory(P("modelsm"))
        File.WriteAllText(P("modelsr/m1"), "1")
        File.WriteAllText(P("modelsm/m2"), "2")
        Directory.CreateDirectory(D("App/modelsr"))
        File.WriteAllText(D("App/modelsr/ancien"), "0")
        Executer("download")
        ' The device folder is mirrored, not merged: "ancien" is removed, leaving only m1.
        Assert.Equal(1, Directory.GetFiles(D("App/modelsr")).Length)
        Assert.True(File.Exists(D("App/modelsr/m1")))
        Assert.True(File.Exists(D("App/modelsm/m2")))
    End Sub

    <Fact>
    Public Sub WindowImportsThenExports()
        Base(D("App/retour/R3.db"), "3", "1, 'Y'")
        File.WriteAllText(P("upload/X.db"), "x")
        ' The window mode is not awaited. Its buttons are driven by keys: space presses the
        ' focused import button, and shift+Tab then space presses the export button.
        Lancer("fenetre")
        Dim w As String = Xdo("search --sync --name ""PocketPC Synchronisation""")
        Xdo("windowfocus --sync " & w & " key space")
        Attendre(P("download/7/R3.db"), True)
        Xdo("key shift+Tab space")
        Attendre(D("App/data/X.db"), True)
        Assert.False(File.Exists(P("upload/X.db")))
    End Sub

    <Fact>
    Public Sub MaintenanceDeletesTheSelectedDeviceBase()
        File.WriteAllText(D("App/data/A.db"), "a")
        File.WriteAllText(D("App/data/X.db"), "x")
        Lancer("maint")
        Dim w As String = Xdo("search --sync --name ""Pocket Maintenance""")
        ' Home selects the first base in the list, A.db. Tab then space presses the delete button,
        ' and Return confirms the box titled exactly PocketSynchro.
        Xdo("windowfocus --sync " & w & " key Home")
        Xdo("key Tab space")
        Xdo("search --sync --name ""^PocketSynchro$""")
        Xdo("key Return")
        Attendre(D("App/data/A.db"), False)
        Assert.True(File.Exists(D("App/data/X.db")))
    End Sub

    <Fact>
    Public Sub PermanentAndNonPermanentRewriteSynchro()
        Executer("permanent")
        Assert.Equal("both", Ini.GetCle("SYNCHRO", "type"))
        Assert.Equal("-1", Ini.GetCle("SYNCHRO", "synchro"))
        Executer("nonpermanente")
        ' Going back to non-permanent clears the type and sets synchro to 0.
        Assert.Equal("", Ini.GetCle("SYNCHRO", "type"))
        Assert.Equal("0", Ini.GetCle("SYNCHRO", "synchro"))
    End Sub

    <Fact>
    Public Sub AutoTakesModeFromIniAndFilterFromF()
        Ini.SetCle("SYNCHRO", "type", "upload")
        Ini.SetCle("FILTRE", "type", "3")
        Base(P("upload/A.db"), "3")
        Base(P("upload/C.db"), "4")
        ' The mode comes from SYNCHRO type=upload, but -F 4 overrides the FILTRE value 3. Only
        ' C.db, whose PARAMS GENERAL is 4, is sent, and A.db stays local.
        Executer("auto -F 4")
        Assert.True(File.Exists(D("App/data/C.db")))
        Assert.False(File.Exists(D("App/data/A.db")))
        Assert.True(File.Exists(P("upload/A.db")))
    End Sub

    <Fact>
    Public Sub WebSynchroRunsAndResultIsShown()
        File.WriteAllText(P("web.sh"), "#!/bin/sh" & vbLf & "echo ok > web.txt" & vbLf)
        Process.Start("chmod", "+x " & P("web.sh")).WaitForExit()
        Ini.SetCle("PARAM", "WEBSYNCHRO", "web.sh")
        Ini.SetCle("PARAM", "AFFICHERESULTAT", "1")
        ' AFFICHERESULTAT=1 makes the program show a result box. It stays running until Return
        ' closes the box, and only then exits.
        Dim c As Process = Lancer("upload")
        Xdo("search --sync --name ""^PocketSynchro$""")
        ' The script ran in prog, the working directory, before the result box appeared.
        Assert.True(File.Exists(P("web.txt")))
        Assert.False(c.HasExited)
        Xdo("key Return")
        Assert.True(c.WaitForExit(30000))
    End Sub

    <Fact>
    Public Sub NoDeviceAndNoIni()
        File.WriteAllText(P("upload/A.db"), "a")
        Executer("upload", False)
        ' Without a device, the failure and its message are written to RET.
        Assert.Equal("0", Ini.GetCle("RET", "ISDONE"))
        Assert.Equal("Impossible de se connecter au périphérique", Ini.GetCle("RET", "ERROR"))
        File.Delete(P("ppcsync.ini"))
        Executer("upload")
        ' Without ppcsync.ini, the program neither creates it nor copies anything.
        Assert.False(File.Exists(P("ppcsync.ini")))
        Assert.True(File.Exists(P("upload/A.db")))
        Assert.Empty(Directory.GetFiles(D("App/data")))
    End Sub

    <Fact>
    Public Sub IniFileReadsAndWritesKeysKeepingOtherLines()
        Dim f As String = Path.Combine(racine, "t.ini")
        File.WriteAllText(f, "; note" & vbLf & "[Param]" & vbLf & "Debug = 1" & vbLf & vbLf & "[RET]" & vbLf & "x=2" & vbLf)
        Dim i As New INIFile(f)
        ' Section and key names match regardless of case, and spaces around "=" are ignored. A
        ' missing key gives "", or the default passed.
        Assert.Equal("1", i.GetCle("PARAM", "debug"))
        Assert.Equal("", i.GetCle("PARAM", "absent"))
        Assert.Equal("d", i.GetCle("NOPE", "x", "d"))
        Assert.True(i.SetCle("PARAM", "DEBUG", "0"))
        Assert.True(i.SetCle("PARAM", "WEB", "w"))
        Assert.True(i.SetCle("NEW", "k", "v"))
        ' An existing key is rewritten with the caller's spelling. A new key goes after the last
        ' key of its section, before the blank line. A new section is appended at the end, and the
        ' comment line is kept.
        Assert.Equal({"; note", "[Param]", "DEBUG=0", "WEB=w", "", "[RET]", "x=2", "[NEW]", "k=v"}, File.ReadAllLines(f))
        Assert.Equal("", New INIFile(Path.Combine(racine, "absent.ini")).GetCle("A", "b"))
    End Sub
End Class
