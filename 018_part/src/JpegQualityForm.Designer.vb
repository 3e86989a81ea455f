<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public NotInheritable Class JpegQualityForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SettingsGroup = New System.Windows.Forms.GroupBox()
        Me.QualityLabel = New System.Windows.Forms.Label()
        Me.ValueLabel = New System.Windows.Forms.Label()
        Me.QualityTrack = New System.Windows.Forms.TrackBar()
        Me.SmallerSizeLabel = New System.Windows.Forms.Label()
        Me.HigherQualityLabel = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SettingsGroup.SuspendLayout()
        CType(Me.QualityTrack, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SettingsGroup
        '
        Me.SettingsGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SettingsGroup.Controls.Add(Me.HigherQualityLabel)
        Me.SettingsGroup.Controls.Add(Me.SmallerSizeLabel)
        Me.SettingsGroup.Controls.Add(Me.QualityTrack)
        Me.SettingsGroup.Controls.Add(Me.ValueLabel)
        Me.SettingsGroup.Controls.Add(Me.QualityLabel)
        Me.SettingsGroup.Location = New System.Drawing.Point(12, 12)
        Me.SettingsGroup.Name = "GroupBox1"
        Me.SettingsGroup.Size = New System.Drawing.Size(374, 98)
        Me.SettingsGroup.TabIndex = 0
        Me.SettingsGroup.TabStop = False
        Me.SettingsGroup.Text = "JPEG Quality"
        '
        'QualityLabel
        '
        Me.QualityLabel.AutoSize = True
        Me.QualityLabel.Location = New System.Drawing.Point(6, 16)
        Me.QualityLabel.Name = "Label3"
        Me.QualityLabel.Size = New System.Drawing.Size(59, 13)
        Me.QualityLabel.TabIndex = 0
        Me.QualityLabel.Text = "Lower Size"
        '
        'ValueLabel
        '
        Me.ValueLabel.AutoSize = True
        Me.ValueLabel.Location = New System.Drawing.Point(71, 16)
        Me.ValueLabel.Name = "Label2"
        Me.ValueLabel.Size = New System.Drawing.Size(27, 13)
        Me.ValueLabel.TabIndex = 1
        Me.ValueLabel.Text = "High"
        '
        'QualityTrack
        '
        Me.QualityTrack.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.QualityTrack.Location = New System.Drawing.Point(6, 32)
        Me.QualityTrack.Maximum = 100
        Me.QualityTrack.Name = "TrackBar1"
        Me.QualityTrack.Size = New System.Drawing.Size(362, 45)
        Me.QualityTrack.TabIndex = 2
        Me.QualityTrack.TickFrequency = 10
        Me.QualityTrack.Value = 75
        '
        'SmallerSizeLabel
        '
        Me.SmallerSizeLabel.AutoSize = True
        Me.SmallerSizeLabel.Location = New System.Drawing.Point(6, 64)
        Me.SmallerSizeLabel.Name = "Label4"
        Me.SmallerSizeLabel.Size = New System.Drawing.Size(97, 26)
        Me.SmallerSizeLabel.TabIndex = 3
        Me.SmallerSizeLabel.Text = "Smaller file Size"
        '
        'HigherQualityLabel
        '
        Me.HigherQualityLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HigherQualityLabel.AutoSize = True
        Me.HigherQualityLabel.Location = New System.Drawing.Point(282, 64)
        Me.HigherQualityLabel.Name = "Label5"
        Me.HigherQualityLabel.Size = New System.Drawing.Size(86, 26)
        Me.HigherQualityLabel.TabIndex = 4
        Me.HigherQualityLabel.Text = "Higher Quality"
        Me.HigherQualityLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(311, 116)
        Me.OkButton.Name = "BtnOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(12, 116)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'JpegQualityForm
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(398, 151)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.SettingsGroup)
        Me.Name = "FrmConfig"
        Me.Text = "Settings"
        Me.SettingsGroup.ResumeLayout(False)
        Me.SettingsGroup.PerformLayout()
        CType(Me.QualityTrack, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SettingsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents QualityLabel As System.Windows.Forms.Label
    Friend WithEvents ValueLabel As System.Windows.Forms.Label
    Friend WithEvents QualityTrack As System.Windows.Forms.TrackBar
    Friend WithEvents SmallerSizeLabel As System.Windows.Forms.Label
    Friend WithEvents HigherQualityLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
End Class
