<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPatience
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
        Me.PGB_Synchro = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'PGB_Synchro
        '
        Me.PGB_Synchro.Location = New System.Drawing.Point(46, 12)
        Me.PGB_Synchro.Name = "PGB_Synchro"
        Me.PGB_Synchro.Size = New System.Drawing.Size(390, 23)
        Me.PGB_Synchro.TabIndex = 0
        '
        'FrmPatience
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 51)
        Me.ControlBox = False
        Me.Controls.Add(Me.PGB_Synchro)
        Me.Name = "FrmPatience"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Synchronisation"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PGB_Synchro As System.Windows.Forms.ProgressBar
End Class
