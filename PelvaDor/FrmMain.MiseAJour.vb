Imports VBNorvato
Imports System.Data.SQLite

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Controles et variables"

    Public WithEvents myRFID As RFIDControl.CtrlBelrorelRFID
    Public WithEvents APropos As System.Windows.Forms.MenuItem
    Public WithEvents MNU_Mode As System.Windows.Forms.MenuItem
    Public WithEvents PCB_Signature As System.Windows.Forms.Button

    Private reloadFilter As Boolean
    Private lastEchangeFamille As String
    'dernier code recherché, repris par Recherche quand la zone de saisie est vide
    Private lastTextToSearch As String
    Public debugMsg As String

#End Region

#Region "Recherche et mise à jour de l'élément"

    ''' <summary>
    ''' Recherche le code saisi ou lu dans TXT_Search et affiche l'élément trouvé ; avec valider,
    ''' l'élément est marqué vu (VALID='Y', DATE). silencieux supprime les messages. Retourne True
    ''' si l'élément est trouvé.
    ''' </summary>
    Public Function TXTSearch(ByVal valider As Boolean, ByVal silencieux As Boolean) As Boolean
        Dim code As String = Methodes.StrOnlyAutorisedChar(Me.TXT_Search.Text).Trim
        If code = "" Then code = lastTextToSearch
        If code = "" Or element Is Nothing Then Return False
        lastTextToSearch = code

        Dim trouve As Integer = RechercheElement(code)
        Select Case trouve
            Case Is > 0
                index = trouve
                rafraichir(0)
                If valider AndAlso element(GetIndexOfChamps("VALID")) <> "Y" Then
                    Dim tmp() As String = CType(element.Clone, String())
                    tmp(GetIndexOfChamps("VALID")) = "Y"
                    tmp(GetIndexOfChamps("DATE")) = Now.ToString
                    If MiseAJour(tmp) Then
                        If Not pSound Is Nothing Then pSound.Play()
                        rafraichir(0)
                    ElseIf Not silencieux Then
                        MsgBox("Impossible de mettre à jour l'élément")
                    End If
                End If
                Me.TXT_Search.Text = ""
                Return True
            Case -2
                If Not silencieux Then MsgBox("L'élément " & code & " est en dehors du filtre.")
            Case -3
                If Not silencieux Then MsgBox("L'élément " & code & " n'est pas le prochain élément à traiter.")
            Case Else
                If Not silencieux Then MsgBox("Elément " & code & " introuvable.")
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Enregistre dans ELEMENTS, pour le NUM de l'élément, les valeurs données dans l'ordre de
    ''' DBChamps (une valeur vide est enregistrée NULL).
    ''' </summary>
    Public Function MiseAJour(ByVal valeurs() As String) As Boolean
        Dim i As Integer
        Dim sets As String = ""
        Dim db As New SQLiteDBTools(gPPCTelvitia.dbName)
        If Not db.OpenConnexion() Then Return False
        Try
            For i = 0 To DBChamps.Length - 1
                If DBChamps(i) <> "NUM" Then sets &= ",[" & DBChamps(i) & "]=$P" & i
            Next
            Dim cmd As SQLiteCommand = db.GetCommandSQL("UPDATE [ELEMENTS] SET " & sets.Substring(1) & " WHERE [NUM]=$NUM")
            For i = 0 To DBChamps.Length - 1
                If DBChamps(i) <> "NUM" Then
                    If valeurs(i) Is Nothing OrElse valeurs(i) = "" Then
                        cmd.Parameters.AddWithValue("$P" & i, DBNull.Value)
                    ElseIf DBTypes(i) = "DATE" Then
                        cmd.Parameters.AddWithValue("$P" & i, CDate(valeurs(i)))
                    Else
                        cmd.Parameters.AddWithValue("$P" & i, valeurs(i))
                    End If
                End If
            Next
            cmd.Parameters.AddWithValue("$NUM", CInt(valeurs(GetIndexOfChamps("NUM"))))
            Return cmd.ExecuteNonQuery() > 0
        Catch ex As Exception
            debugMsg = ex.Message
            Return False
        Finally
            db.CloseConnexion()
        End Try
    End Function

    ''' <summary>
    ''' Change un champ de l'élément courant, l'enregistre et rafraichit l'affichage.
    ''' </summary>
    Public Sub MAJ_Element(ByVal champs As String, ByVal valeur As String)
        Dim tmp() As String = CType(element.Clone, String())
        tmp(GetIndexOfChamps(champs)) = valeur
        If Not MiseAJour(tmp) Then
            MsgBox("Impossible de mettre à jour l'élément")
        Else
            rafraichir(0)
        End If
    End Sub

    ''' <summary>
    ''' Enregistre le texte des anomalies ; levee ajoute X (anomalie levée) à TOUREFF, sinon l'en
    ''' retire.
    ''' </summary>
    Public Sub MAJ_Anomalie(ByVal champs As String, ByVal texte As String, ByVal levee As Boolean)
        Dim tmp() As String = CType(element.Clone, String())
        Dim iTour As Integer = GetIndexOfChamps("TOUREFF")
        tmp(GetIndexOfChamps(champs)) = texte
        If levee Then
            If tmp(iTour).IndexOf("X") <= -1 Then tmp(iTour) = tmp(iTour) & "X"
        Else
            tmp(iTour) = tmp(iTour).Replace("X", "")
        End If
        If Not MiseAJour(tmp) Then
            MsgBox("Impossible de mettre à jour l'élément")
        Else
            rafraichir(0)
        End If
    End Sub

    ''' <summary>
    ''' Remplit la liste avec les anomalies (OBSA) ou observations (OBSN) prévues dans la base système
    ''' pour la famille et le type de l'élément.
    ''' </summary>
    Public Sub OBSERVATION_ANOMALIE(ByVal champs As String, ByVal liste As ListBox)
        Dim table As String = "OBSERVATIONS", colonne As String = "observation"
        If champs = "OBSA" Then table = "ANOMALIES" : colonne = "anomalie"
        liste.Items.Clear()
        Try
            liste.Items.AddRange(ListeValeurs(gPPCTelvitia.sysDBName, "SELECT [" & colonne & "] FROM [" & table & "] WHERE [FAM]=$FAM AND ([TYPE] IS NULL OR [TYPE]='' OR [TYPE]=$TYPE)", _
                "$FAM", element(GetIndexOfChamps("FAM")), "$TYPE", element(GetIndexOfChamps("TYPE"))))
        Catch ex As Exception
            debugMsg = ex.Message
        End Try
    End Sub

