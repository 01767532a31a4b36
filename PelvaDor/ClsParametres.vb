''' <summary>
''' objet ClsParametres contient les paramètres spécifiques à une base.
''' </summary>
Public Class ClsParametres
    ''' <summary>
    ''' General is read one character per position: position 0 is M or R, position 1 is T or P,
    ''' position 3 is a letter code, and positions 2 and 4 to 7 are single-letter flags. Each
    ''' is* call throws ArgumentOutOfRangeException when General is shorter than the position it
    ''' reads, and this includes the empty default.
    ''' </summary>
    Public General As String = ""
    Public newFamilles As String = ""
    Public newOpautor As String = ""


    Public locSite As String = ""
    Public locBatiment As String = ""
    Public locNiveau As String = ""
    Public locZone As String = ""
    Public locLieu As String = ""

    ''' <summary>
    ''' newGeneral has no initial value, so it is Nothing until load or unload sets it.
    ''' </summary>
    Public newGeneral As String

    Public entite As String = ""
    ''' <summary>
    ''' "VAPQR" is the default here, for an empty MAINT value in load, and after unload; keep
    ''' the three in step.
    ''' </summary>
    Public dateMaintenance As String = "VAPQR"

    Public password As String = ""  'password : ne devrait jamais être no null

    Public passwordOK As Boolean = False

    Public version As String = ""

    Public hasPPCSysMSecondaire As Boolean = False

    Sub New()

    End Sub

    ''' <summary>
    ''' create a ClsParametres with value G as general parameter
    ''' </summary>
    Sub New(ByVal g As String, Optional ByVal nF As String = "", Optional ByVal nO As String = "")
        ' For every is* method to work, g needs at least 8 characters, because
        ' isLoginObligatoire reads position 7.
        General = g
        newFamilles = nF
        newOpautor = nO
    End Sub
    Function isMaintenance() As Boolean
        If General.Substring(0, 1) = "M" Then Return True
        Return False
    End Function
    Function isRonde() As Boolean
        If General.Substring(0, 1) = "R" Then Return True
        Return False
    End Function
    Function isVidageTotal() As Boolean
        If General.Substring(1, 1) = "T" Then Return True
        Return False
    End Function
    Function isVidagePartiel() As Boolean
        If General.Substring(1, 1) = "P" Then Return True
        Return False
    End Function
    Function isOrdonner() As Boolean
        If General.Substring(2, 1) = "Y" Then Return True
        Return False
    End Function
    ''' <summary>
    ''' lecture du paramètre s'il faut créer ou non un nouveau objet lors de l'ajout depuis un objet supervisé
    ''' </summary>
    Function isAjouterCreerSiPasTrouve() As Boolean
        ' Four methods share the code at position 3. A turns on creation when not found,
        ' manual creation and the annexe case. B turns on only the annexe case, and C both
        ' creation cases. D turns on only creation when not found, E only manual creation, and
        ' F only isAjouterSansCreation. Any other letter turns all four off.
        Select Case General.Substring(3, 1)
            Case "A", "C", "D"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' lecture du paramètre s'il faut créer ou non un nouveau objet lors de l'ajout depuis un objet supervisé
    ''' </summary>
    Function isAjouterSansCreation() As Boolean
        Select Case General.Substring(3, 1)
            Case "F"
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' lecture du paramètre s'il faut créer ou non un nouveau objet lors de l'ajout d'un nouvel objet
    ''' </summary>
    Function isAjouterCreerManuellement() As Boolean
        Select Case General.Substring(3, 1)
            Case "A", "C", "E"
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' lecture du paramètre si il faut créer ou non un nouvel element pdt l'ajout depuis un objet supervisé
    ''' </summary>
    Function isAjouterSansCreationDansBaseAnnexe() As Boolean
        Select Case General.Substring(3, 1)
            Case "A", "B"
                Return True
            Case Else
                Return False
        End Select
    End Function
    Function isSupprimable() As Boolean
        If General.Substring(4, 1) = "S" Then Return True
        Return False
    End Function
    Function isChampsObservationEditable() As Boolean
        If General.Substring(5, 1) = "Y" Then Return True
        Return False
    End Function
    Function isChampsAnomalieEditable() As Boolean
        If General.Substring(6, 1) = "Y" Then Return True
        Return False
    End Function
    Function isLoginObligatoire() As Boolean
        If General.Substring(7, 1) = "Y" Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Keys match case-insensitively. An unknown key changes nothing and returns False, so the
    ''' caller can tell the pair was not taken.
    ''' </summary>
    Function load(ByVal n As String, ByVal v As String) As Boolean
        Dim x As VBNorvato.ExtraInfo
        Select Case n.ToUpper
            Case "GENERAL"
                General = v
            Case "NEWFAMILLES"
                newFamilles = v
            Case "NEWOPAUTOR"
                newOpautor = v
            Case "LOCALISATION"
                ' Only the SITE, BAT, NIV, ZONE and LIEU parts of the value are kept; anything
                ' else in it is ignored.
                x = New VBNorvato.ExtraInfo
                x.Total = v
                locSite = x.Value("SITE")
                locBatiment = x.Value("BAT")
                locNiveau = x.Value("NIV")
                locZone = x.Value("ZONE")
                locLieu = x.Value("LIEU")
            Case "NEWGENERAL"
                newGeneral = v
            Case "ENTITE"
                entite = v
            Case "VERSION"
                version = v
            Case "PASSWORD"
                ' A new password cancels any earlier check, so passwordOK starts False again.
                passwordOK = False
                password = v
            Case "MAINT"
                If v = "" Then
                    dateMaintenance = "VAPQR"
                Else
                    dateMaintenance = v
                End If
            Case Else
                Return False
        End Select
        Return True
    End Function
    ''' <summary>
    ''' This resets the parameters to the state of a new instance, except that newGeneral
    ''' becomes "" rather than Nothing. password, passwordOK, version and hasPPCSysMSecondaire
    ''' keep their values.
    ''' </summary>
    Function unload() As Boolean
        General = ""
        newFamilles = ""
        newOpautor = ""
        locSite = ""
        locBatiment = ""
        locNiveau = ""
        locZone = ""
        locLieu = ""
        newGeneral = ""
        entite = ""
        dateMaintenance = "VAPQR"
        Return True
    End Function
End Class
