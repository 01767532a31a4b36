Imports VBNorvato

' AndroidSynchro.exe copié dans un dossier temporaire (app\), l'appareil Android est le dossier dev\
' servi par le remplaçant d'adb (stubs/adb). Chaque théorie passe par les commandes adb shell
' (ADBSHELL=1) et par la bibliothèque Managed.Adb (ADBSHELL=0). Fenêtres pilotées par xdotool.
Public Class AndroidSynchroTests
    Implements IDisposable

    Private ReadOnly racine As String = Path.Combine(Path.GetTempPath(), "as" & Guid.NewGuid().ToString("N"))
    Private ReadOnly app As String = Path.Combine(racine, "app")
    Private ReadOnly dev As String = Path.Combine(racine, "dev")

    Public Sub New()
        Dim bin As String = Path.Combine(Path.GetDirectoryName(GetType(AndroidSynchroTests).Assembly.Location), "..", "..", "..", "..", "AndroidSynchro", "bin", "Debug")
        Directory.CreateDirectory(racine)
        Process.Start("cp", "-r """ & bin & """ """ & app & """").WaitForExit()
        For Each d As String In {"retour", "BDD", "ppcsys", "modelsr", "modelsm", "photos"}
            Directory.CreateDirectory(R(d))
        Next
        Put(Path.Combine(dev, "sdcard/Cara/config.ini"), "{""DATADIR"":""/sdcard/Cara/data"",""MOBILEID"":""M1""}")
        File.WriteAllText(A("ppcsync.ini"), "[SYNCHRO]" & vbLf & "type=" & vbLf & "[PARAM]" & vbLf & "DEBUG=1" & vbLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(racine, True)
    End Sub

    Private Function A(ByVal rel As String) As String
        Return Path.Combine(app, rel)
    End Function

    ' dossier de données de l'appareil (DATADIR)
    Private Function R(ByVal rel As String) As String
        Return Path.Combine(dev, "sdcard/Cara/data", rel)
    End Function

    Private Shared Sub Put(ByVal f As String, Optional ByVal texte As String = "x")
        Directory.CreateDirectory(Path.GetDirectoryName(f))
        File.WriteAllText(f, texte)
    End Sub

    Private Function Lire(ByVal section As String, ByVal cle As String) As String
        Return New INIFile(A("ppcsync.ini")).GetCle(section, cle)
    End Function

    Private Function Log() As String
        Return String.Concat(Directory.GetFiles(app, "adb_*.log").Select(AddressOf File.ReadAllText))
    End Function

    ' lance le programme (30 s au plus) ; clics : lignes "c <nom de fenêtre> x y" jouées par xdotool
    Private Function Run(ByVal shell As String, ByVal args As String, Optional ByVal clics As String = "") As Integer
        File.WriteAllText(A("AndroidSynchro.ini"), "[GENERAL]" & vbLf & "ADBEXE=adb" & vbLf & "ADBSHELL=" & shell & vbLf)
        Dim psi As New ProcessStartInfo("mono", "AndroidSynchro.exe " & args) With {.UseShellExecute = False, .WorkingDirectory = app}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("ANDROID_DEVICE") = dev
        Dim ui As Process = Nothing
        If clics <> "" Then
            File.WriteAllText(Path.Combine(racine, "ui.sh"), "c() { xdotool search --sync --onlyvisible --name ""^$1\$"" windowraise %1 mousemove --window %1 $2 $3 click 1; sleep 0.5; }" & vbLf & clics & vbLf)
            ui = Process.Start("timeout", "30 bash " & Path.Combine(racine, "ui.sh"))
        End If
        Using p As Process = Process.Start(psi)
            Dim fini As Boolean = p.WaitForExit(30000)
            If Not fini Then p.Kill()
            If ui IsNot Nothing Then ui.WaitForExit()
            Assert.True(fini, "AndroidSynchro.exe " & args & " ne s'est pas terminé")
            Return p.ExitCode
        End Using
    End Function

    ' retour\ copié dans download\M1\ (renommé si une copie existe), photos dans photosDownload\, effacés de l'appareil
    <Theory, InlineData("1"), InlineData("0")>
    Public Sub Download(ByVal shell As String)
        Put(R("retour/T1.db"), "neuf")
        Put(R("photos/T1/p.png"))
        Put(A("download/M1/T1.db"), "ancien")
        Run(shell, "download")
        Assert.Equal("-1", Lire("RET", "ISDONE"))
        Dim copie As String = Directory.GetFiles(A("download/M1")).Single(Function(f) Path.GetFileName(f) <> "T1.db")
        Assert.Equal("neuf", File.ReadAllText(copie))
        Assert.True(File.Exists(A("photosDownload/M1/" & Path.GetFileNameWithoutExtension(copie) & "/p.png")))
        Assert.False(File.Exists(R("retour/T1.db")))
        Assert.False(Directory.Exists(R("photos/T1")))
    End Sub

    ' upload\*.db et upload\M1\*.db envoyés dans BDD/ (nom avec espace compris), puis effacés du PC
    <Theory, InlineData("1"), InlineData("0")>
    Public Sub Upload(ByVal shell As String)
        Put(A("upload/a b.db"))
        Put(A("upload/M1/b.db"))
        Run(shell, "upload")
        Assert.Equal("-1", Lire("RET", "ISDONE"))
        Assert.True(File.Exists(R("BDD/a b.db")) And File.Exists(R("BDD/b.db")))
        Assert.Empty(Directory.GetFiles(A("upload"), "*.db", SearchOption.AllDirectories))
    End Sub

    <Theory, InlineData("1"), InlineData("0")>
    Public Sub Both(ByVal shell As String)
        Put(R("retour/T2.db"))
        Put(A("upload/a.db"))
        Run(shell, "both")
        Assert.True(File.Exists(A("download/M1/T2.db")) And File.Exists(R("BDD/a.db")))
        Assert.Empty(Directory.GetFiles(R("retour")))
        Assert.Equal("-1", Lire("RET", "ISDONE"))
    End Sub

    ' modelsr\ et modelsm\ recopiés à l'identique, ppcsysm.db et ppcsysr.db envoyés
    <Theory, InlineData("1"), InlineData("0")>
    Public Sub Modeles(ByVal shell As String)
        Put(R("modelsr/ancien.db"))
        Put(A("modelsr/m.db"))
        Put(A("modelsm/n.db"))
        Put(A("ppcsysm.db"))
        Put(A("ppcsysr.db"))
        Run(shell, "download")
        Assert.Equal({"m.db"}, Directory.GetFiles(R("modelsr")).Select(AddressOf Path.GetFileName))
        Assert.Equal({"n.db"}, Directory.GetFiles(R("modelsm")).Select(AddressOf Path.GetFileName))
        Assert.Equal({"ppcsysm.db", "ppcsysr.db"}, Directory.GetFiles(R("ppcsys")).Select(AddressOf Path.GetFileName).OrderBy(Function(f) f))
    End Sub

    ' FrmMaintenance, T1.db choisi dans les bases de retour puis supprimé avec son dossier photos ;
    ' puis T2.db, dont les photos restent car T2.db est encore dans BDD/
    <Theory, InlineData("1"), InlineData("0")>
    Public Sub Maintenance(ByVal shell As String)
        Put(R("retour/T1.db"))
        Put(R("retour/T2.db"))
        Put(R("BDD/T2.db"))
        Put(R("photos/T1/p.png"))
        Put(R("photos/T2/p.png"))
        Dim suppr As String = "c 'Bases de retour :' 20 28; c Supprimer 10 10; c OK 10 10; "
        Run(shell, "maint", suppr & suppr & "c Fermer 10 10")
        Assert.Empty(Directory.GetFiles(R("retour")))
        Assert.False(Directory.Exists(R("photos/T1")))
        Assert.True(File.Exists(R("photos/T2/p.png")))
    End Sub

    ' permanent / nonpermanent réécrivent [SYNCHRO] sans toucher à l'appareil
    <Fact>
    Public Sub Permanent()
        Put(R("retour/T1.db"))
        Run("1", "permanent")
        Assert.Equal("both|-1", Lire("SYNCHRO", "type") & "|" & Lire("SYNCHRO", "synchro"))
        Run("1", "nonpermanent")
        Assert.Equal("|0", Lire("SYNCHRO", "type") & "|" & Lire("SYNCHRO", "synchro"))
        Assert.True(File.Exists(R("retour/T1.db")))
        Assert.False(Directory.Exists(A("download")))
    End Sub

    ' auto prend le mode dans ppcsync.ini ; WEBSYNCHRO lancé avant l'envoi et attendu
    <Fact>
    Public Sub AutoWebSynchro()
        Dim ini As New INIFile(A("ppcsync.ini"))
        ini.SetCle("SYNCHRO", "type", "upload")
        ini.SetCle("PARAM", "WEBSYNCHRO", "web.sh")
        File.WriteAllText(A("web.sh"), "#!/bin/sh" & vbLf & "cd ""$(dirname ""$0"")""; ls upload > web.txt; sleep 1; echo fin >> web.txt" & vbLf)
        Process.Start("chmod", "+x " & A("web.sh")).WaitForExit()
        Put(A("upload/a.db"))
        Run("1", "auto -F X")
        Assert.Equal("a.db" & vbLf & "fin" & vbLf, File.ReadAllText(A("web.txt")))
        Assert.True(File.Exists(R("BDD/a.db")))
    End Sub

    ' sans config.ini sur l'appareil, sans appareil : message du code, ISDONE=0 ; sans ppcsync.ini : fin muette
    <Theory, InlineData("1"), InlineData("0")>
    Public Sub Erreurs(ByVal shell As String)
        File.Delete(Path.Combine(dev, "sdcard/Cara/config.ini"))
        Run(shell, "upload", "c OK 10 10")
        Assert.Contains("fichier config introuvable", Log())
        Assert.Equal("0", Lire("RET", "ISDONE"))
        Directory.Delete(dev, True)
        Run(shell, "upload", "c OK 10 10")
        Assert.Contains("Aucun périphérique trouvé", Log())
        File.Delete(A("ppcsync.ini"))
        Assert.Equal(0, Run(shell, "upload"))
        Assert.False(File.Exists(A("ppcsync.ini")))
    End Sub

End Class
