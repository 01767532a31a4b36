' Checks a piece of equipment's maintenance dates and shows them on the main form. For the current
' record, the family and type are looked up in the TYPES table. The first matching row decides
' which maintenance kinds (V, A, P, Q, R) apply and what each one is called. getDatesNames packs
' those names into an ExtraInfo string, and AfficheDatesProchaines reads them back to list the
' scheduled dates in TXT_Localisation. afficheDateAlarmes runs the same lookup itself and pops up
' a message for each date that has already passed. MsgBoxPerso and MsgBoxPerso_OK show and hide an
' in-form message panel.
Imports VBNorvato

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Méthodes Actions"


    ''' <summary>
    ''' Builds the ExtraInfo string of maintenance names for the current record, under the keys OPV,
    ''' OPA, OPP, OPQ and OPR. It returns an empty string when neither the exact family-and-type
    ''' query nor the family-with-empty-type query finds a row.
    ''' </summary>
    Private Function getDatesNames() As String

        '-------------------------
        'Affiche la date de vérif si elle existe
        Dim dt As SQLiteDBTools = Nothing
        Dim DateV As String = ""
        Dim DateA As String = ""
        Dim DateP As String = ""
        Dim DateQ As String = ""
        Dim DateR As String = ""

        ' Becomes True as soon as one of the two queries returns a row. It stops the fallback
        ' query from running and decides whether a result is built at all.
        Dim TypeExiste As Boolean = False

        ' The connection is closed further down even when OpenConnexion returns False, so every
        ' path ends with CloseConnexion.
        dt = New SQLiteDBTools(gPPCTelvitia.sysDBName)
        If dt.OpenConnexion = True Then
            ' Looks for the exact family and type of the record. Single quotes in the values are
            ' doubled so they stay inside the SQL literal. Only the first row returned is read.
            If dt.ExecuteSimpleSQL("SELECT * FROM [TYPES] WHERE [FAM] LIKE '" & Replace(element(GetIndexOfChamps("FAM")), "'", "''") & "' AND [TYPE] LIKE '" & Replace(element(GetIndexOfChamps("TYPE")), "'", "''") & "'") IsNot Nothing Then
                'Recherche avec type ou sans type
                If dt.dr.Read() Then
                    TypeExiste = True
                    ' A column is kept only when it is not NULL, not empty and not "//", and its
                    ' letter appears in gParametres.dateMaintenance. For example, with
                    ' dateMaintenance "VP", only OPV and OPP can be filled, and OPA, OPQ and OPR
                    ' stay "".
                    If Convert.IsDBNull(dt.dr("OPV")) = False AndAlso CType(dt.dr("OPV"), String) <> "" AndAlso CType(dt.dr("OPV"), String) <> "//" Then
                        If gParametres.dateMaintenance.IndexOf("V") > -1 Then
                            DateV = CType(dt.dr("OPV"), String)
                        End If
                    End If
                    If Convert.IsDBNull(dt.dr("OPA")) = False AndAlso CType(dt.dr("OPA"), String) <> "" AndAlso CType(dt.dr("OPA"), String) <> "//" Then
                        If gParametres.dateMaintenance.IndexOf("A") > -1 Then
                            DateA = CType(dt.dr("OPA"), String)
                        End If
                    End If
                    If Convert.IsDBNull(dt.dr("OPP")) = False AndAlso CType(dt.dr("OPP"), String) <> "" AndAlso CType(dt.dr("OPP"), String) <> "//" Then
                        If gParametres.dateMaintenance.IndexOf("P") > -1 Then
                            DateP = CType(dt.dr("OPP"), String)
                        End If
                    End If
                    If Convert.IsDBNull(dt.dr("OPQ")) = False AndAlso CType(dt.dr("OPQ"), String) <> "" AndAlso CType(dt.dr("OPQ"), String) <> "//" Then
                        If gParametres.dateMaintenance.IndexOf("Q") > -1 Then
                            DateQ = CType(dt.dr("OPQ"), String)
                        End If
                    End If
                    If Convert.IsDBNull(dt.dr("OPR")) = False AndAlso CType(dt.dr("OPR"), String) <> "" AndAlso CType(dt.dr("OPR"), String) <> "//" Then
                        If gParametres.dateMaintenance.IndexOf("R") > -1 Then
                            DateR = CType(dt.dr("OPR"), String)
                        End If
                    End If
                End If
                ' The reader must be closed before the same SQLiteDBTools runs the fallback query,
                ' which reuses dt.dr.
                dt.dr.Close()
            End If
            ' Fallback: a TYPES row with the same family and an empty TYPE acts as the default for
            ' every type of that family. It is used only when no exact type row was found.
            If TypeExiste = False Then
                'Si la recherche ci-dessus ne trouve pas : recherche avec type vide
                If dt.ExecuteSimpleSQL("SELECT * FROM [TYPES] WHERE [FAM] LIKE '" & Replace(element(GetIndexOfChamps("FAM")), "'", "''") & "' AND [TYPE] =''") IsNot Nothing Then
                    If dt.dr.Read() Then
                        TypeExiste = True
                        If Convert.IsDBNull(dt.dr("OPV")) = False AndAlso CType(dt.dr("OPV"), String) <> "" AndAlso CType(dt.dr("OPV"), String) <> "//" Then
                            If gParametres.dateMaintenance.IndexOf("V") > -1 Then
                                DateV = CType(dt.dr("OPV"), String)
                            End If
                        End If
                        If Convert.IsDBNull(dt.dr("OPA")) = False AndAlso CType(dt.dr("OPA"), String) <> "" AndAlso CType(dt.dr("OPA"), String) <> "//" Then
                            If gParametres.dateMaintenance.IndexOf("A") > -1 Then
                                DateA = CType(dt.dr("OPA"), String)
                            End If
                        End If
                        If Convert.IsDBNull(dt.dr("OPP")) = False AndAlso CType(dt.dr("OPP"), String) <> "" AndAlso CType(dt.dr("OPP"), String) <> "//" Then
                            If gParametres.dateMaintenance.IndexOf("P") > -1 Then
                                DateP = CType(dt.dr("OPP"), String)
                            End If
                        End If
                        If Convert.IsDBNull(dt.dr("OPQ")) = False AndAlso CType(dt.dr("OPQ"), String) <> "" AndAlso CType(dt.dr("OPQ"), String) <> "//" Then
                            If gParametres.dateMaintenance.IndexOf("Q") > -1 Then
                                DateQ = CType(dt.dr("OPQ"), String)
                            End If
                        End If
                        If Convert.IsDBNull(dt.dr("OPR")) = False AndAlso CType(dt.dr("OPR"), String) <> "" AndAlso CType(dt.dr("OPR"), String) <> "//" Then
                            If gParametres.dateMaintenance.IndexOf("R") > -1 Then
                                DateR = CType(dt.dr("OPR"), String)
                            End If
                        End If
                    End If
                    dt.dr.Close()
                End If
            End If
        End If
        ' Closes the connection on every path, including when the open failed and no query ran.
        dt.CloseConnexion()

        ' A matched row always produces an ExtraInfo, even if all five names are "" after
        ' filtering. AfficheDatesProchaines reads the values back under these same five keys.
        If TypeExiste = True Then
            Dim xt As ExtraInfo = New ExtraInfo
            xt.Total = ""
            xt.Value("OPV") = DateV
            xt.Value("OPA") = DateA
            xt.Value("OPP") = DateP
            xt.Value("OPQ") = DateQ
            xt.Value("OPR") = DateR
            Return xt.Total
        Else
            ' An empty string is the only signal of "no TYPES row". AfficheDatesProchaines depends
            ' on it to skip its header.
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Warns the user about maintenance dates that are due or past for the current record. It does
    ''' nothing unless the MNUI_DateAlarmes menu item is checked. The TYPES lookup and the
    ''' dateMaintenance letter filter repeat the ones in getDatesNames, so a change to one must be
    ''' made in both.
    ''' </summary>
    Private Function afficheDateAlarmes() As Boolean
        '-------------------------------------------------------------
        'RECHERCHE SI UNE DATE DE MAINTENANCE D UN APPAREIL EST DEPASSEE
        '-------------------------------------------------------------
        Dim Dates As Date = Now
        Dim bResult As Boolean
        ' Each overdue kind is added as "|Date <name> dépassée". The leading pipe is stripped
        ' before display.
        Dim Message As String = ""
        Dim dt As SQLiteDBTools = Nothing

        'Affiche la date de vérif si elle existe
        Dim DateV As String = ""
        Dim DateA As String = ""
        Dim DateP As String = ""
        Dim DateQ As String = ""
        Dim DateR As String = ""
        Dim TypeExiste As Boolean = False

        'Test Alarme Actif ?
        If MNUI_DateAlarmes.Checked = True Then

            ' Same exact-type query first, then the empty-type fallback, as in getDatesNames.
            dt = New SQLiteDBTools(gPPCTelvitia.sysDBName)
            If dt.OpenConnexion = True Then

                If dt.ExecuteSimpleSQL("SELECT * FROM [TYPES] WHERE [FAM] LIKE '" & Replace(element(GetIndexOfChamps("FAM")), "'", "''") & "' AND [TYPE] LIKE '" & Replace(element(GetIndexOfChamps("TYPE")), "'", "''") & "'") IsNot Nothing Then
                    'Recherche avec type ou sans type
                    If dt.dr.Read() Then
                        TypeExiste = True
                        If Convert.IsDBNull(dt.dr("OPV")) = False AndAlso CType(dt.dr("OPV"), String) <> "" AndAlso CType(dt.dr("OPV"), String) <> "//" Then
                            If gParametres.dateMaintenance.IndexOf("V") > -1 Then
                                DateV = CType(dt.dr("OPV"), String)
                            End If
                        End If
                        If Convert.IsDBNull(dt.dr("OPA")) = False AndAlso CType(dt.dr("OPA"), String) <> "" AndAlso CType(dt.dr("OPA"), String) <> "//" Then
                            If gParametres.dateMaintenance.IndexOf("A") > -1 Then
                                DateA = CType(dt.dr("OPA"), String)
                            End If
                        End If
                        If Convert.IsDBNull(dt.dr("OPP")) = False AndAlso CType(dt.dr("OPP"), String) <> "" AndAlso CType(dt.dr("OPP"), String) <> "//" Then
                            If gParametres.dateMaintenance.IndexOf("P") > -1 Then
                                DateP = CType(dt.dr("OPP"), String)
                            End If
                        End If
                        If Convert.IsDBNull(dt.dr("OPQ")) = False AndAlso CType(dt.dr("OPQ"), String) <> "" AndAlso CType(dt.dr("OPQ"), String) <> "//" Then
                            If gParametres.dateMaintenance.IndexOf("Q") > -1 Then
                                DateQ = CType(dt.dr("OPQ"), String)
                            End If
                        End If
                        If Convert.IsDBNull(dt.dr("OPR")) = False AndAlso CType(dt.dr("OPR"), String) <> "" AndAlso CType(dt.dr("OPR"), String) <> "//" Then
                            If gParametres.dateMaintenance.IndexOf("R") > -1 Then
                                DateR = CType(dt.dr("OPR"), String)
                            End If
                        End If
                    End If
                    dt.dr.Close()
                End If
                ' Runs only when the exact family and type gave no row, so an exact type row
                ' always takes precedence over the family default.
                If TypeExiste = False Then
                    'Si la recherche ci-dessus ne trouve pas : recherche avec type vide
                    If dt.ExecuteSimpleSQL("SELECT * FROM [TYPES] WHERE [FAM] LIKE '" & Replace(element(GetIndexOfChamps("FAM")), "'", "''") & "' AND [TYPE] =''") IsNot Nothing Then
                        If dt.dr.Read() Then
                            TypeExiste = True
                            If Convert.IsDBNull(dt.dr("OPV")) = False AndAlso CType(dt.dr("OPV"), String) <> "" AndAlso CType(dt.dr("OPV"), String) <> "//" Then
                                If gParametres.dateMaintenance.IndexOf("V") > -1 Then
                                    DateV = CType(dt.dr("OPV"), String)
                                End If
                            End If
                            If Convert.IsDBNull(dt.dr("OPA")) = False AndAlso CType(dt.dr("OPA"), String) <> "" AndAlso CType(dt.dr("OPA"), String) <> "//" Then
                                If gParametres.dateMaintenance.IndexOf("A") > -1 Then
                                    DateA = CType(dt.dr("OPA"), String)
                                End If
                            End If
                            If Convert.IsDBNull(dt.dr("OPP")) = False AndAlso CType(dt.dr("OPP"), String) <> "" AndAlso CType(dt.dr("OPP"), String) <> "//" Then
                                If gParametres.dateMaintenance.IndexOf("P") > -1 Then
                                    DateP = CType(dt.dr("OPP"), String)
                                End If
                            End If
                            If Convert.IsDBNull(dt.dr("OPQ")) = False AndAlso CType(dt.dr("OPQ"), String) <> "" AndAlso CType(dt.dr("OPQ"), String) <> "//" Then
                                If gParametres.dateMaintenance.IndexOf("Q") > -1 Then
                                    DateQ = CType(dt.dr("OPQ"), String)
                                End If
                            End If
                            If Convert.IsDBNull(dt.dr("OPR")) = False AndAlso CType(dt.dr("OPR"), String) <> "" AndAlso CType(dt.dr("OPR"), String) <> "//" Then
                                If gParametres.dateMaintenance.IndexOf("R") > -1 Then
                                    DateR = CType(dt.dr("OPR"), String)
                                End If
                            End If
                        End If
                        dt.dr.Close()
                    End If
                End If
            End If
            ' Called whenever the alarm item is checked, whether or not the connection opened.
            dt.CloseConnexion()

            ' Without a TYPES row no kind has a name, so no warning can be shown.
            If TypeExiste = True Then

                ' Each kind is checked only if it kept a name. Each name is paired with one record
                ' field: V with DATE_PROVERIF, A with DATE_PROCYCLE, P with DATE_PEREM, Q with
                ' DATE_PROINTERNE, R with DATE_PROCTRL.
                If DateV <> "" Then
                    'Affiche la date de vérif de l'appareil si elle est dépassée ###############################
                    If GetIndexOfChamps("DATE_PROVERIF") > -1 Then
                        If element(GetIndexOfChamps("DATE_PROVERIF")) <> "" Then
                            ' The text is converted with CType, so the current culture's date
                            ' format applies, and text that is not a date throws
                            ' InvalidCastException. Dates holds Now including the time, so a date
                            ' of today at midnight already counts as passed.
                            If CType(element(GetIndexOfChamps("DATE_PROVERIF")), Date) <= Dates Then
                                Message = Message & "|Date " & DateV & " dépassée"
                            End If
                        End If
                    End If
                End If

                If DateA <> "" Then
                    'Affiche la date de cycle de l'appareil si elle est dépassée ###############################
                    If GetIndexOfChamps("DATE_PROCYCLE") > -1 Then
                        If element(GetIndexOfChamps("DATE_PROCYCLE")) <> "" Then
                            If CType(element(GetIndexOfChamps("DATE_PROCYCLE")), Date) <= Dates Then
                                Message = Message & "|Date " & DateA & " dépassée"
                            End If
                        End If
                    End If
                End If

                If DateP <> "" Then
                    'Affiche la date de Pér de l'appareil si elle est dépassée  ###############################
                    If GetIndexOfChamps("DATE_PEREM") > -1 Then
                        If element(GetIndexOfChamps("DATE_PEREM")) <> "" Then
                            If CType(element(GetIndexOfChamps("DATE_PEREM")), Date) <= Dates Then
                                Message = Message & "|Date " & DateP & " dépassée"
                            End If
                        End If
                    End If
                End If

                If DateQ <> "" Then
                    'Affiche la date de Q de l'appareil si elle est dépassée  ###############################
                    If GetIndexOfChamps("DATE_PROINTERNE") > -1 Then
                        If element(GetIndexOfChamps("DATE_PROINTERNE")) <> "" Then
                            If CType(element(GetIndexOfChamps("DATE_PROINTERNE")), Date) <= Dates Then
                                Message = Message & "|Date " & DateQ & " dépassée"
                            End If
                        End If
                    End If
                End If

                If DateR <> "" Then
                    'Affiche la date de R de l'appareil si elle est dépassée  ###############################
                    If GetIndexOfChamps("DATE_PROCTRL") > -1 Then
                        If element(GetIndexOfChamps("DATE_PROCTRL")) <> "" Then
                            If CType(element(GetIndexOfChamps("DATE_PROCTRL")), Date) <= Dates Then
                                Message = Message & "|Date " & DateR & " dépassée"
                            End If
                        End If
                    End If
                End If

                ' Nothing is shown when no kind is overdue, so the alarm is silent for up-to-date
                ' equipment.
                If Message <> "" Then
                    ' Drops the pipe that leads the first entry. For example, "|Date X
                    ' dépassée|Date Y dépassée" becomes "Date X dépassée|Date Y dépassée".
                    Message = Message.Substring(1)
                    ' Each remaining pipe becomes a line break, giving one overdue kind per line.
                    ' A pipe inside a name from TYPES would also split its line.
                    Message = Message.Replace("|", vbCrLf)
                    MsgBox(Message)
                End If

            End If

        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Appends the scheduled maintenance dates of the current record to TXT_Localisation, one "name
    ''' : short date" line per kind. It uses getDatesNames for which kinds apply and what they are
    ''' called, and the record fields for the dates.
    ''' </summary>
    Public Sub AfficheDatesProchaines()
        Dim xt As New ExtraInfo
        ' Loading Total lets Value read back the names that getDatesNames stored under OPV to OPR.
        xt.Total = getDatesNames()
        ' An empty Total means no TYPES row matched. In that case the text box is left untouched,
        ' with no header and no lines.
        If xt.Total <> "" Then
            ' The header is added whenever a row matched, even if no kind line follows because
            ' every name or date is empty.
            TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & "-----------------" & vbCrLf & "Maintenances prévues"
            ' The same name-to-field pairing as in afficheDateAlarmes applies here. A kind is
            ' listed only if it has a name and its field exists and is not empty.
            If xt.Value("OPV") <> "" Then
                'Affiche la date de vérif prévue de l'appareil
                If GetIndexOfChamps("DATE_PROVERIF") > -1 Then
                    If element(GetIndexOfChamps("DATE_PROVERIF")) <> "" Then
                        ' The date is shown with FormatDateTime ShortDate, so its form follows the
                        ' current culture. The conversion throws if the field text is not a date.
                        TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & xt.Value("OPV") & " : " & FormatDateTime(CType(element(GetIndexOfChamps("DATE_PROVERIF")), Date), DateFormat.ShortDate)
                    End If
                End If
            End If
            If xt.Value("OPA") <> "" Then
                'Affiche la date de cycle prévue de l'appareil
                If GetIndexOfChamps("DATE_PROCYCLE") > -1 Then
                    If element(GetIndexOfChamps("DATE_PROCYCLE")) <> "" Then
                        TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & xt.Value("OPA") & " : " & FormatDateTime(CType(element(GetIndexOfChamps("DATE_PROCYCLE")), Date), DateFormat.ShortDate)
                    End If
                End If
            End If
            If xt.Value("OPP") <> "" Then
                'Affiche la date de Pér de l'appareil
                If GetIndexOfChamps("DATE_PEREM") > -1 Then
                    If element(GetIndexOfChamps("DATE_PEREM")) <> "" Then
                        TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & xt.Value("OPP") & " : " & FormatDateTime(CType(element(GetIndexOfChamps("DATE_PEREM")), Date), DateFormat.ShortDate)
                    End If
                End If
            End If
            If xt.Value("OPQ") <> "" Then
                'Affiche la date de Q prévue de l'appareil
                If GetIndexOfChamps("DATE_PROINTERNE") > -1 Then
                    If element(GetIndexOfChamps("DATE_PROINTERNE")) <> "" Then
                        TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & xt.Value("OPQ") & " : " & FormatDateTime(CType(element(GetIndexOfChamps("DATE_PROINTERNE")), Date), DateFormat.ShortDate)
                    End If
                End If
            End If
            If xt.Value("OPR") <> "" Then
                'Affiche la date de R prévue de l'appareil
                If GetIndexOfChamps("DATE_PROCTRL") > -1 Then
                    If element(GetIndexOfChamps("DATE_PROCTRL")) <> "" Then
                        TXT_Localisation.Text = TXT_Localisation.Text & vbCrLf & xt.Value("OPR") & " : " & FormatDateTime(CType(element(GetIndexOfChamps("DATE_PROCTRL")), Date), DateFormat.ShortDate)
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shows the in-form message panel instead of a modal MsgBox, so the call returns at once
    ''' without waiting for the user. The title defaults to "Alerte :".
    ''' </summary>
    Public Sub MsgBoxPerso(ByVal msg As String, Optional ByVal titre As String = "Alerte :")
        MsgBox_Text.Text = msg
        MsgBox_Titre.Text = titre
        ' Moves the panel to the top-left corner of its container before making it visible.
        MsgBox_Cadre.Left = 0
        MsgBox_Cadre.Top = 0
        MsgBox_Cadre.Visible = True
    End Sub

    ''' <summary>
    ''' Hides the panel and clears its text. The title is left as it is until the next MsgBoxPerso
    ''' call replaces it.
    ''' </summary>
    Public Sub MsgBoxPerso_OK()
        MsgBox_Text.Text = ""
        MsgBox_Cadre.Visible = False
    End Sub

#End Region
End Class
