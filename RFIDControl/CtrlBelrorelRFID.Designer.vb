<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CtrlBelrorelRFID
    Inherits System.Windows.Forms.UserControl
#Region " Windows Form Designer generated code "

    'La méthode substituée de la classe de base, utilisée ici pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le programme de conception Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le programme de conception Windows Form
    'Elle peut être modifiée à l'aide du programme de conception Windows Form uniquement.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.timerReadContinue = New System.Windows.Forms.Timer
        Me.TimerResetScan = New System.Windows.Forms.Timer
        Me.TimerReconnect = New System.Windows.Forms.Timer
        Me.SuspendLayout()
        '
        'TimerResetScan
        '
        Me.TimerResetScan.Interval = 10400
        '
        'TimerReconnect
        '
        Me.TimerReconnect.Interval = 200
        '
        'CtrlBelrorelRFID
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Name = "CtrlBelrorelRFID"
        Me.Size = New System.Drawing.Size(32, 22)
        Me.ResumeLayout(False)

    End Sub

#End Region
    Public WithEvents timerReadContinue As System.Windows.Forms.Timer
    Public WithEvents TimerResetScan As System.Windows.Forms.Timer
    Friend WithEvents TimerReconnect As System.Windows.Forms.Timer
End Class
