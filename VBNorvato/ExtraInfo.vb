Public Class ExtraInfo

    ' contenu des informations stockées
    Private EI_String As String = ""

    ' séparateur utilisé pour les infos
    Private EI_Separator As String

    ' symbole d'affectation des mots clés
    Private EI_Affect As String
    ' mot clé identifiant les informations
    Private EI_IDName As String
    ' mot clé identifiant les informations secondaires
    Private EI_IDName2 As String

    ' valeurs par défaut
    Private Const EI_DefSeparator As String = "|"
    Private Const EI_DefAffect As String = "="
    Private Const EI_DefIDName As String = "NOM"
    Private Const EI_DefIDName2 As String = ""

    Public Sub New()
        'initialisation des valeurs par défaut
        EI_Separator = EI_DefSeparator
        EI_Affect = EI_DefAffect
        EI_IDName = EI_DefIDName
        EI_IDName2 = EI_DefIDName2
    End Sub

    ' récupère ou defini la valeur d'un mot clé spécifié
    Default Public Property Value(ByVal keyword As String) As String
        Get
            Dim mypos As Integer

            If keyword = "" Then Return ""

            mypos = EI_String.ToUpper.IndexOf(EI_Separator & keyword.ToUpper.Trim & EI_Affect)
            If mypos = -1 Then
                mypos = EI_String.ToUpper.IndexOf(keyword.ToUpper.Trim & EI_Affect)
                If mypos <> 0 Then mypos = -1
            End If
            If mypos <> -1 Then
                'mypos pointe sur le mot clé cherché
                'test si separator en premier caractère
                If mypos <> 0 Then mypos += EI_Separator.Length
                Dim mypos2 As Integer = EI_String.IndexOf(EI_Separator, mypos + 1)
                If mypos2 <> -1 Then
                    Return EI_String.Substring(EI_String.IndexOf(EI_Affect, mypos + 1) + EI_Affect.Length, mypos2 - EI_String.IndexOf(EI_Affect, mypos + 1) - EI_Affect.Length)
                Else
                    Return EI_String.Substring(EI_String.IndexOf(EI_Affect, mypos + 1) + EI_Affect.Length)
                End If
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            'determination de la valeur
            'recherche de la valeur dans les info et l'ajout via l'utilisation
            'des séparateurs

            'test si chaine vide, on la remplie au lieu d'enregistrer vide
            If EI_String = "" Then
                EI_String = keyword.Trim.ToUpper & EI_Affect & value
            Else
                Dim mypos As Integer
                Dim mypos2 As Integer
                Dim mypos3 As Integer
                mypos = EI_String.ToUpper.IndexOf(EI_Separator & keyword.Trim.ToUpper & EI_Affect)
                If mypos = -1 Then
                    mypos = EI_String.ToUpper.IndexOf(keyword.Trim.ToUpper & EI_Affect)
                    If mypos <> 0 Then mypos = -1
                End If
                If mypos = -1 Then
                    EI_String = EI_String & EI_Separator & keyword.Trim.ToUpper & EI_Affect & value
                Else
                    'positionner mypos sur le début de la valeur
                    'test si separator en premier caractère
                    If mypos <> 0 Then mypos += EI_Separator.Length
                    mypos2 = mypos + keyword.Trim.Length + EI_Affect.Length
                    mypos3 = EI_String.IndexOf(EI_Separator, mypos2)
                    If mypos3 = -1 Then
                        EI_String = EI_String.Substring(0, mypos2) & value
                    Else
                        EI_String = EI_String.Substring(0, mypos2) & value & EI_String.Substring(mypos3)
                    End If
                End If
            End If
        End Set
    End Property

    ' récupère ou affecte le séparateur à utiliser
    Public Property Separator() As String
        Get
            Return EI_Separator
        End Get
        Set(ByVal value As String)
            EI_Separator = value.Trim
        End Set
    End Property

    ' récupère ou affecte le symbole d'affectation utilisé
    Public Property Affect() As String
        Get
            Return EI_Affect
        End Get
        Set(ByVal value As String)
            If Len(Trim(value)) > 1 Then Exit Property
            EI_Affect = value.Trim
        End Set
    End Property

    ' récupère ou fixe le contenu de ExtraInfo
    Public Property Total() As String
        Get
            Return EI_String
        End Get
        Set(ByVal value As String)
            EI_String = value
        End Set
    End Property

    ' récupère ou fixe le mot clé principal
    Public Property ID() As String
        Get
            Return EI_IDName
        End Get
        Set(ByVal value As String)
            EI_IDName = value
        End Set
    End Property

    ' récupère ou fixe le mot clé secondaire
    Public Property IDSecondaire() As String
        Get
            Return EI_IDName2
        End Get
        Set(ByVal value As String)
            EI_IDName2 = value
        End Set
    End Property

    ' retourne une chaine de caractère contenant les infos ID et IDSecondaire
    ' si ID seulement, retourne juste l'info correspondante
    ' si ID et IDSecondaire, retourne ID (IDSecondaire)
    Public Overrides Function ToString() As String
        If EI_IDName2 = "" Then
            Return Me.Value(EI_IDName)
        Else
            Return Me.Value(EI_IDName) & "  (" & Me.Value(EI_IDName2) & ")"
        End If
    End Function

End Class
