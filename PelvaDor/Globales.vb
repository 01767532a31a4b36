''' <summary>
''' Variables globales de l'application, créées au démarrage (Demarrage, appelé par Main).
''' </summary>
Public Module Globales

    'configuration (PocketTelvitia.ini dans le répertoire de l'application)
    Public gPPCTelvitia As PPCTelvitiaConfigFile
    'paramètres de la base (table PARAMS)
    Public gParametres As ClsParametres
    'barre des tâches du terminal
    Public gStartBar As Microsoft.WindowsCE.Forms.StartBar
    'lecteur code barre
    Public monLecteurCodeBar As SymbolControl.BarcodScanner
    'colonnes des tables de la base système
    Public scanDbSysProp As ScanDBProperties

    'écran actif (MAIN, FILTRE...)
    Public InterfaceActive As String = ""
    'utilisateur connecté
    Public UserLog As String = ""
    'suffixe envoyé par le lecteur après chaque code lu
    Public gKeyPressSearch() As String = {vbCr}
    'mode affectation RFID
    Public ModeAffectation As Boolean = False
    'dernier numéro de série RFID lu
    Public gLastNSerialRFID As String = ""

    'colonnes de la table ELEMENTS : nom, type (INT, STRING, DATE) et taille
    Public LDBChamps As String = "NUM,CODE,FAM,TYPE,SITE,BATIMENT,NIVEAU,ZONE,LIEU,INFOS,OPAUTOR,NCODE,DATE,OBSN,OBSA,CARACT,TOUREFF,OPEFF,NUMOP,VALID,OPERA,ALERT,NBRE,ENTITE,IMAGES,DATE_PROVERIF,DATE_PEREM,DATE_PROCYCLE,DATE_PROINTERNE,DATE_PROCTRL,DOCUMENT,OPAF,TOURAF,PUCE,DELAI"
    Public LDBTypes As String = "INT,STRING,STRING,STRING,STRING,STRING,STRING,STRING,STRING,STRING,STRING,STRING,DATE,STRING,STRING,STRING,STRING,STRING,STRING,STRING,STRING,STRING,STRING,STRING,STRING,DATE,DATE,DATE,DATE,DATE,STRING,STRING,STRING,STRING,STRING"
    Public LDBSizes As String = "4,20,10,12,80,80,80,80,80,255,16,20,8,4000,32000,255,20,100,20,20,100,20,8,250,255,8,8,8,8,8,255,10,10,255,255"
    'colonnes ajoutées depuis, prises seulement si la base les contient
    Public LDBChampsNew As String = "OLDCODE,DESCRIPTION"
    Public LDBTypesNew As String = "STRING,STRING"
    Public LDBSizesNew As String = "20,255"

    Public DBChamps() As String
    Public DBTypes() As String
    Public DBSizes() As Integer

    'familles de la base système : libellés, tags et images
    Public Familles() As String
    Public TagFamilles() As String
    Public ImageFamilles() As System.Drawing.Bitmap

    'fenêtres ouvertes par FrmMain
    Public fLogin As FrmLogin
    Public fMsgBox As FrmDialogBox
    Public fRFIDAffectation As RFIDAffectation
    Public fEntite As FrmEntite
    Public fAnomalie As FrmAnoObs
    Public fCaracteristiques As FrmCaract
    Public fOperations As FrmOperations
    Public fEchange As FrmEchange
    Public fLocalisation As FrmLocalisation

    ''' <summary>
    ''' Crée les globales : configuration lue dans PocketTelvitia.ini du répertoire appDir (qui finit
    ''' par un séparateur), paramètres, barre des tâches et lecteur code barre.
    ''' </summary>
    Public Function Demarrage(ByVal appDir As String) As Boolean
        gPPCTelvitia = New PPCTelvitiaConfigFile(appDir & "PocketTelvitia.ini", appDir)
        gPPCTelvitia.appVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        gParametres = New ClsParametres()
        gStartBar = New Microsoft.WindowsCE.Forms.StartBar()
        monLecteurCodeBar = New SymbolControl.BarcodScanner()
        monLecteurCodeBar.InitRead()
        If Not gPPCTelvitia.loaded() Then
            MsgBox(gPPCTelvitia.WhyNotLoaded())
            Return False
        End If
        Return True
    End Function

End Module
