' Display logic of the main form. rafraichir reads one row of the ELEMENTS table into the shared
' element array, choosing it by NUM, by the active filter and by a move code, and then repaints
' the code, family/type, location and stock controls from that array. Every display helper reads
' element through GetIndexOfChamps, so they must run after a row has been loaded. AfficheBoutons
' first makes the action buttons visible, and GestionSTock and the Gestion_ routines then hide,
' enable or disable them from the letter flags in OPAUTOR and TOUREFF, so the order of those calls
' matters. rafraichirApresFiltre is a lighter variant that also updates the title and the
' navigation buttons from minElement and maxElement.
Imports VBNorvato
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Variables privées"

    ''' <summary>
    ''' Filter form. Only its Clean method is used here, when rafraichir drops a filter that matched
    ''' no element.
    ''' </summary>
    Dim monFiltre As FrmFiltre
    ''' <summary>
    ''' Cleared at the start of both refresh routines, before the characteristics and operations of
    ''' the newly read element are loaded.
    ''' </summary>
    Dim caractLoaded As Boolean
    Dim OperationsLoaded As Boolean

#End Region

#Region "Controles"

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these buttons. Their visibility and enabled state
    ''' are reset on each refresh by the routines below.
    ''' </summary>
    Friend WithEvents PCB_Anomalies As System.Windows.Forms.Button
    Friend WithEvents PCB_OBSN As System.Windows.Forms.Button
    Friend WithEvents PCB_Caract As System.Windows.Forms.Button
    Friend WithEvents PCB_Operations As System.Windows.Forms.Button
    Friend WithEvents PCB_Stock As System.Windows.Forms.Button
    Friend WithEvents PCB_RechercheLoc As System.Windows.Forms.Button
    Friend WithEvents PCB_Move As System.Windows.Forms.Button
    Friend WithEvents PCB_FamilleType As System.Windows.Forms.Button
    Friend WithEvents PCB_Echange As System.Windows.Forms.Button
    Friend WithEvents PCB_Document As System.Windows.Forms.Button

#End Region

