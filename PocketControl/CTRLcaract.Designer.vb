<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CTRLcaract
    Inherits System.Windows.Forms.UserControl

    'Contrôle remplaçant Dispose la liste de composants.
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
        Me.Nom = New System.Windows.Forms.Label
        Me.CBX = New System.Windows.Forms.ComboBox
        Me.NUD = New System.Windows.Forms.NumericUpDown
        Me.TKB = New System.Windows.Forms.TrackBar
        Me.DTP = New System.Windows.Forms.DateTimePicker
        Me.TXT = New System.Windows.Forms.TextBox
        Me.TKBValeur = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Nom
        '
        Me.Nom.Location = New System.Drawing.Point(1, 1)
        Me.Nom.Name = "Nom"
        Me.Nom.Size = New System.Drawing.Size(117, 22)
        Me.Nom.Text = "Nom"
        '
        'CBX
        '
        Me.CBX.Location = New System.Drawing.Point(118, 0)
        Me.CBX.Name = "CBX"
        Me.CBX.Size = New System.Drawing.Size(91, 23)
        Me.CBX.TabIndex = 1
        Me.CBX.Visible = False
        '
        'NUD
        '
        Me.NUD.Location = New System.Drawing.Point(118, 24)
        Me.NUD.Maximum = New Decimal(New Integer() {30000, 0, 0, 0})
        Me.NUD.Name = "NUD"
        Me.NUD.Size = New System.Drawing.Size(91, 24)
        Me.NUD.TabIndex = 2
        Me.NUD.Visible = False
        '
        'TKB
        '
        Me.TKB.Location = New System.Drawing.Point(147, 55)
        Me.TKB.Name = "TKB"
        Me.TKB.Size = New System.Drawing.Size(62, 18)
        Me.TKB.TabIndex = 3
        Me.TKB.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.TKB.Visible = False
        '
        'DTP
        '
        Me.DTP.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DTP.Location = New System.Drawing.Point(118, 77)
        Me.DTP.Name = "DTP"
        Me.DTP.Size = New System.Drawing.Size(91, 24)
        Me.DTP.TabIndex = 4
        Me.DTP.Visible = False
        '
        'TXT
        '
        Me.TXT.Location = New System.Drawing.Point(118, 102)
        Me.TXT.Name = "TXT"
        Me.TXT.Size = New System.Drawing.Size(91, 23)
        Me.TXT.TabIndex = 5
        Me.TXT.Visible = False
        '
        'TKBValeur
        '
        Me.TKBValeur.BackColor = System.Drawing.SystemColors.ControlLight
        Me.TKBValeur.Location = New System.Drawing.Point(118, 54)
        Me.TKBValeur.Name = "TKBValeur"
        Me.TKBValeur.Size = New System.Drawing.Size(36, 17)
        Me.TKBValeur.Text = "0000"
        Me.TKBValeur.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'CTRLcaract
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Controls.Add(Me.TKBValeur)
        Me.Controls.Add(Me.TXT)
        Me.Controls.Add(Me.DTP)
        Me.Controls.Add(Me.TKB)
        Me.Controls.Add(Me.NUD)
        Me.Controls.Add(Me.CBX)
        Me.Controls.Add(Me.Nom)
        Me.Name = "CTRLcaract"
        Me.Size = New System.Drawing.Size(214, 128)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Nom As System.Windows.Forms.Label
    Public WithEvents CBX As System.Windows.Forms.ComboBox
    Public WithEvents NUD As System.Windows.Forms.NumericUpDown
    Public WithEvents TKB As System.Windows.Forms.TrackBar
    Public WithEvents DTP As System.Windows.Forms.DateTimePicker
    Public WithEvents TXT As System.Windows.Forms.TextBox
    Public WithEvents TKBValeur As System.Windows.Forms.Label

End Class
