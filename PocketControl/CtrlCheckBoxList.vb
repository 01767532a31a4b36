''' <summary>
''' Check boxes stacked in PNL one per row at lineHeight pixels; VSB scrolls the list by moving PNL
''' up, and an item's index is its position in PNL.Controls.
''' </summary>
Public Class CtrlCheckBoxList
    Private SuffixeScanSequence As String
    Private lineHeight As Integer = 24
    Private ChkCtl As CheckBox
    Private sOP As String ' si un numeric est scanné les le stock dans sOP
    Private gKeyPressLastTime As Long
    Private gKeyPressSearch() As String
    Private gKeyPressSearchCurrent As Integer = -1


    Public Sub New()
        ' ajout de l'appel requis par le concepteur.
        InitializeComponent()
        ' ajouter tout code d'initialisation après l'appel InitializeComponent().
        SuffixeScanSequence = "@ € @"
        VSB_PNL_Init()
    End Sub
    Public Sub New(ByVal suffixeScan As String)
        ' ajout de l'appel requis par le concepteur.
        InitializeComponent()
        ' ajouter tout code d'initialisation après l'appel InitializeComponent().
        SuffixeScanSequence = suffixeScan
        VSB_PNL_Init()
    End Sub
    Private Sub VSB_PNL_Init()
        VSB.Width = 15
        VSB.Top = 0
        VSB.Left = Me.Width - VSB.Width
        VSB.Height = Me.Height - 1
        PNL.Top = 0
        PNL.Left = 0
        PNL.Width = Me.Width - VSB.Width
        ' Split with no delimiter cuts on spaces, so the default "@ € @" gives the three keys "@",
        ' "€", "@" that a scan must end with.
        gKeyPressSearch = Split(SuffixeScanSequence)
    End Sub

    Public Overrides Sub Refresh()
        MyBase.Refresh()
        PNL.BackColor = Me.BackColor
    End Sub

    ''' <summary>
    ''' Base de fonctionnement du pivot pour permettre l'ajout de lignes
    ''' </summary>
    ''' <param name="n">label</param>
    ''' <param name="v">valeur correspondante</param>
    ''' <param name="cochee">valeur cochée</param>
    ''' <returns>numéro de l'item inseré ou -1 si echec </returns>
    Public Function Add(ByVal n As String, Optional ByVal v As String = "", Optional ByVal cochee As Boolean = False) As Integer

        Dim I, J As Integer
        I = 0
        J = 0
        ChkCtl = New CheckBox
        ChkCtl.Text = n ' libelle de la ligne
        ChkCtl.Checked = cochee ' etat par défaut
        ChkCtl.Tag = v ' valeur
        J = PNL.Controls.Count - 1 ' nbre de ligne (avant insertion)
        PNL.Controls.Add(ChkCtl)
        I = PNL.Controls.Count - 1 ' nbre de ligne (après insertion)
        ' Returns -1 only if the box was not added to the panel.
        If J >= I Then Return -1
        ' Rows are placed by index, e.g. third item I = 2 sits at 48 px with lineHeight 24.
        ChkCtl.Location = New Point(0, lineHeight * I)
        ChkCtl.Name = "CBX_" & I
        ChkCtl.Size = New Size(PNL.Width, lineHeight - 1)
        ChkCtl.TabIndex = 2 + I
        ChkCtl.Text = n
        AddHandler ChkCtl.KeyPress, AddressOf CHK_KeyPress
        AddHandler ChkCtl.CheckStateChanged, AddressOf RaiseCheckStateChanged
        If PNL.Controls.Count > 0 Then
            VSB.Minimum = 0
            ' The scroll range is set only when content passes the control height by more than 5
            ' px; e.g. 10 rows = 240 px against 218 gives 22, so Maximum = 24 * 11 = 264.
            If (lineHeight * PNL.Controls.Count - Me.Height) > 5 Then ' important de garder un seuil
                VSB.Maximum = lineHeight * (PNL.Controls.Count + 1)
            Else
                VSB.Maximum = 0
            End If
            If PNL.Controls.Count * lineHeight > Me.Height Then
                VSB.Visible = True
            Else
                VSB.Visible = False
            End If
        Else
            VSB.Visible = False
        End If
        ' PNL is kept taller than its rows; e.g. 10 items gives 24 * 1.5 * 12 = 432 px.
        PNL.Height = lineHeight * 1.5 * (PNL.Controls.Count + 2)
        Return I
    End Function
    ''' <summary>
    ''' suppression d'une ligne dans le pivot
    ''' </summary>
    ''' <param name="i">index ligne à supprimer</param>
    ''' <returns>true si succes sinon false</returns>
    Public Function Delete(ByVal i As Integer) As Boolean
        Try
            ' A bad index throws here and is reported as False; the boxes below move up one row
            ' and keep their name.
            PNL.Controls.RemoveAt(i)
            For j As Integer = i To PNL.Controls.Count - 1
                PNL.Controls(j).Top = lineHeight * j
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' vide le contenu du pivot
    ''' </summary>
    Public Sub Clear()
        PNL.Controls.Clear()
    End Sub
    Private Sub VSB_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VSB.ValueChanged
        PNL.Top = -VSB.Value
        PNL.Refresh()
    End Sub
    Private Sub CtrlCheckBoxList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim I As Integer = 0
        VSB_PNL_Init()
        If PNL.Controls.Count > 0 Then
            ' Once the first control is a CheckBox, lineHeight stays 21 for every later Add and
            ' layout.
            If PNL.Controls(0).GetType.Name.ToLower = "checkbox" Then lineHeight = 21
            ' mise à jour de la largeur et de la position lors d'un resize
            For I = 0 To PNL.Controls.Count - 1
                PNL.Controls(I).Width = PNL.Width
                PNL.Controls(I).Top = lineHeight * I
            Next
            VSB.Minimum = 0
            If (lineHeight * PNL.Controls.Count - Me.Height) > 5 Then ' important de garder un seuil
                VSB.Maximum = lineHeight * (PNL.Controls.Count)
            Else
                VSB.Maximum = 0
            End If
            If PNL.Controls.Count * lineHeight > Me.Height Then
                VSB.Visible = True
            Else
                VSB.Visible = False
            End If
            VSB.SmallChange = lineHeight
            PNL.Height = lineHeight * 1.5 * (PNL.Controls.Count + 2)
            VSB.LargeChange = 2 * lineHeight
        Else
            VSB.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Inverts box i; an i at or above the count is ignored, and every control in PNL must be a
    ''' CheckBox.
    ''' </summary>
    Sub checkUncheckItem(ByVal i As Integer)
        Dim c As CheckBox
        If i < PNL.Controls.Count Then
            c = CType(PNL.Controls(i), CheckBox)
            If c.Checked Then
                c.Checked = False
            Else
                c.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Digits typed with no gap over 100 ms are collected in sOP; when the suffix keys then arrive
    ''' in order, that number toggles the item, e.g. "3", "@", "€", "@" toggles item 3.
    ''' </summary>
    Private Sub CHK_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' sequence de pression sur touche dynamique (voir init du suffixe de save du scanner android
        If gKeyPressLastTime = 0 Then
            gKeyPressLastTime = Environment.TickCount
        Else
            If Environment.TickCount - gKeyPressLastTime > 100 Then
                gKeyPressSearchCurrent = -1 ' hors temps de pression après le premier caractère
                sOP = ""
            End If
        End If
        ' Keeps the next suffix index inside the array.
        If gKeyPressSearchCurrent + 1 > gKeyPressSearch.Length Then gKeyPressSearchCurrent = -1
        ' recherche caractère
        If e.KeyChar = gKeyPressSearch(gKeyPressSearchCurrent + 1) Then
            If Environment.TickCount - gKeyPressLastTime > 100 Then
                gKeyPressSearchCurrent = -1 ' hors temps de pression après le premier caractère
            Else
                gKeyPressSearchCurrent += 1 ' touche suivante
            End If
            If gKeyPressSearchCurrent = gKeyPressSearch.Length - 1 Then
                gKeyPressSearchCurrent = -1
                If IsNumeric(sOP) Then
                    'on recherche l'element sur lequel cliquer et tester donc code temps
                    checkUncheckItem(CInt(sOP))
                End If
            End If
        Else ' cas ou le code scanner est mal détecté
            ' A digit restarts suffix matching but keeps the collected number; any other key drops
            ' both.
            If IsNumeric(e.KeyChar) Then
                sOP &= e.KeyChar
                gKeyPressSearchCurrent = -1
            Else ' sinon code en erreur donc reset tout
                sOP = ""
                gKeyPressSearchCurrent = -1
            End If
        End If
        ' Keys are swallowed, so the focused box never sees them.
        e.Handled = True
        ' The timeout is measured between consecutive keys, not from the first.
        gKeyPressLastTime = Environment.TickCount
    End Sub

    ''' <summary>
    ''' Handlers live in Me.Events under the key "CheckedStateChanged", which all three accessors
    ''' must share.
    ''' </summary>
    Public Custom Event CheckStateChanged As System.EventHandler
        AddHandler(ByVal value As System.EventHandler)
            Me.Events.AddHandler("CheckedStateChanged", value)
        End AddHandler
        RemoveHandler(ByVal value As System.EventHandler)
            Me.Events.RemoveHandler("CheckedStateChanged", value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)
            CType(Me.Events("CheckedStateChanged"), System.EventHandler).Invoke(sender, e)
        End RaiseEvent
    End Event

    Protected Sub RaiseCheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim handler As System.EventHandler = CType(Me.Events("CheckedStateChanged"), System.EventHandler)
        If handler IsNot Nothing Then
            ' Sender is the list, not the box, so handlers must search PNL to find the changed
            ' item.
            handler.Invoke(Me, e)
        End If
    End Sub


End Class
