<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtrlCheckBoxList
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PNL = New System.Windows.Forms.Panel()
        Me.VSB = New System.Windows.Forms.VScrollBar()
        Me.SuspendLayout()
        '
        'PNL
        '
        Me.PNL.BackColor = System.Drawing.Color.Transparent
        Me.PNL.Location = New System.Drawing.Point(0, 0)
        Me.PNL.Name = "PNL"
        Me.PNL.Size = New System.Drawing.Size(211, 220)
        '
        'VSB
        '
        Me.VSB.Location = New System.Drawing.Point(214, 0)
        Me.VSB.Name = "VSB"
        Me.VSB.Size = New System.Drawing.Size(24, 220)
        Me.VSB.TabIndex = 1
        '
        'CtrlCheckBoxList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.VSB)
        Me.Controls.Add(Me.PNL)
        Me.Name = "CtrlCheckBoxList"
        Me.Size = New System.Drawing.Size(236, 218)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents PNL As System.Windows.Forms.Panel
    Public WithEvents VSB As System.Windows.Forms.VScrollBar

End Class
