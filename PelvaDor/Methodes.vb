Imports VBNorvato

''' <summary>
''' Méthodes communes aux écrans de l'application.
''' </summary>
Public Module Methodes

    'contrôle RFID de l'écran principal (myRFID)
    Public RFIDControl As Global.RFIDControl.CtrlBelrorelRFID

    ''' <summary>
    ''' Position du champ dans DBChamps, -1 s'il n'y est pas.
    ''' </summary>
    Public Function GetIndexOfChamps(ByVal champs As String) As Integer
        If DBChamps Is Nothing Then Return -1
        Return Array.IndexOf(DBChamps, champs)
    End Function

    ''' <summary>
    ''' Retire les caractères de contrôle (retour chariot, tabulation...) laissés par le lecteur.
    ''' </summary>
    Public Function StrOnlyAutorisedChar(ByVal s As String) As String
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In s
            If Not Char.IsControl(c) Then sb.Append(c)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' True quand la touche est le suffixe du lecteur (fin de lecture) ; la touche n'est alors pas
    ''' saisie.
    ''' </summary>
    Public Function gestionDuScannerKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs) As Boolean
        If Array.IndexOf(gKeyPressSearch, e.KeyChar.ToString) > -1 Then
            e.Handled = True
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Valeurs non nulles de la première colonne d'une requête sur la base fichier ; les paramètres
    ''' sont donnés par paires (nom, valeur). Vide si la base ne s'ouvre pas ; une erreur de requête
    ''' remonte à l'appelant.
    ''' </summary>
    Public Function ListeValeurs(ByVal fichier As String, ByVal sql As String, ByVal ParamArray parametres() As Object) As Object()
        Dim valeurs As New List(Of Object)
        Dim db As New SQLiteDBTools(fichier)
        If Not db.OpenConnexion() Then Return valeurs.ToArray
        Try
            Dim cmd As System.Data.SQLite.SQLiteCommand = db.GetCommandSQL(sql)
            For i As Integer = 0 To parametres.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(parametres(i)), parametres(i + 1))
            Next
            Using dr As System.Data.SQLite.SQLiteDataReader = cmd.ExecuteReader()
                While dr.Read
                    If Not dr.IsDBNull(0) Then valeurs.Add(dr.GetString(0))
                End While
            End Using
        Finally
            db.CloseConnexion()
        End Try
        Return valeurs.ToArray
    End Function

    ''' <summary>
    ''' Crée une nouvelle base de tournée dans dirDB (nom demandé à l'utilisateur) avec les
    ''' paramètres prévus pour les nouvelles bases, et en fait la base courante.
    ''' </summary>
    Public Function ChargementNewDatabase() As Boolean
        Dim nom As String = StrOnlyAutorisedChar(InputBox("Nom de la nouvelle base :", "Nouvelle base")).Trim
        If nom = "" Then Return False
        If Not nom.ToLower.EndsWith(".db") Then nom &= ".db"
        Dim fichier As String = gPPCTelvitia.dirDB & nom
        If IO.File.Exists(fichier) Then
            MsgBox("Cette base existe déjà.")
            Return False
        End If

        Dim general As String = gParametres.newGeneral
        If general = "" Then general = gParametres.General
        'sans base ouverte : tournée, vidage partiel, sans autre option
        If general = "" Then general = "RPNNNNNN"
        Dim db As New SQLiteDBTools(fichier)
        If Not db.OpenConnexion() Then
            MsgBox(db.DBError)
            Return False
        End If
        db.ExecuteSimpleSQL("CREATE TABLE ELEMENTS (NUM INTEGER PRIMARY KEY AUTOINCREMENT,CODE VARCHAR(20),FAM VARCHAR(10),TYPE VARCHAR(12),SITE VARCHAR(80),BATIMENT VARCHAR(80),NIVEAU VARCHAR(80),ZONE VARCHAR(80),LIEU VARCHAR(80),INFOS VARCHAR(255),OPAUTOR VARCHAR(16),NCODE VARCHAR(20),DATE DATETIME,OBSN VARCHAR(4000),OBSA VARCHAR(32000),CARACT VARCHAR(255),TOUREFF VARCHAR(20),OPEFF VARCHAR(100),NUMOP VARCHAR(20),VALID VARCHAR(20),OPERA VARCHAR(100),ALERT VARCHAR(20),NBRE VARCHAR(8),ENTITE VARCHAR(250), IMAGES VARCHAR(255),DATE_PROVERIF DATETIME,DATE_PEREM DATETIME,DATE_PROCYCLE DATETIME,DATE_PROINTERNE DATETIME,DATE_PROCTRL DATETIME,DOCUMENT VARCHAR(255),OPAF VARCHAR(10),TOURAF VARCHAR(10),PUCE VARCHAR(255),DELAI VARCHAR(255))")
        db.ExecuteSimpleSQL("CREATE TABLE PARAMS(PARAM VARCHAR(255),VALEUR VARCHAR(4000))")
        db.ExecuteSimpleSQL("CREATE TABLE USERS (NOM VARCHAR(255), PWD VARCHAR(255), DROITS varchar (255))")
        db.ExecuteSimpleSQL("CREATE TABLE OPERATIONS(FAM VARCHAR(255),OPERATION VARCHAR(255),NUMOP INTEGER)")
        Dim cmd As System.Data.SQLite.SQLiteCommand = db.GetCommandSQL("INSERT INTO PARAMS (PARAM,VALEUR) VALUES ('GENERAL',$GENERAL)")
        cmd.Parameters.AddWithValue("$GENERAL", general)
        cmd.ExecuteNonQuery()
        If gParametres.newFamilles <> "" Then
            cmd = db.GetCommandSQL("INSERT INTO PARAMS (PARAM,VALEUR) VALUES ('NEWFAMILLES',$FAM)")
            cmd.Parameters.AddWithValue("$FAM", gParametres.newFamilles)
            cmd.ExecuteNonQuery()
        End If
        db.CloseConnexion()

        gPPCTelvitia.dbName = fichier
        gPPCTelvitia.save("general", "lastDB", nom, "1")
        Return True
    End Function

End Module