#End Region

#Region "Boutons"

    Private Sub PCB_Debut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Debut.Click
        rafraichir(-2)
    End Sub

    Private Sub PCB_Precedent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Precedent.Click
        rafraichir(-1)
    End Sub

    Private Sub PCB_Suivant_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Suivant.Click
        rafraichir(1)
    End Sub

    Private Sub PCB_Fin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Fin.Click
        rafraichir(2)
    End Sub

    ''' <summary>
    ''' Maintenance faite sur l'élément : M dans TOUREFF.
    ''' </summary>
    Private Sub PCB_Maintenance_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Maintenance.Click
        If element(GetIndexOfChamps("TOUREFF")).IndexOf("M") <= -1 Then MAJ_Element("TOUREFF", element(GetIndexOfChamps("TOUREFF")) & "M")
    End Sub

    ''' <summary>
    ''' Elément à supprimer : S dans TOUREFF tant que la case est cochée.
    ''' </summary>
    Private Sub CHK_Supprimer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Supprimer.Click
        Dim tour As String = element(GetIndexOfChamps("TOUREFF")).Replace("S", "")
        If CHK_Supprimer.Checked Then tour &= "S"
        MAJ_Element("TOUREFF", tour)
    End Sub

#End Region

#Region "RFID"

    ''' <summary>
    ''' Puce lue par le lecteur RFID (numéro de série et code écrit dans la puce), quand l'écran
    ''' principal est devant : en mode affectation, la puce est proposée pour l'élément courant
    ''' (RFIDAffectation par timerSCan) ; pendant un échange (DOECHANGE) le code lu devient le
    ''' remplaçant (NCODE) ; sinon l'élément du code lu est recherché (SEARCHCODE par TxtAction).
    ''' Une lecture sans puce (numéro nul) est ignorée.
    ''' </summary>
    Private Sub myRFID_onBelrorelTransponderRead(ByVal Serial() As Byte, ByVal dataRead() As Byte) Handles myRFID.onBelrorelTransponderRead
        If Array.TrueForAll(Serial, Function(b As Byte) b = 0) Then Exit Sub
        If Not Application.OpenForms(Application.OpenForms.Count - 1) Is Me Then Exit Sub
        gLastNSerialRFID = myRFID.BytesToHexa(Serial)
        Dim code As String = myRFID.ConvertDataToAscii(dataRead).Trim
        If ModeAffectation Then
            timerAction = "affectation"
            timerOnScanRepeat = 0
            timerSCan.Enabled = True
        ElseIf timerAction = "DOECHANGE" Then
            timerAction = ""
            MAJ_Element("NCODE", code)
        Else
            TxtAction.Tag = code
            TxtAction.Text = "SEARCHCODE-" & gLastNSerialRFID & "-"
        End If
    End Sub

#End Region

End Class
