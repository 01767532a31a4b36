<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPocketTrans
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
        Me.TXT_Source = New System.Windows.Forms.TextBox()
        Me.TXT_Destination = New System.Windows.Forms.TextBox()
        Me.PCB_Transformer = New System.Windows.Forms.Button()
        Me.TXT_SQL = New System.Windows.Forms.TextBox()
        Me.PCB_ExecuterSQL = New System.Windows.Forms.Button()
        Me.TXT_Dossier = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'TXT_Source
        '
        Me.TXT_Source.Location = New System.Drawing.Point(96, 45)
        Me.TXT_Source.Name = "TXT_Source"
        Me.TXT_Source.Size = New System.Drawing.Size(329, 20)
        Me.TXT_Source.TabIndex = 0
        Me.TXT_Source.Text = "C:\NORVATO.NET\Windows\transMDBtoDB\sqlite.db"
        '
        'TXT_Destination
        '
        Me.TXT_Destination.Location = New System.Drawing.Point(96, 82)
        Me.TXT_Destination.Name = "TXT_Destination"
        Me.TXT_Destination.Size = New System.Drawing.Size(329, 20)
        Me.TXT_Destination.TabIndex = 1
        Me.TXT_Destination.Text = "C:\NORVATO.NET\Windows\transMDBtoDB\access.mdb"
        '
        'PCB_Transformer
        '
        Me.PCB_Transformer.Location = New System.Drawing.Point(455, 61)
        Me.PCB_Transformer.Name = "PCB_Transformer"
        Me.PCB_Transformer.Size = New System.Drawing.Size(75, 23)
        Me.PCB_Transformer.TabIndex = 2
        Me.PCB_Transformer.Text = "Button1"
        Me.PCB_Transformer.UseVisualStyleBackColor = True
        '
        'TXT_SQL
        '
        Me.TXT_SQL.Location = New System.Drawing.Point(21, 133)
        Me.TXT_SQL.Multiline = True
        Me.TXT_SQL.Name = "TXT_SQL"
        Me.TXT_SQL.Size = New System.Drawing.Size(404, 59)
        Me.TXT_SQL.TabIndex = 3
        Me.TXT_SQL.Visible = False
        '
        'PCB_ExecuterSQL
        '
        Me.PCB_ExecuterSQL.Location = New System.Drawing.Point(15, 22)
        Me.PCB_ExecuterSQL.Name = "PCB_ExecuterSQL"
        Me.PCB_ExecuterSQL.Size = New System.Drawing.Size(75, 23)
        Me.PCB_ExecuterSQL.TabIndex = 4
        Me.PCB_ExecuterSQL.Text = "Button2"
        Me.PCB_ExecuterSQL.UseVisualStyleBackColor = True
        Me.PCB_ExecuterSQL.Visible = False
        '
        'TXT_Dossier
        '
        Me.TXT_Dossier.Location = New System.Drawing.Point(96, 124)
        Me.TXT_Dossier.Name = "TXT_Dossier"
        Me.TXT_Dossier.Size = New System.Drawing.Size(329, 20)
        Me.TXT_Dossier.TabIndex = 5
        Me.TXT_Dossier.Text = "C:\NORVATO.NET\Windows\transMDBtoDB\"
        Me.TXT_Dossier.Visible = False
        '
        'FrmPocketTrans
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(537, 155)
        Me.Controls.Add(Me.TXT_Dossier)
        Me.Controls.Add(Me.PCB_ExecuterSQL)
        Me.Controls.Add(Me.TXT_SQL)
        Me.Controls.Add(Me.PCB_Transformer)
        Me.Controls.Add(Me.TXT_Destination)
        Me.Controls.Add(Me.TXT_Source)
        Me.Name = "FrmPocketTrans"
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TXT_Source As System.Windows.Forms.TextBox
    Friend WithEvents TXT_Destination As System.Windows.Forms.TextBox
    Friend WithEvents PCB_Transformer As System.Windows.Forms.Button
    Friend WithEvents TXT_SQL As System.Windows.Forms.TextBox
    Friend WithEvents PCB_ExecuterSQL As System.Windows.Forms.Button
    Friend WithEvents TXT_Dossier As System.Windows.Forms.TextBox
End Class
