<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PenSettingsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ThicknessLabel = New System.Windows.Forms.Label()
        Me.ThicknessInput = New System.Windows.Forms.NumericUpDown()
        Me.TransparencyLabel = New System.Windows.Forms.Label()
        Me.TransparencyInput = New System.Windows.Forms.NumericUpDown()
        Me.PercentLabel = New System.Windows.Forms.Label()
        Me.ColorLabel = New System.Windows.Forms.Label()
        Me.ColorSwatch = New System.Windows.Forms.Panel()
        Me.PenColorDialog = New System.Windows.Forms.ColorDialog()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.SeparatorLabel = New System.Windows.Forms.Label()
        Me.FreePenRadio = New System.Windows.Forms.RadioButton()
        Me.TextRadio = New System.Windows.Forms.RadioButton()
        Me.TextFontDialog = New System.Windows.Forms.FontDialog()
        Me.FontButton = New System.Windows.Forms.Button()
        Me.ContextHelp = New System.Windows.Forms.HelpProvider()
        Me.ArrowRadio = New System.Windows.Forms.RadioButton()
        Me.LogoPicture = New System.Windows.Forms.PictureBox()
        Me.CapFlatRadio = New System.Windows.Forms.RadioButton()
        Me.CapRoundRadio = New System.Windows.Forms.RadioButton()
        Me.CapNoneRadio = New System.Windows.Forms.RadioButton()
        Me.CapOptionsPanel = New System.Windows.Forms.Panel()
        Me.ArrowLengthPanel = New System.Windows.Forms.Panel()
        Me.ArrowLengthInput = New System.Windows.Forms.NumericUpDown()
        Me.ArrowLengthLabel = New System.Windows.Forms.Label()
        Me.NoteTextBox = New System.Windows.Forms.TextBox()
        Me.EraserRadio = New System.Windows.Forms.RadioButton()
        CType(Me.ThicknessInput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TransparencyInput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CapOptionsPanel.SuspendLayout()
        Me.ArrowLengthPanel.SuspendLayout()
        CType(Me.ArrowLengthInput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.ThicknessLabel.AutoSize = True
        Me.ThicknessLabel.Location = New System.Drawing.Point(12, 14)
        Me.ThicknessLabel.Name = "Label1"
        Me.ThicknessLabel.Size = New System.Drawing.Size(38, 13)
        Me.ThicknessLabel.TabIndex = 0
        Me.ThicknessLabel.Text = "Kalem"
        '
        'numericPenThick
        '
        Me.ThicknessInput.Location = New System.Drawing.Point(55, 12)
        Me.ThicknessInput.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.ThicknessInput.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ThicknessInput.Name = "numericPenThick"
        Me.ThicknessInput.Size = New System.Drawing.Size(40, 20)
        Me.ThicknessInput.TabIndex = 0
        Me.ThicknessInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ThicknessInput.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'Label2
        '
        Me.TransparencyLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TransparencyLabel.AutoSize = True
        Me.TransparencyLabel.Location = New System.Drawing.Point(133, 14)
        Me.TransparencyLabel.Name = "Label2"
        Me.TransparencyLabel.Size = New System.Drawing.Size(69, 13)
        Me.TransparencyLabel.TabIndex = 0
        Me.TransparencyLabel.Text = "Şeffaflık (%)"
        '
        'numericTransparence
        '
        Me.TransparencyInput.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TransparencyInput.Location = New System.Drawing.Point(208, 12)
        Me.TransparencyInput.Name = "numericTransparence"
        Me.TransparencyInput.Size = New System.Drawing.Size(41, 20)
        Me.TransparencyInput.TabIndex = 1
        Me.TransparencyInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label5
        '
        Me.PercentLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PercentLabel.AutoSize = True
        Me.PercentLabel.Location = New System.Drawing.Point(250, 14)
        Me.PercentLabel.Name = "Label5"
        Me.PercentLabel.Size = New System.Drawing.Size(15, 13)
        Me.PercentLabel.TabIndex = 4
        Me.PercentLabel.Text = "%"
        '
        'Label6
        '
        Me.ColorLabel.AutoSize = True
        Me.ColorLabel.Location = New System.Drawing.Point(12, 49)
        Me.ColorLabel.Name = "Label6"
        Me.ColorLabel.Size = New System.Drawing.Size(37, 13)
        Me.ColorLabel.TabIndex = 0
        Me.ColorLabel.Text = "Lekele"
        '
        'panelPenColor
        '
        Me.ColorSwatch.BackColor = System.Drawing.Color.Red
        Me.ColorSwatch.Location = New System.Drawing.Point(55, 38)
        Me.ColorSwatch.Name = "panelPenColor"
        Me.ColorSwatch.Size = New System.Drawing.Size(40, 35)
        Me.ColorSwatch.TabIndex = 2
        '
        'ColorDialog1
        '
        Me.PenColorDialog.Color = System.Drawing.Color.Red
        '
        'buttonOK
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(160, 189)
        Me.OkButton.Name = "buttonOK"
        Me.OkButton.Size = New System.Drawing.Size(105, 24)
        Me.OkButton.TabIndex = 12
        Me.OkButton.Text = "Tamam"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.SeparatorLabel.AutoSize = True
        Me.SeparatorLabel.Location = New System.Drawing.Point(-3, 122)
        Me.SeparatorLabel.Name = "Label4"
        Me.SeparatorLabel.Size = New System.Drawing.Size(415, 13)
        Me.SeparatorLabel.TabIndex = 8
        Me.SeparatorLabel.Text = "------------------------------------------------------------------------------------" &
    "---------------------------"
        '
        'radio1
        '
        Me.FreePenRadio.AutoSize = True
        Me.FreePenRadio.Location = New System.Drawing.Point(15, 115)
        Me.FreePenRadio.Name = "radio1"
        Me.FreePenRadio.Size = New System.Drawing.Size(93, 17)
        Me.FreePenRadio.TabIndex = 7
        Me.FreePenRadio.TabStop = True
        Me.FreePenRadio.Text = "Serbest Kalem"
        Me.FreePenRadio.UseVisualStyleBackColor = True
        '
        'radio2
        '
        Me.TextRadio.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextRadio.AutoSize = True
        Me.TextRadio.Location = New System.Drawing.Point(219, 138)
        Me.TextRadio.Name = "radio2"
        Me.TextRadio.Size = New System.Drawing.Size(46, 17)
        Me.TextRadio.TabIndex = 10
        Me.TextRadio.TabStop = True
        Me.TextRadio.Text = "Metin"
        Me.TextRadio.UseVisualStyleBackColor = True
        '
        'FontDialog1
        '
        Me.TextFontDialog.ShowColor = True
        '
        'buttonFont
        '
        Me.FontButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FontButton.Location = New System.Drawing.Point(160, 159)
        Me.FontButton.Name = "buttonFont"
        Me.FontButton.Size = New System.Drawing.Size(105, 24)
        Me.FontButton.TabIndex = 11
        Me.FontButton.Text = "Metin Ayarları"
        Me.FontButton.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.ContextHelp.HelpNamespace = String.Empty
        '
        'radio14
        '
        Me.ArrowRadio.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ArrowRadio.AutoSize = True
        Me.ArrowRadio.Location = New System.Drawing.Point(193, 115)
        Me.ArrowRadio.Name = "radio14"
        Me.ArrowRadio.Size = New System.Drawing.Size(72, 17)
        Me.ArrowRadio.TabIndex = 8
        Me.ArrowRadio.TabStop = True
        Me.ArrowRadio.Text = "Ok Yaması"
        Me.ArrowRadio.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.LogoPicture.Image = ImageResources.GetBitmapResource14()
        Me.LogoPicture.Location = New System.Drawing.Point(9, 5)
        Me.LogoPicture.Name = "PictureBox1"
        Me.LogoPicture.Size = New System.Drawing.Size(129, 29)
        Me.LogoPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.LogoPicture.TabIndex = 16
        Me.LogoPicture.TabStop = False
        '
        'radio3
        '
        Me.CapFlatRadio.AutoSize = True
        Me.CapFlatRadio.Location = New System.Drawing.Point(20, 36)
        Me.CapFlatRadio.Name = "radio3"
        Me.CapFlatRadio.Size = New System.Drawing.Size(14, 13)
        Me.CapFlatRadio.TabIndex = 3
        Me.CapFlatRadio.TabStop = True
        Me.CapFlatRadio.Tag = "0"
        Me.CapFlatRadio.UseVisualStyleBackColor = True
        '
        'radio4
        '
        Me.CapRoundRadio.AutoSize = True
        Me.CapRoundRadio.Location = New System.Drawing.Point(62, 36)
        Me.CapRoundRadio.Name = "radio4"
        Me.CapRoundRadio.Size = New System.Drawing.Size(14, 13)
        Me.CapRoundRadio.TabIndex = 4
        Me.CapRoundRadio.TabStop = True
        Me.CapRoundRadio.Tag = "1"
        Me.CapRoundRadio.UseVisualStyleBackColor = True
        '
        'radio5
        '
        Me.CapNoneRadio.AutoSize = True
        Me.CapNoneRadio.Location = New System.Drawing.Point(108, 36)
        Me.CapNoneRadio.Name = "radio5"
        Me.CapNoneRadio.Size = New System.Drawing.Size(14, 13)
        Me.CapNoneRadio.TabIndex = 5
        Me.CapNoneRadio.TabStop = True
        Me.CapNoneRadio.Tag = "2"
        Me.CapNoneRadio.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.CapOptionsPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CapOptionsPanel.Controls.Add(Me.ArrowLengthPanel)
        Me.CapOptionsPanel.Controls.Add(Me.CapNoneRadio)
        Me.CapOptionsPanel.Controls.Add(Me.CapRoundRadio)
        Me.CapOptionsPanel.Controls.Add(Me.CapFlatRadio)
        Me.CapOptionsPanel.Controls.Add(Me.LogoPicture)
        Me.CapOptionsPanel.Location = New System.Drawing.Point(127, 33)
        Me.CapOptionsPanel.Name = "Panel4"
        Me.CapOptionsPanel.Size = New System.Drawing.Size(143, 79)
        Me.CapOptionsPanel.TabIndex = 20
        '
        'Panel1
        '
        Me.ArrowLengthPanel.Controls.Add(Me.ArrowLengthInput)
        Me.ArrowLengthPanel.Controls.Add(Me.ArrowLengthLabel)
        Me.ArrowLengthPanel.Location = New System.Drawing.Point(0, 51)
        Me.ArrowLengthPanel.Name = "Panel1"
        Me.ArrowLengthPanel.Size = New System.Drawing.Size(137, 27)
        Me.ArrowLengthPanel.TabIndex = 22
        '
        'numericArrowLength
        '
        Me.ArrowLengthInput.Location = New System.Drawing.Point(99, 3)
        Me.ArrowLengthInput.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.ArrowLengthInput.Minimum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.ArrowLengthInput.Name = "numericArrowLength"
        Me.ArrowLengthInput.Size = New System.Drawing.Size(35, 20)
        Me.ArrowLengthInput.TabIndex = 6
        Me.ArrowLengthInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ArrowLengthInput.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'Label3
        '
        Me.ArrowLengthLabel.AutoSize = True
        Me.ArrowLengthLabel.Location = New System.Drawing.Point(6, 5)
        Me.ArrowLengthLabel.Name = "Label3"
        Me.ArrowLengthLabel.Size = New System.Drawing.Size(87, 13)
        Me.ArrowLengthLabel.TabIndex = 0
        Me.ArrowLengthLabel.Text = "Ok Yaması (Px)"
        '
        'txtBox_TextToWrite
        '
        Me.NoteTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NoteTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.NoteTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NoteTextBox.Location = New System.Drawing.Point(15, 138)
        Me.NoteTextBox.Multiline = True
        Me.NoteTextBox.Name = "txtBox_TextToWrite"
        Me.NoteTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.NoteTextBox.Size = New System.Drawing.Size(139, 75)
        Me.NoteTextBox.TabIndex = 9
        Me.NoteTextBox.Text = "Yazı Metni"
        Me.NoteTextBox.WordWrap = False
        '
        'radio9
        '
        Me.EraserRadio.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.EraserRadio.AutoSize = True
        Me.EraserRadio.Location = New System.Drawing.Point(118, 115)
        Me.EraserRadio.Name = "radio9"
        Me.EraserRadio.Size = New System.Drawing.Size(65, 17)
        Me.EraserRadio.TabIndex = 22
        Me.EraserRadio.TabStop = True
        Me.EraserRadio.Text = "Silgi Modu"
        Me.EraserRadio.UseVisualStyleBackColor = True
        '
        'AyarPenekil
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(277, 222)
        Me.Controls.Add(Me.EraserRadio)
        Me.Controls.Add(Me.NoteTextBox)
        Me.Controls.Add(Me.CapOptionsPanel)
        Me.Controls.Add(Me.ArrowRadio)
        Me.Controls.Add(Me.FontButton)
        Me.Controls.Add(Me.TextRadio)
        Me.Controls.Add(Me.FreePenRadio)
        Me.Controls.Add(Me.SeparatorLabel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ColorSwatch)
        Me.Controls.Add(Me.ColorLabel)
        Me.Controls.Add(Me.PercentLabel)
        Me.Controls.Add(Me.TransparencyInput)
        Me.Controls.Add(Me.TransparencyLabel)
        Me.Controls.Add(Me.ThicknessInput)
        Me.Controls.Add(Me.ThicknessLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximumSize = New System.Drawing.Size(410, 352)
        Me.MinimumSize = New System.Drawing.Size(293, 256)
        Me.Name = "AyarPenekil"
        Me.ContextHelp.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ayar - Penekil"
        CType(Me.ThicknessInput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TransparencyInput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CapOptionsPanel.ResumeLayout(False)
        Me.CapOptionsPanel.PerformLayout()
        Me.ArrowLengthPanel.ResumeLayout(False)
        Me.ArrowLengthPanel.PerformLayout()
        CType(Me.ArrowLengthInput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ThicknessLabel As System.Windows.Forms.Label
    Friend WithEvents ThicknessInput As System.Windows.Forms.NumericUpDown
    Friend WithEvents TransparencyLabel As System.Windows.Forms.Label
    Friend WithEvents TransparencyInput As System.Windows.Forms.NumericUpDown
    Friend WithEvents PercentLabel As System.Windows.Forms.Label
    Friend WithEvents ColorLabel As System.Windows.Forms.Label
    Friend WithEvents ColorSwatch As System.Windows.Forms.Panel
    Friend WithEvents PenColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents SeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents FreePenRadio As System.Windows.Forms.RadioButton
    Friend WithEvents TextRadio As System.Windows.Forms.RadioButton
    Friend WithEvents TextFontDialog As System.Windows.Forms.FontDialog
    Friend WithEvents FontButton As System.Windows.Forms.Button
    Friend WithEvents ContextHelp As System.Windows.Forms.HelpProvider
    Friend WithEvents ArrowRadio As System.Windows.Forms.RadioButton
    Friend WithEvents LogoPicture As System.Windows.Forms.PictureBox
    Friend WithEvents CapFlatRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CapRoundRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CapNoneRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CapOptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents ArrowLengthInput As System.Windows.Forms.NumericUpDown
    Friend WithEvents ArrowLengthLabel As System.Windows.Forms.Label
    Friend WithEvents ArrowLengthPanel As System.Windows.Forms.Panel
    Friend WithEvents NoteTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EraserRadio As System.Windows.Forms.RadioButton
End Class
