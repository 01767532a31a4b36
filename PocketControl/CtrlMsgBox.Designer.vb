<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtrlMsgBox
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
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
        Me.PNL_Cadre = New System.Windows.Forms.Panel()
        Me.PNL_Titre = New System.Windows.Forms.Panel()
        Me.LBL_Titre = New System.Windows.Forms.Label()
        Me.LBL_Msg = New System.Windows.Forms.Label()
        Me.TXT_Msg = New System.Windows.Forms.TextBox()
        Me.PCB_OK = New System.Windows.Forms.Button()
        Me.PCB_Cancel = New System.Windows.Forms.Button()
        Me.PNL_Cadre.SuspendLayout()
        Me.PNL_Titre.SuspendLayout()
        Me.SuspendLayout()
        '
        'PNL_Cadre
        '
        Me.PNL_Cadre.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PNL_Cadre.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.PNL_Cadre.Controls.Add(Me.PCB_Cancel)
        Me.PNL_Cadre.Controls.Add(Me.PCB_OK)
        Me.PNL_Cadre.Controls.Add(Me.TXT_Msg)
        Me.PNL_Cadre.Controls.Add(Me.LBL_Msg)
        Me.PNL_Cadre.Controls.Add(Me.PNL_Titre)
        Me.PNL_Cadre.Location = New System.Drawing.Point(15, 65)
        Me.PNL_Cadre.Name = "PNL_Cadre"
        Me.PNL_Cadre.Size = New System.Drawing.Size(236, 287)
        '
        'PNL_Titre
        '
        Me.PNL_Titre.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PNL_Titre.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.PNL_Titre.Controls.Add(Me.LBL_Titre)
        Me.PNL_Titre.Location = New System.Drawing.Point(0, 1)
        Me.PNL_Titre.Name = "PNL_Titre"
        Me.PNL_Titre.Size = New System.Drawing.Size(235, 26)
        '
        'LBL_Titre
        '
        Me.LBL_Titre.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LBL_Titre.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LBL_Titre.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.LBL_Titre.Location = New System.Drawing.Point(7, 4)
        Me.LBL_Titre.Name = "LBL_Titre"
        Me.LBL_Titre.Size = New System.Drawing.Size(219, 20)
        Me.LBL_Titre.Text = "Label1"
        '
        'LBL_Msg
        '
        Me.LBL_Msg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LBL_Msg.Location = New System.Drawing.Point(8, 32)
        Me.LBL_Msg.Name = "LBL_Msg"
        Me.LBL_Msg.Size = New System.Drawing.Size(218, 158)
        Me.LBL_Msg.Text = "Label1"
        '
        'TXT_Msg
        '
        Me.TXT_Msg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_Msg.Location = New System.Drawing.Point(8, 194)
        Me.TXT_Msg.Name = "TXT_Msg"
        Me.TXT_Msg.Size = New System.Drawing.Size(218, 23)
        Me.TXT_Msg.TabIndex = 2
        '
        'PCB_OK
        '
        Me.PCB_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PCB_OK.Location = New System.Drawing.Point(118, 223)
        Me.PCB_OK.Name = "PCB_OK"
        Me.PCB_OK.Size = New System.Drawing.Size(108, 51)
        Me.PCB_OK.TabIndex = 3
        Me.PCB_OK.Text = "Valider"
        '
        'PCB_Cancel
        '
        Me.PCB_Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PCB_Cancel.Location = New System.Drawing.Point(8, 223)
        Me.PCB_Cancel.Name = "PCB_Cancel"
        Me.PCB_Cancel.Size = New System.Drawing.Size(101, 51)
        Me.PCB_Cancel.TabIndex = 4
        Me.PCB_Cancel.Text = "Annuler"
        '
        'CtrlMsgBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.PNL_Cadre)
        Me.Name = "CtrlMsgBox"
        Me.Size = New System.Drawing.Size(267, 414)
        Me.PNL_Cadre.ResumeLayout(False)
        Me.PNL_Titre.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PNL_Cadre As System.Windows.Forms.Panel
    Friend WithEvents PNL_Titre As System.Windows.Forms.Panel
    Friend WithEvents LBL_Titre As System.Windows.Forms.Label
    Friend WithEvents PCB_Cancel As System.Windows.Forms.Button
    Friend WithEvents PCB_OK As System.Windows.Forms.Button
    Friend WithEvents TXT_Msg As System.Windows.Forms.TextBox
    Friend WithEvents LBL_Msg As System.Windows.Forms.Label

End Class
