Imports VBNorvato

''' <summary>
''' Explorateur des bases de tournée : liste les bases de dirDB ; Ouvrir (OK) ouvre la base choisie,
''' Nouveau crée une base (NewDB), Quitter (No) quitte l'application.
''' </summary>
Public Class FrmDatabases
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set only after ChargementNewDatabase succeeds; both Ouvrir and Nouveau close with OK, so the
    ''' caller reads this flag to tell them apart.
    ''' </summary>
    Public NewDB As Boolean = False
    Public WithEvents LVW_DB As ListView
    Public WithEvents PCB_Ouvrir As Button
    Public WithEvents PCB_Nouveau As Button
    Public WithEvents PCB_Quitter As Button

    Public Sub New()
        Me.Text = "Bases de données"
        Me.ControlBox = False
        Me.ClientSize = New Size(240, 294)
        LVW_DB = New ListView
        LVW_DB.View = View.Details
        LVW_DB.FullRowSelect = True
        LVW_DB.MultiSelect = False
        LVW_DB.HideSelection = False
        LVW_DB.Columns.Add("Base", 220)
        LVW_DB.SetBounds(2, 2, 236, 246)
        PCB_Ouvrir = New Button : PCB_Ouvrir.Text = "Ouvrir" : PCB_Ouvrir.SetBounds(2, 254, 76, 36)
        PCB_Nouveau = New Button : PCB_Nouveau.Text = "Nouveau" : PCB_Nouveau.SetBounds(82, 254, 76, 36)
        PCB_Quitter = New Button : PCB_Quitter.Text = "Quitter" : PCB_Quitter.SetBounds(162, 254, 76, 36)
        Me.Controls.AddRange(New Control() {LVW_DB, PCB_Ouvrir, PCB_Nouveau, PCB_Quitter})
    End Sub

    Private Sub FrmDatabases_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The list is rebuilt each time the form loads, so bases added since the last showing
        ' appear.
        ChargementListe()
    End Sub

    ''' <summary>
    ''' Une ligne par base (filterDB, *.db par défaut) de dirDB, avec PATH et FILENAME en Tag.
    ''' </summary>
    Public Sub ChargementListe()
        Dim filtre As String = gPPCTelvitia.filterDB
        If filtre = "" Then filtre = "*.db"
        LVW_DB.Items.Clear()
        ' A missing dirDB leaves the list empty without an error, so Ouvrir then only shows
        ' "Choisir une base.".
        If Not IO.Directory.Exists(gPPCTelvitia.dirDB) Then Exit Sub
        Dim fichiers() As String = IO.Directory.GetFiles(gPPCTelvitia.dirDB, filtre)
        ' The array is sorted because Directory.GetFiles returns no guaranteed order; all paths
        ' share dirDB, so this orders the bases by file name.
        Array.Sort(fichiers)
        For Each f As String In fichiers
            Dim ei As New ExtraInfo
            ' PATH is dirDB concatenated with the name, so dirDB must end with a separator, e.g.
            ' "\Bases\" with "T1.db" gives "\Bases\T1.db".
            ei.Value("PATH") = gPPCTelvitia.dirDB & IO.Path.GetFileName(f)
            ei.Value("FILENAME") = IO.Path.GetFileName(f)
            Dim item As New ListViewItem(IO.Path.GetFileNameWithoutExtension(f))
            item.Tag = ei
            LVW_DB.Items.Add(item)
            ' The current base is preselected by exact string comparison with dbName, so a path
            ' written differently is not matched.
            If ei.Value("PATH") = gPPCTelvitia.dbName Then item.Selected = True
        Next
    End Sub

    ''' <summary>
    ''' Also handles ItemActivate, so activating a row opens it; with no selection the form stays
    ''' open.
    ''' </summary>
    Private Sub PCB_Ouvrir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Ouvrir.Click, LVW_DB.ItemActivate
        If LVW_DB.SelectedIndices.Count = 0 Then
            MsgBox("Choisir une base.")
        Else
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub PCB_Nouveau_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Nouveau.Click
        If Methodes.ChargementNewDatabase() Then
            NewDB = True
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub PCB_Quitter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PCB_Quitter.Click
        ' The form returns No rather than Cancel, so the caller can tell a request to quit the
        ' application apart from opening a base.
        Me.DialogResult = DialogResult.No
    End Sub

End Class
