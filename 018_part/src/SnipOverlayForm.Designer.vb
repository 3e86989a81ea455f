<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SnipOverlayForm
    Inherits Form

    Private components As ComponentModel.IContainer
    Friend WithEvents RedrawTimer As Timer  'timer for redrawing
    Friend WithEvents FollowTimer As Timer   'timer for positioning

    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal e As Boolean)
        Try
            If e AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(e)
        End Try
    End Sub

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container
        RedrawTimer = New Timer(components)
        FollowTimer = New Timer(components)
        SuspendLayout()
        'RedrawTimer
        RedrawTimer.Interval = 1
        'FollowTimer
        FollowTimer.Interval = 1
        'this
        AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.WhiteSmoke


        ClientSize = New Size(1, 1)
        Cursor = Cursors.Default
        FormBorderStyle = FormBorderStyle.None
        Name = "NoBorder"
        ShowInTaskbar = False
        Text = "NoBorder"
        TransparencyKey = Color.DarkGray

        ResumeLayout(False)
    End Sub

End Class
