<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMaintenance
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PCB_Fermer = New System.Windows.Forms.Button()
        Me.PNL_Retour = New System.Windows.Forms.Panel()
        Me.PCB_DelRetour = New System.Windows.Forms.Button()
        Me.LBX_Retour = New System.Windows.Forms.ListBox()
        Me.LBL_Retour = New System.Windows.Forms.Label()
        Me.PNL_EnCours = New System.Windows.Forms.Panel()
        Me.PCB_DelEnCours = New System.Windows.Forms.Button()
        Me.LBX_EnCours = New System.Windows.Forms.ListBox()
        Me.LBL_EnCours = New System.Windows.Forms.Label()
        Me.PNL_Retour.SuspendLayout()
        Me.PNL_EnCours.SuspendLayout()
        Me.SuspendLayout()
        '
        'PCB_Fermer
        '
        Me.PCB_Fermer.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PCB_Fermer.Location = New System.Drawing.Point(201, 188)
        Me.PCB_Fermer.Name = "PCB_Fermer"
        Me.PCB_Fermer.Size = New System.Drawing.Size(75, 23)
        Me.PCB_Fermer.TabIndex = 5
        Me.PCB_Fermer.Text = "Fermer"
        Me.PCB_Fermer.UseVisualStyleBackColor = True
        '
        'PNL_Retour
        '
        Me.PNL_Retour.Controls.Add(Me.PCB_DelRetour)
        Me.PNL_Retour.Controls.Add(Me.LBX_Retour)
        Me.PNL_Retour.Controls.Add(Me.LBL_Retour)
        Me.PNL_Retour.Location = New System.Drawing.Point(239, 3)
        Me.PNL_Retour.Name = "PNL_Retour"
        Me.PNL_Retour.Size = New System.Drawing.Size(236, 182)
        Me.PNL_Retour.TabIndex = 4
        '
        'PCB_DelRetour
        '
        Me.PCB_DelRetour.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PCB_DelRetour.Location = New System.Drawing.Point(61, 156)
        Me.PCB_DelRetour.Name = "PCB_DelRetour"
        Me.PCB_DelRetour.Size = New System.Drawing.Size(120, 22)
        Me.PCB_DelRetour.TabIndex = 2
        Me.PCB_DelRetour.Text = "Supprimer"
        Me.PCB_DelRetour.UseVisualStyleBackColor = True
        Me.PCB_DelRetour.Visible = False
        '
        'LBX_Retour
        '
        Me.LBX_Retour.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LBX_Retour.FormattingEnabled = True
        Me.LBX_Retour.HorizontalScrollbar = True
        Me.LBX_Retour.ItemHeight = 16
        Me.LBX_Retour.Location = New System.Drawing.Point(4, 21)
        Me.LBX_Retour.Name = "LBX_Retour"
        Me.LBX_Retour.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.LBX_Retour.Size = New System.Drawing.Size(227, 132)
        Me.LBX_Retour.TabIndex = 1
        '
        'LBL_Retour
        '
        Me.LBL_Retour.AutoSize = True
        Me.LBL_Retour.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LBL_Retour.Location = New System.Drawing.Point(4, 4)
        Me.LBL_Retour.Name = "LBL_Retour"
        Me.LBL_Retour.Size = New System.Drawing.Size(115, 16)
        Me.LBL_Retour.TabIndex = 0
        Me.LBL_Retour.Text = "Bases de retour :"
        '
        'PNL_EnCours
        '
        Me.PNL_EnCours.Controls.Add(Me.PCB_DelEnCours)
        Me.PNL_EnCours.Controls.Add(Me.LBX_EnCours)
        Me.PNL_EnCours.Controls.Add(Me.LBL_EnCours)
        Me.PNL_EnCours.Location = New System.Drawing.Point(4, 3)
        Me.PNL_EnCours.Name = "PNL_EnCours"
        Me.PNL_EnCours.Size = New System.Drawing.Size(233, 182)
        Me.PNL_EnCours.TabIndex = 3
        '
        'PCB_DelEnCours
        '
        Me.PCB_DelEnCours.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PCB_DelEnCours.Location = New System.Drawing.Point(54, 156)
        Me.PCB_DelEnCours.Name = "PCB_DelEnCours"
        Me.PCB_DelEnCours.Size = New System.Drawing.Size(120, 22)
        Me.PCB_DelEnCours.TabIndex = 2
        Me.PCB_DelEnCours.Text = "Supprimer"
        Me.PCB_DelEnCours.UseVisualStyleBackColor = True
        Me.PCB_DelEnCours.Visible = False
        '
        'LBX_EnCours
        '
        Me.LBX_EnCours.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LBX_EnCours.FormattingEnabled = True
        Me.LBX_EnCours.HorizontalScrollbar = True
        Me.LBX_EnCours.ItemHeight = 16
        Me.LBX_EnCours.Location = New System.Drawing.Point(3, 21)
        Me.LBX_EnCours.Name = "LBX_EnCours"
        Me.LBX_EnCours.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.LBX_EnCours.Size = New System.Drawing.Size(225, 132)
        Me.LBX_EnCours.TabIndex = 1
        '
        'LBL_EnCours
        '
        Me.LBL_EnCours.AutoSize = True
        Me.LBL_EnCours.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LBL_EnCours.Location = New System.Drawing.Point(4, 4)
        Me.LBL_EnCours.Name = "LBL_EnCours"
        Me.LBL_EnCours.Size = New System.Drawing.Size(111, 16)
        Me.LBL_EnCours.TabIndex = 0
        Me.LBL_EnCours.Text = "Bases en cours :"
        '
        'FrmMaintenance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(478, 214)
        Me.Controls.Add(Me.PCB_Fermer)
        Me.Controls.Add(Me.PNL_Retour)
        Me.Controls.Add(Me.PNL_EnCours)
        Me.Name = "FrmMaintenance"
        Me.Text = "Android Maintenance"
        Me.PNL_Retour.ResumeLayout(False)
        Me.PNL_Retour.PerformLayout()
        Me.PNL_EnCours.ResumeLayout(False)
        Me.PNL_EnCours.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PCB_Fermer As System.Windows.Forms.Button
    Friend WithEvents PNL_Retour As System.Windows.Forms.Panel
    Friend WithEvents PCB_DelRetour As System.Windows.Forms.Button
    Friend WithEvents LBX_Retour As System.Windows.Forms.ListBox
    Friend WithEvents LBL_Retour As System.Windows.Forms.Label
    Friend WithEvents PNL_EnCours As System.Windows.Forms.Panel
    Friend WithEvents PCB_DelEnCours As System.Windows.Forms.Button
    Friend WithEvents LBX_EnCours As System.Windows.Forms.ListBox
    Friend WithEvents LBL_EnCours As System.Windows.Forms.Label
End Class