#Region "controle vu par le concepteur"

    ''' <summary>
    ''' Rafraichir l'affichage de l'élément courant
    ''' </summary>
    Private Sub rafraichir(Optional ByVal move As Integer = 0)

        'Caractéristiques non affichées pour la rondes
        Dim i As Integer
        ' move selects the row. 0 or 8 reloads the current NUM, -1 and 1 step to the nearest lower
        ' or higher NUM, -2 takes the lowest NUM below index and 2 takes the highest NUM above it.
        ' Every case except 0 and 8 skips rows whose TOUREFF contains B. When 0 or -2 finds
        ' nothing, the first matching row is loaded instead; for -1, 1 and 2, element and index
        ' keep their previous values. 8 also forces the arrival messages at the end.
        Dim mysql As String
        Dim myInfos As String
        Dim strTemp As String
        ' NULL TOUREFF is allowed explicitly, because NOT LIKE on NULL yields NULL and would
        ' otherwise drop the row.
        Dim strWhereTourRond As String = " AND ([TOUREFF] NOT LIKE '%B%' OR [TOUREFF] IS NULL) "
        Dim MyDBLocal As VBNorvato.SQLiteDBTools
        Dim lastIndex As Integer
        ' Saved so the end of the method can tell whether the shown element changed, and only then
        ' show the anomaly and info messages.
        lastIndex = index
        caractLoaded = False
        OperationsLoaded = False

        ' With no element or no database name nothing is read and element keeps its previous
        ' contents. If a filter is active, the Else branch removes it and retries.
        If NBElement > 0 And Not gPPCTelvitia.dbName = "" Then

            MyDBLocal = New VBNorvato.SQLiteDBTools(gPPCTelvitia.dbName)
            If Not MyDBLocal.OpenConnexion Then
                MyDBLocal = Nothing
                MsgBox("Connexion impossible")
                Exit Sub
            End If

            mysql = ""
            strTemp = actuelFiltre


            ' In ordered mode with a filter, only rows with VALID = 'Y' are candidates.
            If gParametres.isOrdonner AndAlso strTemp <> "" Then
                strTemp = strTemp & " AND [VALID]='Y' "
            End If

            If move = 0 Or move = 8 Then
                If strTemp <> "" Then
                    ' The column list comes from DBChamps, so reader ordinal i matches element(i)
                    ' and DBTypes(i) in the copy loop below.
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE " & strTemp & " AND NUM=" & index.ToString
                Else
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE NUM=" & index.ToString
                End If
            ElseIf move = -1 Then
                'ne pas afficher de matériel non rond 
                If strTemp <> "" Then
                    ' Previous is the largest NUM below index. Example: with index 10 and rows 4,
                    ' 7 and 12, DESC LIMIT 1 returns 7.
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE " & strTemp & strWhereTourRond & " AND NUM<" & index.ToString & " ORDER BY [NUM] DESC LIMIT 1"
                Else
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE NUM<" & index.ToString & strWhereTourRond & " ORDER BY [NUM] DESC LIMIT 1"
                End If
            ElseIf move = 1 Then
                'ne pas afficher de matériel non rond 
                If strTemp <> "" Then
                    ' Next is the smallest NUM above index. With index 10 and rows 4, 7 and 12
                    ' this returns 12.
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE  " & strTemp & strWhereTourRond & " AND NUM>" & index.ToString & " ORDER BY [NUM] ASC LIMIT 1"
                Else
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE NUM>" & index.ToString & strWhereTourRond & " ORDER BY [NUM] ASC LIMIT 1"
                End If
            ElseIf move = -2 Then
                'ne pas afficher de matériel non rond 
                If strTemp <> "" Then
                    ' First: ASC on NUM below index returns the lowest NUM. When index is already
                    ' the lowest, no row matches and the fallback below takes over.
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE  " & strTemp & strWhereTourRond & " AND NUM<" & index.ToString & " ORDER BY [NUM] ASC LIMIT 1"
                Else
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE NUM<" & index.ToString & strWhereTourRond & " ORDER BY [NUM] ASC LIMIT 1"
                End If
            ElseIf move = 2 Then
                'ne pas afficher de matériel non rond 
                If strTemp <> "" Then
                    ' Last: DESC on NUM above index returns the highest NUM. When index is already
                    ' the highest, no row matches and the current element stays shown.
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE  " & strTemp & strWhereTourRond & " AND  NUM>" & index.ToString & " ORDER BY [NUM] DESC LIMIT 1"
                Else
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE NUM>" & index.ToString & strWhereTourRond & " ORDER BY [NUM] DESC LIMIT 1"
                End If
            End If

            If mysql <> "" AndAlso Not MyDBLocal.ExecuteSimpleSQL(mysql) Is Nothing Then
                If MyDBLocal.dr.Read Then

                    ' NULL becomes an empty string and other values are converted according to
                    ' DBTypes. A type not listed leaves element(i) unchanged, and a failed date
                    ' read empties it.
                    For i = 0 To element.Length - 1
                        If MyDBLocal.dr.IsDBNull(i) Then
                            element(i) = ""
                        Else
                            Select Case DBTypes(i)
                                Case "INT"
                                    element(i) = CInt(MyDBLocal.dr(DBChamps(i))).ToString
                                Case "STRING"
                                    element(i) = CStr(MyDBLocal.dr(DBChamps(i)))
                                Case "DATE"
                                    Try
                                        element(i) = MyDBLocal.dr.GetDateTime(i).ToString
                                    Catch ex As Exception
                                        element(i) = ""
                                    End Try
                            End Select
                        End If

                        ' index follows the NUM of the row just read, so the following steps and
                        ' the next navigation start from it.
                        index = Convert.ToInt32(MyDBLocal.dr("NUM"))
                    Next

                    ' A row was found. Resetting move prevents the fallback below, and 8 is kept
                    ' so the messages at the end still fire.
                    If move <> 8 Then move = 0
                Else
                    ' The current NUM no longer returns a row, so switch to the fallback that
                    ' loads the first matching row.
                    If move = 0 Then move = -2
                End If
                MyDBLocal.dr.Close()
            Else
                If Not MyDBLocal.DBError = "" Then
                    MsgBox(MyDBLocal.DBError)
                End If
            End If
            If move = -2 Then
                If strTemp <> "" Then
                    ' Fallback: first matching row in NUM order. 1=1 keeps the WHERE clause valid
                    ' when only the round clause, which begins with AND, follows it.
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE  " & strTemp & strWhereTourRond & "  ORDER BY [NUM] ASC LIMIT 1"
                Else
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE 1=1" & strWhereTourRond & " ORDER BY [NUM] ASC LIMIT 1"
                End If
                If Not MyDBLocal.ExecuteSimpleSQL(mysql) Is Nothing Then
                    If MyDBLocal.dr.Read Then
                        For i = 0 To element.Length - 1
                            ' Each column read is guarded here too, so a failed conversion empties
                            ' only that field instead of stopping the refresh.
                            Try
                                If MyDBLocal.dr.IsDBNull(i) Then
                                    element(i) = ""
                                Else
                                    Select Case DBTypes(i)
                                        Case "INT"
                                            element(i) = CInt(MyDBLocal.dr(DBChamps(i))).ToString
                                        Case "STRING"
                                            element(i) = CStr(MyDBLocal.dr(DBChamps(i)))
                                        Case "DATE"
                                            Try
                                                element(i) = MyDBLocal.dr.GetDateTime(i).ToString
                                            Catch ex As Exception
                                                element(i) = ""
                                            End Try
                                    End Select
                                End If

                            Catch ex As Exception
                                element(i) = ""
                            End Try
                        Next

                        index = Convert.ToInt32(MyDBLocal.dr("NUM"))
                    End If
                    MyDBLocal.dr.Close()
                End If
            End If

            MyDBLocal.CloseConnexion()
            MyDBLocal = Nothing
        ElseIf actuelFiltre <> "" Then
            ' No element matches the filter. The filter is removed, the count is recomputed and
            ' the method calls itself with -2 to show the first element; monFiltre is cleaned only
            ' after that nested refresh.
            MsgBox("Désactivation du filtre car aucun élément ne répond aux critères choisis.")
            DesactivationFiltre()
            nbVu = -1
            getNBElement()
            rafraichir(-2)
            If Not monFiltre Is Nothing Then monFiltre.Clean()
        End If

        TXT_Code.Text = element(GetIndexOfChamps("CODE"))


        ' FAM holds a tag. Its position in TagFamilles picks the display name from Familles, and
        ' an unknown tag is shown as it is.
        Dim FamilleIndex As Integer = Array.IndexOf(TagFamilles, element(GetIndexOfChamps("FAM")), 0, TagFamilles.Length)
        If FamilleIndex > -1 Then
            LBL_FamilleType.Text = Familles(FamilleIndex)
        Else
            LBL_FamilleType.Text = element(GetIndexOfChamps("FAM"))
        End If
        If element(GetIndexOfChamps("TYPE")).Length > 0 Then
            LBL_FamilleType.Text = LBL_FamilleType.Text & " / " & element(GetIndexOfChamps("TYPE"))
        End If

        AfficheLocalisation()
        ' INFOS uses $ as a line separator. A leading ! marks text that is also popped up in round
        ' mode: the ! is not shown, and a lone ! adds nothing. Example: !AB$CD$$ appends the lines
        ' AB and CD.
        myInfos = element(GetIndexOfChamps("INFOS")).Trim
        If myInfos.Length > 0 Then
            If myInfos.Substring(0, 1) = "!" And myInfos.Length > 1 Then
                TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & retireLastDollars(myInfos.Substring(1)).Replace("$", vbCrLf)
            ElseIf Not myInfos.Substring(0, 1) = "!" Then
                TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & retireLastDollars(myInfos).Replace("$", vbCrLf)
            End If
        End If

        AfficheDatesProchaines()
        ' AfficheBoutons makes the buttons visible before GestionSTock hides or disables Stock and
        ' before the Gestion_ routines set the enabled states. Reversing this order would undo
        ' those settings.
        AfficheBoutons()
        GestionSTock()

        'gere le bouton recherche localisateur, selon paramétrage ronde ou non
        If (gParametres.isRonde()) Then
            Me.PCB_RechercheLoc.Visible = False
        Else
            Me.PCB_RechercheLoc.Visible = True
        End If


        Gestion_OPAUTOR()
        Gestion_TOUREFF()
        loadCaracteristiques()
        loadOperations()
        ' lastFamille keeps the family tag of the element now shown.
        lastFamille = element(GetIndexOfChamps("FAM"))

        'Suppression du bouton affichage document si pas de documents
        If GetIndexOfChamps("DOCUMENT") = -1 Then
            ' Hidden when the DOCUMENT column is not among the loaded fields, which is index -1
            ' and is tested before element is indexed, or when its value is empty.
            PCB_Document.Visible = False
        ElseIf element(GetIndexOfChamps("DOCUMENT")) = "" Then
            PCB_Document.Visible = False
        Else
            PCB_Document.Visible = True
        End If

        GestionMainControl()
        ' El index se modificó, quiere decir que pasamos de un elemento a otro.
        If (index <> lastIndex) Or (move = 8) Then
            'Management Des Dialog box
            'Anomalie
            Dim myMessage As String = ""
            ' Anomaly popup only when MNUI_DateAlarmes is checked, OBSA holds text and TOUREFF
            ' contains no X.
            If MNUI_DateAlarmes.Checked And Not element(GetIndexOfChamps("OBSA")).Trim = "" And element(GetIndexOfChamps("TOUREFF")).IndexOf("X") <= -1 Then
                myMessage = "L'élément présente une anomalie"
            End If
            If Not myMessage = "" Then
                MsgBox(myMessage)
            End If

            'date d'alarmes
            afficheDateAlarmes()

            'Info texte
            If gParametres.isRonde() Then
                If myInfos.Length > 0 Then
                    If myInfos.Substring(0, 1) = "!" And myInfos.Length > 1 Then
                        ' In round mode, INFOS that starts with ! and is longer than one character
                        ' is shown without the ! on arrival.
                        MsgBox(myInfos.Substring(1))
                    End If
                End If
            End If

        End If
        ' El control se activa si "Go To" a suceded.
        Me.Activate()
        ' Focus goes back to the search box after every refresh.
        Me.TXT_Search.Focus()
    End Sub


    ''' <summary>
    ''' Gestion du control Stock 
    ''' </summary>
    Sub GestionSTock()

        ' Stock is usable only for types whose MULTI column is 1 in the TYPES table of the system
        ' database. In round mode the button is hidden, and with FAM or TYPE empty it is disabled
        ' without a query.
        Dim MULTI As Boolean = False
        PCB_Stock.Text = "Stock"
        If gParametres.isRonde Then
            PCB_Stock.Visible = False
            MULTI = False
            Exit Sub
        End If
        If Not element(GetIndexOfChamps("FAM")) = "" And Not element(GetIndexOfChamps("TYPE")) = "" Then
            Dim mysql As String
            Dim MyDBLocal As VBNorvato.SQLiteDBTools

            ' Apostrophes are doubled so the FAM and TYPE values stay inside their SQL literals.
            mysql = "SELECT [MULTI] FROM [TYPES] WHERE [FAM] LIKE '" & _
                element(GetIndexOfChamps("FAM")).Replace("'", "''") & _
                "' AND [TYPE] LIKE '" & _
                element(GetIndexOfChamps("TYPE")).Replace("'", "''") & "'"

            MyDBLocal = New VBNorvato.SQLiteDBTools(gPPCTelvitia.sysDBName)

            If Not MyDBLocal.ExecuteSimpleSQL(mysql) Is Nothing Then
                If MyDBLocal.dr.Read Then
                    If Not Convert.IsDBNull(MyDBLocal.dr("MULTI")) Then
                        ' Compared as text, so only a value that prints exactly as 1 enables multi
                        ' stock.
                        If MyDBLocal.dr("MULTI").ToString.CompareTo("1") = 0 Then
                            MULTI = True
                        End If
                    End If
                End If
                MyDBLocal.dr.Close()
            End If
            MyDBLocal.CloseConnexion()
        End If
        If MULTI Then
            If Not Trim(element(GetIndexOfChamps("NBRE"))).Length = 0 Then
                Me.PCB_Stock.Visible = True
                Me.PCB_Stock.Enabled = True
                ' Example: NBRE 12 gives the caption Stock(12). A blank NBRE keeps the plain
                ' caption.
                Me.PCB_Stock.Text = "Stock(" & element(GetIndexOfChamps("NBRE")) & ")"
            Else
                Me.PCB_Stock.Visible = True
                Me.PCB_Stock.Enabled = True
                Me.PCB_Stock.Text = "Stock"
            End If
        Else
            ' Visibility is left as AfficheBoutons set it, so the button stays shown but cannot be
            ' used.
            Me.PCB_Stock.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Gestion du controle Localisation
    ''' </summary>
    Sub AfficheLocalisation()


        ' Builds the location text from SITE, BATIMENT, NIVEAU, ZONE and LIEU. A missing level
        ' appends " - ?" on the same line and a present one starts a new line; LIEU joins with " -
        ' " when ZONE is empty. Example: SITE S1, BATIMENT empty, NIVEAU N2, ZONE empty and LIEU
        ' L3 give "S1 - ?" and then "N2 - L3" on the next line.
        TXT_Localisation.Text = ""


        If element(GetIndexOfChamps("SITE")) = "" Then
            TXT_Localisation.Text = "?"
        Else
            TXT_Localisation.Text = element(GetIndexOfChamps("SITE"))
        End If
        If element(GetIndexOfChamps("BATIMENT")) = "" Then
            TXT_Localisation.Text = TXT_Localisation.Text & " - " & "?"
        Else
            TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & element(GetIndexOfChamps("BATIMENT"))
        End If
        If element(GetIndexOfChamps("NIVEAU")) = "" Then
            TXT_Localisation.Text = TXT_Localisation.Text & " - " & "?"
        Else
            TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & element(GetIndexOfChamps("NIVEAU"))
        End If
        If Not element(GetIndexOfChamps("ZONE")) = "" Then
            TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & element(GetIndexOfChamps("ZONE"))
            If Not element(GetIndexOfChamps("LIEU")) = "" Then
                TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & element(GetIndexOfChamps("LIEU"))
            End If
        Else
            TXT_Localisation.Text = TXT_Localisation.Text
            If Not element(GetIndexOfChamps("LIEU")) = "" Then
                TXT_Localisation.Text = TXT_Localisation.Text & " - " & element(GetIndexOfChamps("LIEU"))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Strips every trailing $ so that replacing $ with line breaks adds no empty lines; Nothing
    ''' and empty input come back unchanged. Example: A$$ gives A. Once the string is empty,
    ''' LastIndexOf gives -1, which equals Length - 1, so the Else branch ends the loop.
    ''' </summary>
    Function retireLastDollars(ByVal t As String) As String
        If Not t Is Nothing AndAlso t.Length > 0 Then
            While t.LastIndexOf("$") = t.Length - 1
                If t.Length > 0 Then
                    t = t.Substring(0, t.Length - 1)
                Else
                    t = ""
                    Exit While
                End If
            End While
        End If

        Return t
    End Function

    ''' <summary>
    ''' Rafraichir l'affichage après filtre
    ''' </summary>
    Private Sub rafraichirApresFiltre(Optional ByVal move As Integer = 0)


        ' Variant of rafraichir that handles only move 0, the current NUM, and -2, the first
        ' element. It does not skip TOUREFF B rows, and without a filter its fallback takes the
        ' first row of the whole table. It then updates the title and navigation buttons but
        ' leaves out stock, document and arrival messages.
        Dim i As Integer
        Dim MyDBLocal As New VBNorvato.SQLiteDBTools(gPPCTelvitia.dbName)
        If Not MyDBLocal.OpenConnexion Then
            MyDBLocal = Nothing
            MsgBox("Connexion impossible")
            Exit Sub
        End If

        OperationsLoaded = False
        caractLoaded = False

        Dim mysql As String = ""

        Dim strTemp As String = actuelFiltre

        If NBElement > 0 Then
            If move = 0 Then
                If strTemp <> "" Then
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE " & strTemp & " AND NUM=" & index.ToString
                Else
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE NUM=" & index.ToString
                End If
            ElseIf move = -2 Then
                If strTemp <> "" Then
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE  " & strTemp & " AND NUM<" & index.ToString & " ORDER BY [NUM] ASC LIMIT 1"
                Else
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE NUM<" & index.ToString & " ORDER BY [NUM] ASC LIMIT 1"
                End If
            End If

            If mysql <> "" Then
                If Not MyDBLocal.ExecuteSimpleSQL(mysql) Is Nothing Then
                    If MyDBLocal.dr.Read Then

                        For i = 0 To element.Length - 1
                            If MyDBLocal.dr.IsDBNull(i) Then
                                element(i) = ""
                            Else
                                Select Case DBTypes(i)
                                    Case "INT"
                                        element(i) = CInt(MyDBLocal.dr(DBChamps(i))).ToString
                                    Case "STRING"
                                        element(i) = CStr(MyDBLocal.dr(DBChamps(i)))
                                    Case "DATE"
                                        Try
                                            element(i) = MyDBLocal.dr.GetDateTime(i).ToString
                                        Catch ex As Exception
                                            element(i) = ""
                                        End Try
                                End Select

                            End If

                            index = Convert.ToInt32(MyDBLocal.dr("NUM"))
                        Next

                        ' move is always reset once a row is read, since this variant has no 8
                        ' case.
                        move = 0

                    Else
                        If move = 0 Then move = -2
                    End If
                    MyDBLocal.dr.Close()

                End If
            End If


            If move = -2 Then
                If strTemp <> "" Then
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] WHERE  " & strTemp & "  ORDER BY [NUM] ASC LIMIT 1"
                Else
                    mysql = "SELECT [" & Join(DBChamps, "],[") & "] from [ELEMENTS] ORDER BY [NUM] ASC LIMIT 1"
                End If

                If Not MyDBLocal.ExecuteSimpleSQL(mysql) Is Nothing Then
                    If MyDBLocal.dr.Read Then
                        For i = 0 To element.Length - 1
                            If MyDBLocal.dr.IsDBNull(i) Then
                                element(i) = ""
                            Else
                                Select Case DBTypes(i)
                                    Case "INT"
                                        element(i) = CInt(MyDBLocal.dr(DBChamps(i))).ToString
                                    Case "STRING"
                                        element(i) = CStr(MyDBLocal.dr(DBChamps(i)))
                                    Case "DATE"
                                        Try
                                            element(i) = MyDBLocal.dr.GetDateTime(i).ToString
                                        Catch ex As Exception
                                            element(i) = ""
                                        End Try
                                End Select

                            End If

                            index = Convert.ToInt32(MyDBLocal.dr("NUM"))
                        Next

                    End If
                End If
            End If
        End If
        MyDBLocal.CloseConnexion()
        MyDBLocal = Nothing

        TXT_Code.Text = element(GetIndexOfChamps("CODE"))
        ' The raw FAM tag is shown here, without the TagFamilles lookup done in rafraichir.
        LBL_FamilleType.Text = element(GetIndexOfChamps("FAM"))
        If Not element(GetIndexOfChamps("TYPE")) = "" Then
            LBL_FamilleType.Text = LBL_FamilleType.Text & " / " & element(GetIndexOfChamps("TYPE"))
        End If

        AfficheLocalisation()


        ' INFOS is appended whole, including any leading !, unlike in rafraichir.
        TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & retireLastDollars(element(GetIndexOfChamps("INFOS"))).Replace("$", vbCrLf)


        AfficheDatesProchaines()

        AfficheBoutons()

        Gestion_OPAUTOR()
        Gestion_TOUREFF()
        loadCaracteristiques()
        loadOperations()
        lastFamille = element(GetIndexOfChamps("FAM"))
        ' The title shows the current NUM over maxElement, for example 7/120.
        Me.Text = element(GetIndexOfChamps("NUM")) & "/" & maxElement.ToString

        ' All four navigation buttons are enabled first, then those leading beyond minElement or
        ' maxElement are switched off. At the first element, Debut and Precedent are disabled.
        PCB_Debut.Enabled = True
        PCB_Precedent.Enabled = True
        PCB_Fin.Enabled = True
        PCB_Suivant.Enabled = True

        If index = minElement Then
            PCB_Debut.Enabled = False
            PCB_Precedent.Enabled = False

        End If

        If index = maxElement Then
            PCB_Fin.Enabled = False
            PCB_Suivant.Enabled = False
        End If
        Me.Activate()

    End Sub

    ''' <summary>
    ''' Gestion des contrôles 
    ''' </summary>
    Private Sub AfficheBoutons()

        ' Sets only the visibility of all ten action buttons. Enabled states come from
        ' GestionSTock and the Gestion_ routines, which must run afterwards.
        PCB_Anomalies.Visible = True

        PCB_OBSN.Visible = True
        PCB_Caract.Visible = True
        PCB_Maintenance.Visible = True
        PCB_Move.Visible = True
        PCB_Echange.Visible = True

        PCB_Entite.Visible = True
        PCB_Operations.Visible = True
        PCB_Stock.Visible = True
        PCB_FamilleType.Visible = True

    End Sub


    ''' <summary>
    ''' Gestion Affichage des boutons en fonction de OPAUTOR
    ''' </summary>
    Private Sub Gestion_OPAUTOR()

        'Charger les datas de l'elements courant
        If element(GetIndexOfChamps("OPAUTOR")).IndexOf("N") >= 0 Then
            ' Each OPAUTOR letter enables one action: N enables PCB_OBSN, A PCB_Anomalies, M
            ' PCB_Maintenance, L PCB_Move, and E both PCB_Echange and IMG_RFIDEchange. A missing
            ' letter disables them. Example: NA enables the first two and disables the other
            ' three. IndexOf is case-sensitive here.
            PCB_OBSN.Enabled = True
        Else
            PCB_OBSN.Enabled = False
        End If

        If element(GetIndexOfChamps("OPAUTOR")).IndexOf("A") >= 0 Then
            PCB_Anomalies.Enabled = True
        Else
            PCB_Anomalies.Enabled = False
        End If

        If element(GetIndexOfChamps("OPAUTOR")).IndexOf("M") < 0 Then
            PCB_Maintenance.Enabled = False
        Else
            PCB_Maintenance.Enabled = True
        End If

        If element(GetIndexOfChamps("OPAUTOR")).IndexOf("L") < 0 Then
            PCB_Move.Enabled = False
        Else
            PCB_Move.Enabled = True
        End If

        If element(GetIndexOfChamps("OPAUTOR")).IndexOf("E") < 0 Then
            PCB_Echange.Enabled = False
            IMG_RFIDEchange.Enabled = False
        Else
            PCB_Echange.Enabled = True
            IMG_RFIDEchange.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Gestion Affichage des boutons en fonction de TOUREFF
    ''' </summary>
    Private Sub Gestion_TOUREFF()


        'Revision 1.7.5 
        'ajette du controle en reliation avec Supprimer élément et famille/type
        If element(GetIndexOfChamps("TOUREFF")).IndexOf("S") >= 0 Then
            ' TOUREFF letters: S checks CHK_Supprimer and A enables PCB_FamilleType. In
            ' rafraichir, B excludes the element from round navigation and X suppresses the
            ' anomaly popup.
            CHK_Supprimer.Checked = True
        Else
            CHK_Supprimer.Checked = False
        End If

        If element(GetIndexOfChamps("TOUREFF")).IndexOf("A") >= 0 Then
            PCB_FamilleType.Enabled = True
        Else
            PCB_FamilleType.Enabled = False
        End If
    End Sub

#End Region

End Class
