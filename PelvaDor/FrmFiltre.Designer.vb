<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFiltre
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents LBL_Title As System.Windows.Forms.Label
    Friend WithEvents CBX_Famille As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_Type As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_Site As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_Batiment As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_Niveau As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_Zone As System.Windows.Forms.ComboBox
    Friend WithEvents CBX_Lieu As System.Windows.Forms.ComboBox
    Friend WithEvents LBL_Famille As System.Windows.Forms.Label
    Friend WithEvents LBL_TYPE As System.Windows.Forms.Label
    Friend WithEvents LBL_Batiment As System.Windows.Forms.Label
    Friend WithEvents LBL_Site As System.Windows.Forms.Label
    Friend WithEvents LBL_Niveau As System.Windows.Forms.Label
    Friend WithEvents LBL_Zone As System.Windows.Forms.Label
    Friend WithEvents LBL_Lieu As System.Windows.Forms.Label
    Friend WithEvents MNU_Filtre As System.Windows.Forms.MainMenu
    Friend WithEvents PIC_SetLocal As System.Windows.Forms.PictureBox
    Friend WithEvents CHK_NonVu As System.Windows.Forms.CheckBox
    Friend WithEvents LBL_Element As System.Windows.Forms.Label
    Friend WithEvents CHK_vu As System.Windows.Forms.CheckBox
    Friend WithEvents PCB_OK As System.Windows.Forms.Button
    Friend WithEvents PCB_Cancel As System.Windows.Forms.Button
    Friend WithEvents PCB_Clean As System.Windows.Forms.Button

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LBL_Title = New System.Windows.Forms.Label
        Me.CBX_Famille = New System.Windows.Forms.ComboBox
        Me.CBX_Type = New System.Windows.Forms.ComboBox
        Me.CBX_Site = New System.Windows.Forms.ComboBox
        Me.CBX_Batiment = New System.Windows.Forms.ComboBox
        Me.CBX_Niveau = New System.Windows.Forms.ComboBox
        Me.CBX_Zone = New System.Windows.Forms.ComboBox
        Me.CBX_Lieu = New System.Windows.Forms.ComboBox
        Me.LBL_Famille = New System.Windows.Forms.Label
        Me.LBL_TYPE = New System.Windows.Forms.Label
        Me.LBL_Batiment = New System.Windows.Forms.Label
        Me.LBL_Site = New System.Windows.Forms.Label
        Me.LBL_Niveau = New System.Windows.Forms.Label
        Me.LBL_Zone = New System.Windows.Forms.Label
        Me.LBL_Lieu = New System.Windows.Forms.Label
        Me.MNU_Filtre = New System.Windows.Forms.MainMenu
        Me.PIC_SetLocal = New System.Windows.Forms.PictureBox
        Me.CHK_NonVu = New System.Windows.Forms.CheckBox
        Me.LBL_Element = New System.Windows.Forms.Label
        Me.CHK_vu = New System.Windows.Forms.CheckBox
        Me.PCB_OK = New System.Windows.Forms.Button
        Me.PCB_Cancel = New System.Windows.Forms.Button
        Me.PCB_Clean = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LBL_Title
        '
        Me.LBL_Title.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.LBL_Title.Location = New System.Drawing.Point(3, 3)
        Me.LBL_Title.Name = "LBL_Title"
        Me.LBL_Title.Size = New System.Drawing.Size(202, 16)
        Me.LBL_Title.Text = "Critères de filtrage de la base :"
        '
        'CBX_Famille
        '
        Me.CBX_Famille.Location = New System.Drawing.Point(71, 53)
        Me.CBX_Famille.Name = "CBX_Famille"
        Me.CBX_Famille.Size = New System.Drawing.Size(160, 23)
        Me.CBX_Famille.TabIndex = 16
        '
        'CBX_Type
        '
        Me.CBX_Type.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.CBX_Type.Location = New System.Drawing.Point(71, 76)
        Me.CBX_Type.Name = "CBX_Type"
        Me.CBX_Type.Size = New System.Drawing.Size(160, 23)
        Me.CBX_Type.TabIndex = 15
        '
        'CBX_Site
        '
        Me.CBX_Site.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.CBX_Site.Location = New System.Drawing.Point(71, 116)
        Me.CBX_Site.Name = "CBX_Site"
        Me.CBX_Site.Size = New System.Drawing.Size(123, 23)
        Me.CBX_Site.TabIndex = 13
        '
        'CBX_Batiment
        '
        Me.CBX_Batiment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.CBX_Batiment.Location = New System.Drawing.Point(71, 135)
        Me.CBX_Batiment.Name = "CBX_Batiment"
        Me.CBX_Batiment.Size = New System.Drawing.Size(160, 23)
        Me.CBX_Batiment.TabIndex = 12
        '
        'CBX_Niveau
        '
        Me.CBX_Niveau.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.CBX_Niveau.Location = New System.Drawing.Point(71, 154)
        Me.CBX_Niveau.Name = "CBX_Niveau"
        Me.CBX_Niveau.Size = New System.Drawing.Size(160, 23)
        Me.CBX_Niveau.TabIndex = 11
        '
        'CBX_Zone
        '
        Me.CBX_Zone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.CBX_Zone.Location = New System.Drawing.Point(71, 173)
        Me.CBX_Zone.Name = "CBX_Zone"
        Me.CBX_Zone.Size = New System.Drawing.Size(160, 23)
        Me.CBX_Zone.TabIndex = 10
        '
        'CBX_Lieu
        '
        Me.CBX_Lieu.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.CBX_Lieu.Location = New System.Drawing.Point(71, 192)
        Me.CBX_Lieu.Name = "CBX_Lieu"
        Me.CBX_Lieu.Size = New System.Drawing.Size(160, 23)
        Me.CBX_Lieu.TabIndex = 9
        '
        'LBL_Famille
        '
        Me.LBL_Famille.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LBL_Famille.Location = New System.Drawing.Point(13, 58)
        Me.LBL_Famille.Name = "LBL_Famille"
        Me.LBL_Famille.Size = New System.Drawing.Size(56, 11)
        Me.LBL_Famille.Text = "FAMILLE"
        '
        'LBL_TYPE
        '
        Me.LBL_TYPE.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LBL_TYPE.Location = New System.Drawing.Point(32, 81)
        Me.LBL_TYPE.Name = "LBL_TYPE"
        Me.LBL_TYPE.Size = New System.Drawing.Size(38, 12)
        Me.LBL_TYPE.Text = "TYPE"
        '
        'LBL_Batiment
        '
        Me.LBL_Batiment.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LBL_Batiment.Location = New System.Drawing.Point(3, 140)
        Me.LBL_Batiment.Name = "LBL_Batiment"
        Me.LBL_Batiment.Size = New System.Drawing.Size(63, 12)
        Me.LBL_Batiment.Text = "BATIMENT"
        '
        'LBL_Site
        '
        Me.LBL_Site.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LBL_Site.Location = New System.Drawing.Point(36, 121)
        Me.LBL_Site.Name = "LBL_Site"
        Me.LBL_Site.Size = New System.Drawing.Size(32, 12)
        Me.LBL_Site.Text = "SITE"
        '
        'LBL_Niveau
        '
        Me.LBL_Niveau.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LBL_Niveau.Location = New System.Drawing.Point(18, 158)
        Me.LBL_Niveau.Name = "LBL_Niveau"
        Me.LBL_Niveau.Size = New System.Drawing.Size(48, 12)
        Me.LBL_Niveau.Text = "NIVEAU"
        '
        'LBL_Zone
        '
        Me.LBL_Zone.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LBL_Zone.Location = New System.Drawing.Point(30, 176)
        Me.LBL_Zone.Name = "LBL_Zone"
        Me.LBL_Zone.Size = New System.Drawing.Size(38, 12)
        Me.LBL_Zone.Text = "ZONE"
        '
        'LBL_Lieu
        '
        Me.LBL_Lieu.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LBL_Lieu.Location = New System.Drawing.Point(35, 194)
        Me.LBL_Lieu.Name = "LBL_Lieu"
        Me.LBL_Lieu.Size = New System.Drawing.Size(32, 12)
        Me.LBL_Lieu.Text = "LIEU"
        '
        'PIC_SetLocal
        '
        Me.PIC_SetLocal.Location = New System.Drawing.Point(194, 101)
        Me.PIC_SetLocal.Name = "PIC_SetLocal"
        Me.PIC_SetLocal.Size = New System.Drawing.Size(37, 34)
        Me.PIC_SetLocal.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'CHK_NonVu
        '
        Me.CHK_NonVu.Location = New System.Drawing.Point(75, 23)
        Me.CHK_NonVu.Name = "CHK_NonVu"
        Me.CHK_NonVu.Size = New System.Drawing.Size(77, 30)
        Me.CHK_NonVu.TabIndex = 19
        Me.CHK_NonVu.Text = "Non vu"
        '
        'LBL_Element
        '
        Me.LBL_Element.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LBL_Element.Location = New System.Drawing.Point(9, 28)
        Me.LBL_Element.Name = "LBL_Element"
        Me.LBL_Element.Size = New System.Drawing.Size(64, 20)
        Me.LBL_Element.Text = "Elément :"
        '
        'CHK_vu
        '
        Me.CHK_vu.Location = New System.Drawing.Point(154, 26)
        Me.CHK_vu.Name = "CHK_vu"
        Me.CHK_vu.Size = New System.Drawing.Size(77, 27)
        Me.CHK_vu.TabIndex = 33
        Me.CHK_vu.Text = "Déjà vu"
        '
        'PCB_OK
        '
        Me.PCB_OK.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.PCB_OK.Location = New System.Drawing.Point(163, 222)
        Me.PCB_OK.Name = "PCB_OK"
        Me.PCB_OK.Size = New System.Drawing.Size(71, 30)
        Me.PCB_OK.TabIndex = 48
        Me.PCB_OK.Text = "Valider"
        '
        'PCB_Cancel
        '
        Me.PCB_Cancel.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.PCB_Cancel.Location = New System.Drawing.Point(3, 222)
        Me.PCB_Cancel.Name = "PCB_Cancel"
        Me.PCB_Cancel.Size = New System.Drawing.Size(78, 30)
        Me.PCB_Cancel.TabIndex = 47
        Me.PCB_Cancel.Text = "Annuler"
        '
        'PCB_Clean
        '
        Me.PCB_Clean.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.PCB_Clean.Location = New System.Drawing.Point(84, 222)
        Me.PCB_Clean.Name = "PCB_Clean"
        Me.PCB_Clean.Size = New System.Drawing.Size(76, 30)
        Me.PCB_Clean.TabIndex = 62
        Me.PCB_Clean.Text = "Effacer"
        '
        'FrmFiltre
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(638, 455)
        Me.ControlBox = False
        Me.Controls.Add(Me.PCB_Clean)
        Me.Controls.Add(Me.PCB_OK)
        Me.Controls.Add(Me.PCB_Cancel)
        Me.Controls.Add(Me.CHK_vu)
        Me.Controls.Add(Me.LBL_Element)
        Me.Controls.Add(Me.CHK_NonVu)
        Me.Controls.Add(Me.PIC_SetLocal)
        Me.Controls.Add(Me.LBL_Lieu)
        Me.Controls.Add(Me.LBL_Zone)
        Me.Controls.Add(Me.LBL_Niveau)
        Me.Controls.Add(Me.LBL_Site)
        Me.Controls.Add(Me.LBL_Batiment)
        Me.Controls.Add(Me.LBL_TYPE)
        Me.Controls.Add(Me.CBX_Lieu)
        Me.Controls.Add(Me.CBX_Zone)
        Me.Controls.Add(Me.CBX_Niveau)
        Me.Controls.Add(Me.CBX_Batiment)
        Me.Controls.Add(Me.CBX_Site)
        Me.Controls.Add(Me.CBX_Type)
        Me.Controls.Add(Me.CBX_Famille)
        Me.Controls.Add(Me.LBL_Title)
        Me.Controls.Add(Me.LBL_Famille)
        Me.Menu = Me.MNU_Filtre
        Me.Name = "FrmFiltre"
        Me.Text = "Filtre"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
End Class
