<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPocketSynchro
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PCB_Import = New System.Windows.Forms.Button
        Me.LBX_Files = New System.Windows.Forms.ListBox
        Me.LBL_files = New System.Windows.Forms.Label
        Me.PCB_Export = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'PCB_Import
        '
        Me.PCB_Import.Location = New System.Drawing.Point(33, 214)
        Me.PCB_Import.Name = "PCB_Import"
        Me.PCB_Import.Size = New System.Drawing.Size(75, 23)
        Me.PCB_Import.TabIndex = 1
        Me.PCB_Import.Text = "Importer"
        Me.PCB_Import.UseVisualStyleBackColor = True
        '
        'LBX_Files
        '
        Me.LBX_Files.FormattingEnabled = True
        Me.LBX_Files.Location = New System.Drawing.Point(15, 23)
        Me.LBX_Files.Name = "LBX_Files"
        Me.LBX_Files.Size = New System.Drawing.Size(262, 173)
        Me.LBX_Files.TabIndex = 2
        '
        'LBL_files
        '
        Me.LBL_files.AutoSize = True
        Me.LBL_files.Location = New System.Drawing.Point(16, 7)
        Me.LBL_files.Name = "LBL_files"
        Me.LBL_files.Size = New System.Drawing.Size(106, 13)
        Me.LBL_files.TabIndex = 3
        Me.LBL_files.Text = "Fichier récupération :"
        '
        'PCB_Export
        '
        Me.PCB_Export.Location = New System.Drawing.Point(180, 215)
        Me.PCB_Export.Name = "PCB_Export"
        Me.PCB_Export.Size = New System.Drawing.Size(82, 22)
        Me.PCB_Export.TabIndex = 4
        Me.PCB_Export.Text = "Exporter"
        Me.PCB_Export.UseVisualStyleBackColor = True
        '
        'FrmPocketSynchro
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.PCB_Export)
        Me.Controls.Add(Me.LBL_files)
        Me.Controls.Add(Me.LBX_Files)
        Me.Controls.Add(Me.PCB_Import)
        Me.Name = "FrmPocketSynchro"
        Me.Text = "PocketPC Synchronisation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PCB_Import As System.Windows.Forms.Button
    Friend WithEvents LBX_Files As System.Windows.Forms.ListBox
    Friend WithEvents LBL_files As System.Windows.Forms.Label
    Friend WithEvents PCB_Export As System.Windows.Forms.Button
End Class
