<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImageResizeForm2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SourcePictureBox = New System.Windows.Forms.PictureBox()
        Me.PreviewPictureBox = New System.Windows.Forms.PictureBox()
        Me.ImageFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.OpenButton = New System.Windows.Forms.Button()
        Me.SourceComboBox = New System.Windows.Forms.ComboBox()
        Me.SourceGroupBox = New System.Windows.Forms.GroupBox()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.WidthUpDown = New System.Windows.Forms.NumericUpDown()
        Me.HeightUpDown = New System.Windows.Forms.NumericUpDown()
        Me.HeightUnitLabel = New System.Windows.Forms.Label()
        Me.XSeparatorLabel = New System.Windows.Forms.Label()
        Me.WidthCaptionLabel = New System.Windows.Forms.Label()
        Me.HeightCaptionLabel = New System.Windows.Forms.Label()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.KeepAspectCheckBox = New System.Windows.Forms.CheckBox()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.DeleteButton = New System.Windows.Forms.Button()
        Me.HintTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.SourcePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PreviewPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SourceGroupBox.SuspendLayout()
        CType(Me.WidthUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeightUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SourcePictureBox
        '
        Me.SourcePictureBox.BackColor = System.Drawing.Color.White
        Me.SourcePictureBox.Location = New System.Drawing.Point(6, 15)
        Me.SourcePictureBox.Name = "SourcePictureBox"
        Me.SourcePictureBox.Padding = New System.Windows.Forms.Padding(5)
        Me.SourcePictureBox.Size = New System.Drawing.Size(206, 107)
        Me.SourcePictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.SourcePictureBox.TabIndex = 0
        Me.SourcePictureBox.TabStop = False
        '
        'PreviewPictureBox
        '
        Me.PreviewPictureBox.BackColor = System.Drawing.Color.White
        Me.PreviewPictureBox.Location = New System.Drawing.Point(6, 128)
        Me.PreviewPictureBox.Name = "PreviewPictureBox"
        Me.PreviewPictureBox.Padding = New System.Windows.Forms.Padding(5)
        Me.PreviewPictureBox.Size = New System.Drawing.Size(206, 107)
        Me.PreviewPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PreviewPictureBox.TabIndex = 2
        Me.PreviewPictureBox.TabStop = False
        '
        'ImageFileDialog
        '
        Me.ImageFileDialog.Filter = "PNG Images|*.png"
        '
        'OpenButton
        '
        Me.OpenButton.Location = New System.Drawing.Point(143, 256)
        Me.OpenButton.Name = "OpenButton"
        Me.OpenButton.Size = New System.Drawing.Size(87, 27)
        Me.OpenButton.TabIndex = 1
        Me.OpenButton.Text = "Choose"
        Me.OpenButton.UseVisualStyleBackColor = True
        '
        'SourceComboBox
        '
        Me.SourceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SourceComboBox.FormattingEnabled = True
        Me.SourceComboBox.Location = New System.Drawing.Point(12, 260)
        Me.SourceComboBox.Name = "SourceComboBox"
        Me.SourceComboBox.Size = New System.Drawing.Size(125, 21)
        Me.SourceComboBox.TabIndex = 0
        '
        'SourceGroupBox
        '
        Me.SourceGroupBox.Controls.Add(Me.PreviewPictureBox)
        Me.SourceGroupBox.Controls.Add(Me.SourcePictureBox)
        Me.SourceGroupBox.Location = New System.Drawing.Point(12, 12)
        Me.SourceGroupBox.Name = "SourceGroupBox"
        Me.SourceGroupBox.Size = New System.Drawing.Size(218, 242)
        Me.SourceGroupBox.TabIndex = 0
        Me.SourceGroupBox.TabStop = False
        Me.SourceGroupBox.Text = "Clip"
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.Location = New System.Drawing.Point(12, 285)
        Me.InfoLabel.MaximumSize = New System.Drawing.Size(220, 0)
        Me.InfoLabel.MinimumSize = New System.Drawing.Size(220, 0)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.Size = New System.Drawing.Size(220, 52)
        Me.InfoLabel.TabIndex = 0
        Me.InfoLabel.Text = "Adjust image-size"
        '
        'WidthUpDown
        '
        Me.WidthUpDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.WidthUpDown.Location = New System.Drawing.Point(49, 339)
        Me.WidthUpDown.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.WidthUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.WidthUpDown.Name = "WidthUpDown"
        Me.WidthUpDown.Size = New System.Drawing.Size(48, 20)
        Me.WidthUpDown.TabIndex = 3
        Me.WidthUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.WidthUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'HeightUpDown
        '
        Me.HeightUpDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.HeightUpDown.Location = New System.Drawing.Point(166, 339)
        Me.HeightUpDown.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.HeightUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.HeightUpDown.Name = "HeightUpDown"
        Me.HeightUpDown.Size = New System.Drawing.Size(48, 20)
        Me.HeightUpDown.TabIndex = 4
        Me.HeightUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.HeightUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'HeightUnitLabel
        '
        Me.HeightUnitLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.HeightUnitLabel.AutoSize = True
        Me.HeightUnitLabel.Location = New System.Drawing.Point(214, 341)
        Me.HeightUnitLabel.Name = "HeightUnitLabel"
        Me.HeightUnitLabel.Size = New System.Drawing.Size(18, 13)
        Me.HeightUnitLabel.TabIndex = 0
        Me.HeightUnitLabel.Text = ":1"
        '
        'XSeparatorLabel
        '
        Me.XSeparatorLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.XSeparatorLabel.AutoSize = True
        Me.XSeparatorLabel.Location = New System.Drawing.Point(97, 341)
        Me.XSeparatorLabel.Name = "XSeparatorLabel"
        Me.XSeparatorLabel.Size = New System.Drawing.Size(18, 13)
        Me.XSeparatorLabel.TabIndex = 0
        Me.XSeparatorLabel.Text = ":1"
        '
        'WidthCaptionLabel
        '
        Me.WidthCaptionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.WidthCaptionLabel.AutoSize = True
        Me.WidthCaptionLabel.Location = New System.Drawing.Point(12, 341)
        Me.WidthCaptionLabel.Name = "WidthCaptionLabel"
        Me.WidthCaptionLabel.Size = New System.Drawing.Size(37, 13)
        Me.WidthCaptionLabel.TabIndex = 0
        Me.WidthCaptionLabel.Text = "Size: "
        '
        'HeightCaptionLabel
        '
        Me.HeightCaptionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.HeightCaptionLabel.AutoSize = True
        Me.HeightCaptionLabel.Location = New System.Drawing.Point(130, 341)
        Me.HeightCaptionLabel.Name = "HeightCaptionLabel"
        Me.HeightCaptionLabel.Size = New System.Drawing.Size(36, 13)
        Me.HeightCaptionLabel.TabIndex = 0
        Me.HeightCaptionLabel.Text = "x lock"
        '
        'ResetButton
        '
        Me.ResetButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ResetButton.Location = New System.Drawing.Point(12, 379)
        Me.ResetButton.Name = "ResetButton"
        Me.ResetButton.Size = New System.Drawing.Size(220, 23)
        Me.ResetButton.TabIndex = 6
        Me.ResetButton.Text = "Reset"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.Location = New System.Drawing.Point(157, 408)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 7
        Me.CloseButton.Text = "Save"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'KeepAspectCheckBox
        '
        Me.KeepAspectCheckBox.AutoSize = True
        Me.KeepAspectCheckBox.Checked = True
        Me.KeepAspectCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.KeepAspectCheckBox.Location = New System.Drawing.Point(13, 360)
        Me.KeepAspectCheckBox.Name = "KeepAspectCheckBox"
        Me.KeepAspectCheckBox.Size = New System.Drawing.Size(159, 17)
        Me.KeepAspectCheckBox.TabIndex = 5
        Me.KeepAspectCheckBox.Text = "Keep the same aspect-ratio"
        Me.KeepAspectCheckBox.UseVisualStyleBackColor = True
        '
        'SaveButton
        '
        Me.SaveButton.Image = ImageResources.GetBitmapResource26
        Me.SaveButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.SaveButton.Location = New System.Drawing.Point(203, 285)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(27, 27)
        Me.SaveButton.TabIndex = 18
        Me.SaveButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'DeleteButton
        '
        Me.DeleteButton.Enabled = False
        Me.DeleteButton.Image = ImageResources.GetBitmapResource18
        Me.DeleteButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.DeleteButton.Location = New System.Drawing.Point(203, 285)
        Me.DeleteButton.Name = "DeleteButton"
        Me.DeleteButton.Size = New System.Drawing.Size(27, 27)
        Me.DeleteButton.TabIndex = 2
        Me.DeleteButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.DeleteButton.UseVisualStyleBackColor = True
        Me.DeleteButton.Visible = False
        '
        'HintTimer
        '
        Me.HintTimer.Interval = 325
        '
        'ImageResizeForm2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(244, 443)
        Me.Controls.Add(Me.DeleteButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.KeepAspectCheckBox)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.HeightCaptionLabel)
        Me.Controls.Add(Me.WidthCaptionLabel)
        Me.Controls.Add(Me.XSeparatorLabel)
        Me.Controls.Add(Me.HeightUnitLabel)
        Me.Controls.Add(Me.HeightUpDown)
        Me.Controls.Add(Me.WidthUpDown)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.SourceGroupBox)
        Me.Controls.Add(Me.SourceComboBox)
        Me.Controls.Add(Me.OpenButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "ImageResizeForm2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ImageResizeForm2"
        CType(Me.SourcePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviewPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SourceGroupBox.ResumeLayout(False)
        CType(Me.WidthUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeightUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SourcePictureBox As PictureBox
    Friend WithEvents PreviewPictureBox As PictureBox
    Friend WithEvents ImageFileDialog As OpenFileDialog
    Friend WithEvents OpenButton As Button
    Friend WithEvents SourceComboBox As ComboBox
    Friend WithEvents SourceGroupBox As GroupBox
    Friend WithEvents InfoLabel As Label
    Friend WithEvents WidthUpDown As NumericUpDown
    Friend WithEvents HeightUpDown As NumericUpDown
    Friend WithEvents HeightUnitLabel As Label
    Friend WithEvents XSeparatorLabel As Label
    Friend WithEvents WidthCaptionLabel As Label
    Friend WithEvents HeightCaptionLabel As Label
    Friend WithEvents ResetButton As Button
    Friend WithEvents CloseButton As Button
    Friend WithEvents KeepAspectCheckBox As CheckBox
    Friend WithEvents SaveButton As Button
    Friend WithEvents DeleteButton As Button
    Friend WithEvents HintTimer As Timer
End Class
