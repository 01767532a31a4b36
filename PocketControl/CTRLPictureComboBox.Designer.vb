<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CTRLPictureComboBox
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
        Me.LVW_Element = New System.Windows.Forms.ListView
        Me.Element = New System.Windows.Forms.ColumnHeader
        Me.PIC_Selected = New System.Windows.Forms.PictureBox
        Me.Pic_Fleche = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'LVW_Element
        '
        Me.LVW_Element.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.LVW_Element.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LVW_Element.Columns.Add(Me.Element)
        Me.LVW_Element.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular)
        Me.LVW_Element.FullRowSelect = True
        Me.LVW_Element.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.LVW_Element.Location = New System.Drawing.Point(0, 38)
        Me.LVW_Element.Name = "LVW_Element"
        Me.LVW_Element.Size = New System.Drawing.Size(209, 250)
        Me.LVW_Element.TabIndex = 0
        Me.LVW_Element.View = System.Windows.Forms.View.SmallIcon
        Me.LVW_Element.Visible = False
        '
        'Element
        '
        Me.Element.Text = "Element"
        Me.Element.Width = 150
        '
        'PIC_Selected
        '
        Me.PIC_Selected.Location = New System.Drawing.Point(0, 0)
        Me.PIC_Selected.Name = "PIC_Selected"
        Me.PIC_Selected.Size = New System.Drawing.Size(38, 38)
        Me.PIC_Selected.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'Pic_Fleche
        '
        Me.Pic_Fleche.Location = New System.Drawing.Point(30, 32)
        Me.Pic_Fleche.Name = "Pic_Fleche"
        Me.Pic_Fleche.Size = New System.Drawing.Size(6, 4)
        '
        'CTRLPictureComboBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.Pic_Fleche)
        Me.Controls.Add(Me.PIC_Selected)
        Me.Controls.Add(Me.LVW_Element)
        Me.Name = "CTRLPictureComboBox"
        Me.Size = New System.Drawing.Size(235, 288)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Element As System.Windows.Forms.ColumnHeader
    Protected WithEvents LVW_Element As System.Windows.Forms.ListView
    Public WithEvents PIC_Selected As System.Windows.Forms.PictureBox
    Friend WithEvents Pic_Fleche As System.Windows.Forms.PictureBox

End Class
