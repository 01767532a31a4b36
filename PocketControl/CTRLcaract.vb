Public Class CTRLcaract

    Public pNom As String
    Public pType As String
    Public pValeur As String
    Public pInitial As String
    ''' <summary>
    ''' Parts of RangeValeurs split on ":". For E and N they are read as "min:max" only when there
    ''' are exactly two parts, and for L each part becomes a list item.
    ''' </summary>
    Public pLValeur() As String
    Public pObligatoire As Boolean
    ''' <summary>
    ''' Kept as text because ToString puts it before "=".
    ''' </summary>
    Public pPosition As String

    ''' <summary>
    ''' All editors start hidden and share the top-left spot at left 118, so showing one in
    ''' Initialise never overlaps another.
    ''' </summary>
    Public Sub New()

        ' Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent()
        CBX.Visible = False
        DTP.Visible = False
        NUD.Visible = False
        TKB.Visible = False
        TXT.Visible = False
        TKBValeur.Visible = False
        ' placement des controls 
        CBX.Top = 0
        CBX.Left = 118
        DTP.Top = 0
        DTP.Left = 118
        NUD.Top = 0
        NUD.Left = 118
        TKB.Top = 0
        ' The slider is moved right by 32 so its value label can take the shared editor column
        ' just left of it.
        TKB.Left = 150
        TKBValeur.Top = TKB.Top + 2
        TKBValeur.Left = TKB.Left - 32
        TXT.Top = 0
        TXT.Left = 118

    End Sub

    ''' <summary>
    ''' pValeur and pInitial both take vi. Editors whose type is not matched below stay hidden.
    ''' </summary>
    Public Sub Initialise(ByVal n As String, ByVal t As String, ByVal RangeValeurs As String, ByVal o As Boolean, ByVal vi As String, ByVal p As Integer)
        pNom = n
        pType = t
        pValeur = vi
        pInitial = vi
        pObligatoire = o
        pPosition = p.ToString
        pLValeur = Split(RangeValeurs, ":")

        ' A trailing " *" on the label marks a required field.
        If (pObligatoire) Then Nom.Text = pNom + " *" Else Nom.Text = pNom
        ' mise à jour du controle en fonction du type
        Select Case pType
            Case "F", "I"
                CBX.Visible = False
                DTP.Visible = False
                NUD.Visible = False
                TKB.Visible = False
                TXT.Visible = True
                TKBValeur.Visible = False
                TXT.Text = pInitial
            Case "E"
                CBX.Visible = False
                DTP.Visible = False
                NUD.Visible = True
                TKB.Visible = False
                TXT.Visible = False
                TKBValeur.Visible = False
                ' Bounds are applied only for exactly two parts, and a non-numeric part falls back
                ' to ±10000; "5:x" gives 5..10000. Otherwise the number box keeps its existing
                ' bounds.
                If pLValeur.Length = 2 Then
                    If IsNumeric(pLValeur(0)) Then NUD.Minimum = CInt(pLValeur(0)) Else NUD.Minimum = -10000
                    If IsNumeric(pLValeur(1)) Then NUD.Maximum = CInt(pLValeur(1)) Else NUD.Maximum = 10000
                End If
                ' A non-numeric initial value leaves the number box unchanged; CInt rounds a
                ' fractional one to an integer.
                If IsNumeric(pValeur) Then NUD.Value = CInt(pValeur)
            Case "L"
                CBX.Visible = True
                DTP.Visible = False
                NUD.Visible = False
                TKB.Visible = False
                TXT.Visible = False
                TKBValeur.Visible = False
                CBX.Items.Clear()
                If pLValeur.Length > 0 Then
                    For i As Integer = 0 To pLValeur.Length - 1
                        CBX.Items.Add(pLValeur(i))
                    Next
                End If
                ' An empty initial value leaves the list with no selection.
                If pInitial <> "" Then
                    CBX.SelectedItem = pInitial
                End If
            Case "S"
                CBX.Visible = False
                DTP.Visible = False
                NUD.Visible = False
                TKB.Visible = False
                TXT.Visible = True
                TKBValeur.Visible = False
                TXT.Text = pInitial
            Case "J", "D"
                CBX.Visible = False
                DTP.Visible = True
                NUD.Visible = False
                TKB.Visible = False
                TXT.Visible = False
                TKBValeur.Visible = False
                ' Date types ignore the initial value and start at the current date and time.
                DTP.Value = Now
            Case "N"
                CBX.Visible = False
                DTP.Visible = False
                NUD.Visible = False
                TKB.Visible = True
                TKBValeur.Visible = True
                TXT.Visible = False
                TKB.SmallChange = 1
                ' definition des bornes
                If pLValeur.Length = 2 Then
                    If IsNumeric(pLValeur(0)) Then TKB.Minimum = CInt(pLValeur(0)) Else TKB.Minimum = 0
                    If IsNumeric(pLValeur(1)) Then TKB.Maximum = CInt(pLValeur(1)) Else TKB.Maximum = 1
                    ' Steps derive from the span; "0:100" gives LargeChange 20 and TickFrequency
                    ' 10.
                    TKB.LargeChange = CInt((TKB.Maximum - TKB.Minimum) / 5)
                    TKB.TickFrequency = CInt((TKB.Maximum - TKB.Minimum) / 10)
                End If
                ' A numeric initial value must lie within the slider bounds, since TrackBar.Value
                ' rejects values outside them; a non-numeric one starts at the minimum.
                If IsNumeric(pValeur) Then TKB.Value = CInt(pValeur) Else TKB.Value = TKB.Minimum
                TKBValeur.Text = TKB.Value.ToString
        End Select
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Writes v into the editor shown for pType. formatDate names the order of day and month in v
    ''' for date types.
    ''' </summary>
    Public Function SetValue(ByVal v As String, Optional ByVal formatDate As String = "DD/MM/YY") As Boolean
        Select Case pType
            Case "F", "S", "I"
                TXT.Text = v
            Case "L"
                CBX.SelectedItem = v
            Case "E"
                Try
                    ' CInt rounds fractional text before it reaches the number box.
                    NUD.Value = CInt(v)
                Catch ex As Exception
                    ' Non-numeric or out-of-range text sets the number box to 0, or to the bound
                    ' nearest 0 when the range leaves it out.
                    NUD.Value = Math.Max(NUD.Minimum, Math.Min(0, NUD.Maximum))
                End Try
            Case "J", "D"
                Dim dtemp As Date
                Dim dtempL() As String
                ' Parsing "1/2/3" shows the culture's date order: Day > Month means the culture
                ' read it as month first. The first two parts of v are swapped only when the
                ' caller's formatDate differs from that order.
                dtemp = CDate("1/2/3")
                If dtemp.Day > dtemp.Month Then
                    If formatDate.CompareTo("MM/DD/YY") <> 0 Then
                        ' Extraction des différentes parties de la date
                        dtempL = Split(v, "/")
                        v = dtempL(1) & "/" & dtempL(0) & "/" & dtempL(2)
                    End If
                Else
                    If formatDate.CompareTo("DD/MM/YY") <> 0 Then
                        ' Extraction des différentes parties de la date
                        dtempL = Split(v, "/")
                        v = dtempL(1) & "/" & dtempL(0) & "/" & dtempL(2)
                    End If
                End If
                Try
                    ' Text that still cannot be parsed as a date shows the current date instead.
                    DTP.Value = CDate(v)
                Catch ex As Exception
                    DTP.Value = Now
                End Try
            Case "N"
                Try
                    ' Non-numeric or out-of-range text falls back to the slider minimum. The label
                    ' is refreshed here too, matching TKB_ValueChanged.
                    TKB.Value = CInt(v)
                Catch ex As Exception
                    TKB.Value = TKB.Minimum
                End Try
                TKBValeur.Text = TKB.Value.ToString
        End Select
    End Function
    ''' <summary>
    ''' Reads the visible editor back as text. An empty list selection gives "", and dates always
    ''' come out as two-digit DD/MM/YY whatever the culture.
    ''' </summary>
    Public Function getValue() As String
        Dim j, m, a As String
        Select Case pType
            Case "S", "F", "I"
                Return TXT.Text
            Case "L"
                If CBX.SelectedIndex > -1 Then
                    Return CStr(CBX.SelectedItem)
                Else
                    Return ""
                End If
            Case "E"
                Return NUD.Value.ToString
            Case "N"
                Return TKB.Value.ToString
            Case "J", "D"
                ' Prefixing "0" and keeping the last two characters pads or trims each part: day 5
                ' gives "05", and year 2024 gives "02024", then "24".
                j = "0" & DTP.Value.Day.ToString
                m = "0" & DTP.Value.Month.ToString
                a = "0" & DTP.Value.Year.ToString
                Return j.Substring(j.Length - 2) & "/" & m.Substring(m.Length - 2) & "/" & a.Substring(a.Length - 2)
        End Select
        ' Unknown type codes give an empty value.
        Return ""
    End Function

    ''' <summary>
    ''' Example: position 3 holding "abc" gives "3=abc".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return pPosition & "=" & getValue()
    End Function

    ''' <summary>
    ''' Filters keys only for F and I. ChrW of the key code turns digit-row keys into "0"–"9" for
    ''' the IsNumeric test; other keys are marked handled except backspace and, for F, a first
    ''' period.
    ''' </summary>
    Private Sub TXT_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TXT.KeyDown
        Select Case pType
            Case "F"
                If Not IsNumeric(ChrW(e.KeyValue)) Then
                    If e.KeyCode = Keys.OemPeriod Or e.KeyCode = Keys.Decimal Then
                        If TXT.Text.IndexOf(".") > -1 Then e.Handled = True
                    ElseIf e.KeyData = Keys.Back Then
                        e.Handled = False
                    Else
                        e.Handled = True
                    End If
                End If
            Case "I"
                If Not IsNumeric(ChrW(e.KeyValue)) Then
                    If e.KeyData = Keys.Back Then
                        e.Handled = False
                    Else
                        e.Handled = True
                    End If
                Else
                    e.Handled = False
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Applies the same rule to the typed character itself, where setting Handled stops the
    ''' character from entering the text box.
    ''' </summary>
    Private Sub TXT_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TXT.KeyPress
        Select Case pType
            Case "F"
                If Not IsNumeric(e.KeyChar) Then
                    If e.KeyChar = "." Then
                        ' Only one "." is accepted: with "3.1" already typed, a further period is
                        ' refused.
                        If TXT.Text.IndexOf(".") > -1 Then e.Handled = True
                    ElseIf e.KeyChar = vbBack Then
                        e.Handled = False
                    Else
                        e.Handled = True
                    End If
                End If
            Case "I"
                If Not IsNumeric(e.KeyChar) Then
                    If e.KeyChar = vbBack Then
                        e.Handled = False
                    Else
                        e.Handled = True
                    End If
                Else
                    e.Handled = False
                End If
        End Select
    End Sub

    Private Sub TKB_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TKB.ValueChanged
        ' Keeps the value label in step with any slider movement, whether by the user or by code.
        TKBValeur.Text = TKB.Value.ToString
    End Sub

    Function isOK(ByRef msg As String) As Boolean
        If pObligatoire Then
            Select Case pType
                Case "F", "S"
                    If TXT.Text = "" Then
                        msg = "le champs " & pNom & " est obligatoire"
                        Return False
                    End If
                Case "L"
                    If CBX.SelectedIndex < 0 Then
                        msg = "le champs " & pNom & " est obligatoire"
                        Return False
                    End If
                Case "I"
                    ' A fraction fails because CInt rounds it: "4.5" gives 4, which differs from
                    ' 4.5. "12" passes.
                    If Not IsNumeric(TXT.Text) OrElse CInt(TXT.Text) <> CDbl(TXT.Text) Then
                        msg = "le champs " & pNom & " est obligatoire"
                        Return False
                    End If
                Case "E"
                    ' The number box holds a Decimal, so a value such as 2.5 fails the
                    ' whole-number test.
                    If Not IsNumeric(NUD.Value) Or CInt(NUD.Value) <> NUD.Value Then
                        msg = "le champs " & pNom & " est obligatoire"
                        Return False
                    End If
            End Select
        End If
        Return True
    End Function

    Private Sub NUD_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NUD.KeyPress
        ' Only digits and backspace can be typed into the number box, so a minus sign or decimal
        ' point is refused.
        If IsNumeric(e.KeyChar) Or e.KeyChar = vbBack Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub
End Class
