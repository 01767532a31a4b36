' Loads the application's settings from an XML configuration file through VBNorvato.XmlInfo into
' public fields, and fills in defaults for missing entries. The constructor walks the tree with CD
' and up, creates missing nodes with MD or MDCD, and ends with one saveXInfo, so written-back
' defaults persist only when the load succeeds. Callers check loaded() and, on failure, read the
' reason from WhyNotLoaded(). Later writes go through save, which reopens the file on each call,
' walks or creates a slash-separated section path, and writes one value. The update methods use
' save to store a UTC timestamp under general/synchro.
Imports System.Data.SQLite

Imports VBNorvato

''' <summary>
''' classe de configuration de l'appli, reprend les données contenues dans le fichier de config général
'''  modifié pour prendre en compte la nouvelle structure basée sur des objets
''' </summary>
Public Class PPCTelvitiaConfigFile
    ''' <summary>
    ''' Refresh delay used when the superviseur refresh value is empty or cannot be converted to an
    ''' integer.
    ''' </summary>
    Private Const cSuperviseur_Refresh As Integer = 5
    ''' <summary>
    ''' Becomes True only on the constructor's last steps, so any early Exit Sub leaves it False.
    ''' </summary>
    Private pLoaded As Boolean
    ''' <summary>
    ''' Set on each early exit of the constructor and stays Nothing after a successful load.
    ''' </summary>
    Private pMsgErr As String
    'données personnalisées 
    Public dbName As String 'adresse complète de la base ppc
    Public userName As String
    Public sysDBName As String 'adresse complète de la base ppc sys
    Public sysDBNameSecondaire As String

    ''' <summary>
    ''' Config file path, kept so that save can reopen the file later.
    ''' </summary>
    Private fileINI As String
    'information générales
    Public filterDB As String
    Public dirDB As String
    Public dirRetour As String
    Public dirPhotos As String
    Public appDir As String
    Public ID As String
    Public LanPathSynchro As String
    Public dirSysPhoto As String
    Public dirDocuments As String
    Public dbLogFileName As String

    'information pour le superviseur

    Public superviseurUrl As String
    Public superviseurRefresh As Integer
    Public superviseurActif As String
    Public superviseurLogin As String
    Public superviseurPwd As String
    Public superviseurGroupe As String
    Public superviseurAffaire As String
    Public appVersion As String 'fonction lu dans la TblVar
    'options switch
    Public optSuperviseur As String
    Public optSynchro As String
    'passwords
    Public pwdGestionBases As String

    'information pour la synchro
    Public synchroUrl As String
    Public SynchroAfterFinTravail As String
    Public synchroLogin As String
    Public synchroPwd As String
    Public synchroGroupe As String
    Public synchroAffaire As String

    Public synchroPoste As String

    Public synchroLastModelsr As String
    Public synchroLastPPCSysR As String
    Public synchroLastPPCSysM As String
    Public synchroLastDownload As String
    Public synchroLastUpload As String
    Public synchroLastCAB As String

    Public dirModels As String

    ''' <summary>
    ''' Starts at -1 and is not assigned anywhere in this class.
    ''' </summary>
    Public sysDBSecondaireIndex As Integer = -1

    ''' <summary>
    ''' Settings are read in order: general, then its superviseur, synchro and passwords children,
    ''' then option at root level. The XmlInfo cursor must be brought back with up after each CD so
    ''' that the next lookup happens at the right level.
    ''' </summary>
    Public Sub New(ByVal fINI As String, ByVal fileDir As String)
        Dim xinf As VBNorvato.XmlInfo
        xinf = New VBNorvato.XmlInfo
        fileINI = fINI
        pLoaded = False
        If IO.File.Exists(fileINI) = False Then
            pMsgErr = "Base de donnée introuvable : " & fileINI
            Exit Sub
        End If
        If xinf.OpenFile(fileINI) = False Then
            pMsgErr = "Impossible d'ouvrir le fichier " & fileINI
            xinf = Nothing
            Exit Sub
        End If
        appDir = fileDir
        ' appDir is concatenated directly, so fileDir must end with a separator: "C:\app\" gives
        ' "C:\app\logs.db".
        dbLogFileName = appDir & "logs.db"
        If xinf.CD("general") Then
            dirDB = xinf.Value("dirDB")
            ' An empty dirDB aborts before saveXInfo, so nothing written back so far is saved.
            If dirDB = "" Then
                pMsgErr = "Repertoire de la base de donnée inconnu"
                Exit Sub
            Else
                ' The cursor enters the element to read its relatif attribute, then returns to
                ' general. When relatif is "1", the value is relative to fileDir, so "bases\"
                ' becomes fileDir & "bases\".
                If xinf.CD("dirDB") Then
                    If xinf.Attribute("relatif") = "1" Then dirDB = fileDir & dirDB
                    xinf.up()
                End If
            End If

            dbName = xinf.Value("lastDB")
            ' The prefix is added only when lastDB is set, so an unset last base stays "".
            If dbName <> "" Then dbName = dirDB & dbName

            filterDB = xinf.Value("filterDB")

            dirRetour = xinf.Value("dirRetour")
            If xinf.CD("dirRetour") Then
                If xinf.Attribute("relatif") = "1" Then dirRetour = fileDir & dirRetour
                xinf.up()
            End If

            dirPhotos = xinf.Value("dirPhotos")
            If dirPhotos <> "" Then
                If xinf.CD("dirPhotos") Then
                    If xinf.Attribute("relatif") = "1" Then dirPhotos = fileDir & dirPhotos
                    xinf.up()
                End If
            Else
                ' A missing entry defaults to "photos\" under fileDir. The relative value and
                ' relatif="1" are written back so that the next load takes the relative branch.
                ' dirModels and dirDocuments follow the same pattern.
                dirPhotos = fileDir & "photos\"
                xinf.Value("dirPhotos") = "photos\"
                If xinf.CD("dirPhotos") Then
                    xinf.Attribute("relatif") = "1"
                    xinf.up()
                End If
            End If

            dirModels = xinf.Value("dirModels")
            If dirModels <> "" Then
                If xinf.CD("dirModels") Then
                    If xinf.Attribute("relatif") = "1" Then dirModels = fileDir & dirModels
                    xinf.up()
                End If
            Else
                dirModels = fileDir & "Modelsr\"
                xinf.Value("dirModels") = "Modelsr\"
                If xinf.CD("dirModels") Then
                    xinf.Attribute("relatif") = "1"
                    xinf.up()
                End If
            End If

            dirDocuments = xinf.Value("dirDocuments")
            If dirDocuments <> "" Then
                If xinf.CD("dirDocuments") Then
                    If xinf.Attribute("relatif") = "1" Then dirDocuments = fileDir & dirDocuments
                    xinf.up()
                End If
            Else
                dirDocuments = fileDir & "documents\"
                xinf.Value("dirDocuments") = "documents\"
                If xinf.CD("dirDocuments") Then
                    xinf.Attribute("relatif") = "1"
                    xinf.up()
                End If
            End If

            dirSysPhoto = xinf.Value("dirSysPhoto")
            If dirSysPhoto = "" Then
                ' This default is an absolute path under the user's Personal folder. It is stored
                ' as is, with no relatif attribute.
                dirSysPhoto = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\mes images"
                xinf.Value("dirSysPhoto") = dirSysPhoto
            End If

            ' Rewritten on every load so that the file records the current application folder.
            xinf.Value("appDir") = fileDir

            ID = xinf.Value("id")
            LanPathSynchro = xinf.Value("lanPathSynchro")

            ''traitement du superviseur
            If xinf.CD("superviseur") Then
                superviseurActif = xinf.Value("actif")
                superviseurUrl = xinf.Value("url")
                superviseurLogin = xinf.Value("login")
                superviseurPwd = xinf.Value("pwd")
                superviseurGroupe = xinf.Value("groupe")
                superviseurAffaire = xinf.Value("affaire")
                ' The String value is implicitly converted to Integer, so "10" gives 10, and a
                ' non-numeric value such as "abc" throws and falls back to 5. Without a
                ' superviseur node, this field keeps its Integer default of 0.
                If xinf.Value("refresh") <> "" Then
                    Try
                        superviseurRefresh = xinf.Value("refresh")
                    Catch ex As Exception
                        Me.superviseurRefresh = cSuperviseur_Refresh
                    End Try
                Else
                    Me.superviseurRefresh = cSuperviseur_Refresh
                End If
                xinf.up()
            End If

            ''traitement de la synchro
            If xinf.CD("synchro") Then
                synchroUrl = xinf.Value("url")
                synchroLogin = xinf.Value("login")
                synchroPwd = xinf.Value("pwd")
                synchroGroupe = xinf.Value("groupe")
                synchroAffaire = xinf.Value("affaire")
                SynchroAfterFinTravail = xinf.Value("fintravail")
                synchroPoste = xinf.Value("poste")


                synchroLastModelsr = xinf.Value("lastmodelsr")
                ' Each empty last-sync value falls back to a fixed base timestamp in the same
                ' format that the update methods write.
                If synchroLastModelsr = "" Then synchroLastModelsr = "2000-01-01T00:00:00"
                synchroLastPPCSysR = xinf.Value("lastppcsysr")
                If synchroLastPPCSysR = "" Then synchroLastPPCSysR = "2000-01-01T00:00:00"
                synchroLastPPCSysM = xinf.Value("lastppcsysm")
                If synchroLastPPCSysM = "" Then synchroLastPPCSysM = "2000-01-01T00:00:00"
                synchroLastDownload = xinf.Value("lastdownload")
                If synchroLastDownload = "" Then synchroLastDownload = "2000-01-01T00:00:00"
                synchroLastUpload = xinf.Value("lastupload")
                If synchroLastUpload = "" Then synchroLastUpload = "2000-01-01T00:00:00"
                synchroLastCAB = xinf.Value("lastcab")
                If synchroLastCAB = "" Then synchroLastCAB = "2000-01-01T00:00:00"
                xinf.up()
            End If
            'traitement des passwords
            If xinf.CD("passwords") Then
                If xinf.CD("gestionbases") Then
                    ' After CD into gestionbases, Value("") reads that element's own text.
                    pwdGestionBases = xinf.Value("")
                    xinf.up()
                Else
                    ' CD failed, so the cursor is still inside passwords. The element is created
                    ' with "mobile", and that value is used.
                    xinf.MD("gestionbases", "mobile", "", "")
                    pwdGestionBases = "mobile"
                End If
                xinf.up()
            Else
                ' When there is no passwords node, the code creates it, enters it, and adds
                ' gestionbases with "mobile".
                xinf.MD("passwords", "", "", "")
                If xinf.CD("passwords") Then
                    xinf.MD("gestionbases", "mobile", "", "")
                    pwdGestionBases = "mobile"
                    xinf.up()
                End If
            End If
            ' Leaves general so that option is looked up at the root level.
            xinf.up()
        Else
            pMsgErr = "La balise général n'existe pas."
            xinf = Nothing
            Exit Sub
        End If
        'traitement des options
        If xinf.CD("option") Then
            ' A missing superviseur element is created with "0" and then read back. An element
            ' that exists but is empty is left alone, so optSuperviseur stays "". synchro is
            ' handled the same way.
            If xinf.Value("superviseur") = "" Then
                If xinf.CD("superviseur") Then
                    xinf.up()
                Else
                    xinf.MD("superviseur", "0")
                End If
            End If
            optSuperviseur = xinf.Value("superviseur")
            If xinf.Value("synchro") = "" Then
                If xinf.CD("synchro") Then
                    xinf.up()
                Else
                    xinf.MD("synchro", "0")
                End If
            End If
            optSynchro = xinf.Value("synchro")
            xinf.up()
        Else
            ' MDCD creates option and enters it. Both switches are created with "0" and the fields
            ' are set to match.
            If xinf.MDCD("option") Then
                xinf.MD("superviseur", "0")
                xinf.MD("synchro", "0")
                optSuperviseur = "0"
                optSynchro = "0"
                xinf.up()
            End If
        End If
        ' One save persists every default written during the load. It is reached only when general
        ' exists and dirDB is set.
        xinf.saveXInfo()
        pLoaded = True
        xinf = Nothing
    End Sub
    Function loaded() As Boolean
        Return pLoaded
    End Function
    Function WhyNotLoaded() As String
        Return pMsgErr
    End Function

    Sub updateLastModelsR()
        ' The sortable "yyyy-MM-ddTHH:mm:ss" UTC format matches the defaults read by the
        ' constructor. The field is updated before save, even if the write then fails.
        synchroLastModelsr = (DateTime.UtcNow).ToString("yyyy-MM-ddTHH:mm:ss")
        Me.save("general/synchro", "lastmodelsr", synchroLastModelsr)
    End Sub

    Sub updateLastPPCSysR()
        synchroLastPPCSysR = (DateTime.UtcNow).ToString("yyyy-MM-ddTHH:mm:ss")
        Me.save("general/synchro", "lastppcsysr", synchroLastPPCSysR)
    End Sub
    Sub updateLastPPCSysM()
        synchroLastPPCSysM = (DateTime.UtcNow).ToString("yyyy-MM-ddTHH:mm:ss")
        Me.save("general/synchro", "lastppcsysm", synchroLastPPCSysM)
    End Sub
    Sub updateLastDownload()
        synchroLastDownload = (DateTime.UtcNow).ToString("yyyy-MM-ddTHH:mm:ss")
        Me.save("general/synchro", "lastdownload", synchroLastDownload)
    End Sub
    Sub updateLastUpload()
        synchroLastUpload = (DateTime.UtcNow).ToString("yyyy-MM-ddTHH:mm:ss")
        Me.save("general/synchro", "lastupload", synchroLastUpload)
    End Sub
    Sub updateLastCAB()
        synchroLastCAB = (DateTime.UtcNow).ToString("yyyy-MM-ddTHH:mm:ss")
        Me.save("general/synchro", "lastcab", synchroLastCAB)
    End Sub

    ''' <summary>
    ''' Opens a fresh XmlInfo on fileINI and returns False if the file is missing or unreadable.
    ''' Otherwise it returns the result of saveXInfo.
    ''' </summary>
    Function save(ByVal section As String, ByVal champs As String, ByVal valeur As String, Optional ByVal relatif As String = "") As Boolean
        Dim xinf As VBNorvato.XmlInfo
        Dim i As Integer = 0
        Dim up As Integer = 0
        Dim sect() As String = Nothing
        Dim ret As Boolean = False
        xinf = New VBNorvato.XmlInfo
        sect = Split(section, "/")
        If IO.File.Exists(fileINI) = False Then Return False
        If xinf.OpenFile(fileINI) = False Then Return False
        ' Each segment is entered or, if missing, created with MDCD. up counts the levels actually
        ' entered, so "general/synchro" gives up=2 and two up calls later. If MDCD fails, the
        ' value is written at the deepest level reached. An empty section writes at the root.
        If section.Length > 0 Then
            For i = 0 To sect.Length - 1
                If xinf.CD(sect(i)) Then
                    up += 1
                Else
                    If xinf.MDCD(sect(i)) Then
                        up += 1
                    End If
                End If
            Next
        End If
        xinf.Value(champs) = valeur
        ' Mirrors the constructor: the attribute sits on the field's own element, so the cursor
        ' enters it and then climbs back.
        If relatif <> "" Then
            xinf.CD(champs)
            xinf.Attribute("relatif") = relatif
            xinf.up()
        End If
        For i = 0 To up - 1
            xinf.up()
        Next
        ret = xinf.saveXInfo()
        xinf = Nothing
        Return ret
    End Function

    Function saveID(ByVal id As String) As Boolean
        ' Writes general/id in the file only and leaves the ID field unchanged.
        Return save("general", "id", id)
    End Function

End Class
