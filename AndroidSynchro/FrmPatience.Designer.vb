<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPatience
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
        Me.PGB_Synchro = New System.Windows.Forms.ProgressBar()
        Me.LblMessage = New System.Windows.Forms.Label()
        Me.txtHisto = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'PGB_Synchro
        '
        Me.PGB_Synchro.Location = New System.Drawing.Point(7, 26)
        Me.PGB_Synchro.Name = "PGB_Synchro"
        Me.PGB_Synchro.Size = New System.Drawing.Size(440, 23)
        Me.PGB_Synchro.TabIndex = 1
        '
        'LblMessage
        '
        Me.LblMessage.AutoSize = True
        Me.LblMessage.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblMessage.Location = New System.Drawing.Point(5, 7)
        Me.LblMessage.Name = "LblMessage"
        Me.LblMessage.Size = New System.Drawing.Size(133, 13)
        Me.LblMessage.TabIndex = 2
        Me.LblMessage.Text = "Connexion au périphérique"
        '
        'txtHisto
        '
        Me.txtHisto.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHisto.Location = New System.Drawing.Point(7, 55)
        Me.txtHisto.Multiline = True
        Me.txtHisto.Name = "txtHisto"
        Me.txtHisto.ReadOnly = True
        Me.txtHisto.Size = New System.Drawing.Size(440, 273)
        Me.txtHisto.TabIndex = 3
        '
        'FrmPatience
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(454, 340)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtHisto)
        Me.Controls.Add(Me.LblMessage)
        Me.Controls.Add(Me.PGB_Synchro)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FrmPatience"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Synchronisation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PGB_Synchro As ProgressBar
    Friend WithEvents LblMessage As Label
    Friend WithEvents txtHisto As TextBox
End Class
