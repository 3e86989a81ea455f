<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class ScreenCaptureOverlay
    Inherits System.Windows.Forms.Form

    Friend WithEvents PaintTimer As System.Windows.Forms.Timer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents FollowTimer As System.Windows.Forms.Timer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal e As Boolean)
        Try
            ' Code ajouté par le Concepteur Windows Form. Ne pas modifier cette procédure à l'aide de l'éditeur de code.
            If e AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(e)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PaintTimer = New System.Windows.Forms.Timer(Me.components)
        Me.FollowTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'PaintTimer
        '
        Me.PaintTimer.Interval = 1
        '
        'FollowTimer
        '
        Me.FollowTimer.Interval = 1
        '
        'mirror_forme
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(1, 1)
        Me.Cursor = System.Windows.Forms.Cursors.Cross
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "mirror_forme"
        Me.ShowInTaskbar = False
        Me.Text = "zoneselection"
        Me.TransparencyKey = System.Drawing.Color.DarkGray
        Me.ResumeLayout(False)

    End Sub
End Class
