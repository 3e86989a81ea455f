<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImageResizeForm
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
		Me.components = New System.ComponentModel.Container()
		Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
		Me.UpdateTimer = New System.Windows.Forms.Timer(Me.components)
		Me.OkButton = New System.Windows.Forms.Button()
		Me.CancelButton = New System.Windows.Forms.Button()
		Me.PreviewPanel = New System.Windows.Forms.Panel()
		Me.PreviewBox = New System.Windows.Forms.PictureBox()
		Me.PixelGroup = New System.Windows.Forms.GroupBox()
		Me.PixelUnitLabel1 = New System.Windows.Forms.Label()
		Me.PixelUnitLabel2 = New System.Windows.Forms.Label()
		Me.PixelHeightLabel = New System.Windows.Forms.Label()
		Me.PixelWidthLabel = New System.Windows.Forms.Label()
		Me.PixelHeightBox = New System.Windows.Forms.NumericUpDown()
		Me.PixelWidthBox = New System.Windows.Forms.NumericUpDown()
		Me.PercentGroup = New System.Windows.Forms.GroupBox()
		Me.PercentUnitLabel2 = New System.Windows.Forms.Label()
		Me.PercentUnitLabel1 = New System.Windows.Forms.Label()
		Me.PercentHeightLabel = New System.Windows.Forms.Label()
		Me.PercentHeightBox = New System.Windows.Forms.NumericUpDown()
		Me.PercentWidthLabel = New System.Windows.Forms.Label()
		Me.PercentWidthBox = New System.Windows.Forms.NumericUpDown()
		Me.PixelRadio = New System.Windows.Forms.RadioButton()
		Me.PercentRadio = New System.Windows.Forms.RadioButton()
		Me.KeepAspectCheck = New System.Windows.Forms.CheckBox()
		Me.InchGroup = New System.Windows.Forms.GroupBox()
		Me.InchUnitLabel1 = New System.Windows.Forms.Label()
		Me.InchUnitLabel2 = New System.Windows.Forms.Label()
		Me.InchHeightLabel = New System.Windows.Forms.Label()
		Me.InchWidthLabel = New System.Windows.Forms.Label()
		Me.InchHeightBox = New System.Windows.Forms.NumericUpDown()
		Me.InchWidthBox = New System.Windows.Forms.NumericUpDown()
		Me.InchRadio = New System.Windows.Forms.RadioButton()
		Me.ResolutionHintLabel = New System.Windows.Forms.Label()
		Me.ResolutionLabel = New System.Windows.Forms.Label()
		Me.DpiXLabel = New System.Windows.Forms.Label()
		Me.DpiYLabel = New System.Windows.Forms.Label()
		Me.DpiXBox = New System.Windows.Forms.NumericUpDown()
		Me.DpiYBox = New System.Windows.Forms.NumericUpDown()
		Me.DpiXUnitLabel = New System.Windows.Forms.Label()
		Me.DpiYUnitLabel = New System.Windows.Forms.Label()
		Me.DpiXHintLabel = New System.Windows.Forms.Label()
		Me.DpiYHintLabel = New System.Windows.Forms.Label()
		Me.PreviewPanel.SuspendLayout()
		DirectCast(Me.PreviewBox, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PixelGroup.SuspendLayout()
		DirectCast(Me.PixelHeightBox, System.ComponentModel.ISupportInitialize).BeginInit()
		DirectCast(Me.PixelWidthBox, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PercentGroup.SuspendLayout()
		DirectCast(Me.PercentHeightBox, System.ComponentModel.ISupportInitialize).BeginInit()
		DirectCast(Me.PercentWidthBox, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.InchGroup.SuspendLayout()
		DirectCast(Me.InchHeightBox, System.ComponentModel.ISupportInitialize).BeginInit()
		DirectCast(Me.InchWidthBox, System.ComponentModel.ISupportInitialize).BeginInit()
		DirectCast(Me.DpiXBox, System.ComponentModel.ISupportInitialize).BeginInit()
		DirectCast(Me.DpiYBox, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'OpenFileDialog
		'
		Me.OpenFileDialog.Filter = "PNG|*.png|All|*.*"
		'
		'UpdateTimer
		'
		Me.UpdateTimer.Interval = 325
		'
		'OkButton
		'
		Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.OkButton.Location = New System.Drawing.Point(359, 341)
		Me.OkButton.Name = "OkButton"
		Me.OkButton.Size = New System.Drawing.Size(75, 23)
		Me.OkButton.TabIndex = 0
		Me.OkButton.Text = "ACCEPT"
		Me.OkButton.UseVisualStyleBackColor = True
		'
		'CancelButton
		'
		Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.CancelButton.Location = New System.Drawing.Point(12, 341)
		Me.CancelButton.Name = "CancelButton"
		Me.CancelButton.Size = New System.Drawing.Size(75, 23)
		Me.CancelButton.TabIndex = 1
		Me.CancelButton.Text = "CANCEL"
		Me.CancelButton.UseVisualStyleBackColor = True
		'
		'PreviewPanel
		'
		Me.PreviewPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.PreviewPanel.AutoScroll = True
		Me.PreviewPanel.BackColor = System.Drawing.SystemColors.ControlDark
		Me.PreviewPanel.Controls.Add(Me.PreviewBox)
		Me.PreviewPanel.Location = New System.Drawing.Point(12, 12)
		Me.PreviewPanel.Name = "PreviewPanel"
		Me.PreviewPanel.Size = New System.Drawing.Size(422, 150)
		Me.PreviewPanel.TabIndex = 2
		'
		'PreviewBox
		'
		Me.PreviewBox.BackColor = System.Drawing.SystemColors.Control
		Me.PreviewBox.Location = New System.Drawing.Point(0, 0)
		Me.PreviewBox.Name = "PreviewBox"
		Me.PreviewBox.Size = New System.Drawing.Size(23, 25)
		Me.PreviewBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.PreviewBox.TabIndex = 0
		Me.PreviewBox.TabStop = False
		'
		'PixelGroup
		'
		Me.PixelGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.PixelGroup.Controls.Add(Me.PixelUnitLabel1)
		Me.PixelGroup.Controls.Add(Me.PixelUnitLabel2)
		Me.PixelGroup.Controls.Add(Me.PixelHeightLabel)
		Me.PixelGroup.Controls.Add(Me.PixelWidthLabel)
		Me.PixelGroup.Controls.Add(Me.PixelHeightBox)
		Me.PixelGroup.Controls.Add(Me.PixelWidthBox)
		Me.PixelGroup.Location = New System.Drawing.Point(12, 191)
		Me.PixelGroup.Name = "PixelGroup"
		Me.PixelGroup.Size = New System.Drawing.Size(120, 80)
		Me.PixelGroup.TabIndex = 3
		Me.PixelGroup.TabStop = False
		Me.PixelGroup.Text = "Pixels"
		'
		'PixelUnitLabel1
		'
		Me.PixelUnitLabel1.AutoSize = True
		Me.PixelUnitLabel1.Location = New System.Drawing.Point(101, 49)
		Me.PixelUnitLabel1.Name = "PixelUnitLabel1"
		Me.PixelUnitLabel1.Size = New System.Drawing.Size(18, 13)
		Me.PixelUnitLabel1.TabIndex = 7
		Me.PixelUnitLabel1.Text = "px"
		'
		'PixelUnitLabel2
		'
		Me.PixelUnitLabel2.AutoSize = True
		Me.PixelUnitLabel2.Location = New System.Drawing.Point(101, 22)
		Me.PixelUnitLabel2.Name = "PixelUnitLabel2"
		Me.PixelUnitLabel2.Size = New System.Drawing.Size(18, 13)
		Me.PixelUnitLabel2.TabIndex = 6
		Me.PixelUnitLabel2.Text = "px"
		'
		'PixelHeightLabel
		'
		Me.PixelHeightLabel.AutoSize = True
		Me.PixelHeightLabel.Location = New System.Drawing.Point(6, 49)
		Me.PixelHeightLabel.Name = "PixelHeightLabel"
		Me.PixelHeightLabel.Size = New System.Drawing.Size(36, 13)
		Me.PixelHeightLabel.TabIndex = 5
		Me.PixelHeightLabel.Text = "Height"
		'
		'PixelWidthLabel
		'
		Me.PixelWidthLabel.AutoSize = True
		Me.PixelWidthLabel.Location = New System.Drawing.Point(6, 22)
		Me.PixelWidthLabel.Name = "PixelWidthLabel"
		Me.PixelWidthLabel.Size = New System.Drawing.Size(37, 13)
		Me.PixelWidthLabel.TabIndex = 4
		Me.PixelWidthLabel.Text = "Width"
		'
		'PixelHeightBox
		'
		Me.PixelHeightBox.Location = New System.Drawing.Point(49, 47)
		Me.PixelHeightBox.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
		Me.PixelHeightBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.PixelHeightBox.Name = "PixelHeightBox"
		Me.PixelHeightBox.Size = New System.Drawing.Size(51, 20)
		Me.PixelHeightBox.TabIndex = 1
		Me.PixelHeightBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		Me.PixelHeightBox.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'PixelWidthBox
		'
		Me.PixelWidthBox.Location = New System.Drawing.Point(49, 20)
		Me.PixelWidthBox.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
		Me.PixelWidthBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.PixelWidthBox.Name = "PixelWidthBox"
		Me.PixelWidthBox.Size = New System.Drawing.Size(51, 20)
		Me.PixelWidthBox.TabIndex = 0
		Me.PixelWidthBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		Me.PixelWidthBox.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'PercentGroup
		'
		Me.PercentGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.PercentGroup.Controls.Add(Me.PercentUnitLabel2)
		Me.PercentGroup.Controls.Add(Me.PercentUnitLabel1)
		Me.PercentGroup.Controls.Add(Me.PercentHeightLabel)
		Me.PercentGroup.Controls.Add(Me.PercentHeightBox)
		Me.PercentGroup.Controls.Add(Me.PercentWidthLabel)
		Me.PercentGroup.Controls.Add(Me.PercentWidthBox)
		Me.PercentGroup.Location = New System.Drawing.Point(314, 191)
		Me.PercentGroup.Name = "PercentGroup"
		Me.PercentGroup.Size = New System.Drawing.Size(120, 80)
		Me.PercentGroup.TabIndex = 4
		Me.PercentGroup.TabStop = False
		Me.PercentGroup.Text = "Percent"
		'
		'PercentUnitLabel2
		'
		Me.PercentUnitLabel2.AutoSize = True
		Me.PercentUnitLabel2.Location = New System.Drawing.Point(101, 49)
		Me.PercentUnitLabel2.Name = "PercentUnitLabel2"
		Me.PercentUnitLabel2.Size = New System.Drawing.Size(15, 13)
		Me.PercentUnitLabel2.TabIndex = 10
		Me.PercentUnitLabel2.Text = "%"
		'
		'PercentUnitLabel1
		'
		Me.PercentUnitLabel1.AutoSize = True
		Me.PercentUnitLabel1.Location = New System.Drawing.Point(101, 22)
		Me.PercentUnitLabel1.Name = "PercentUnitLabel1"
		Me.PercentUnitLabel1.Size = New System.Drawing.Size(15, 13)
		Me.PercentUnitLabel1.TabIndex = 8
		Me.PercentUnitLabel1.Text = "%"
		'
		'PercentHeightLabel
		'
		Me.PercentHeightLabel.AutoSize = True
		Me.PercentHeightLabel.Location = New System.Drawing.Point(6, 49)
		Me.PercentHeightLabel.Name = "PercentHeightLabel"
		Me.PercentHeightLabel.Size = New System.Drawing.Size(36, 13)
		Me.PercentHeightLabel.TabIndex = 9
		Me.PercentHeightLabel.Text = "Height"
		'
		'PercentHeightBox
		'
		Me.PercentHeightBox.Location = New System.Drawing.Point(49, 47)
		Me.PercentHeightBox.Maximum = New Decimal(New Integer() {300, 0, 0, 0})
		Me.PercentHeightBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.PercentHeightBox.Name = "PercentHeightBox"
		Me.PercentHeightBox.Size = New System.Drawing.Size(51, 20)
		Me.PercentHeightBox.TabIndex = 3
		Me.PercentHeightBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		Me.PercentHeightBox.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'PercentWidthLabel
		'
		Me.PercentWidthLabel.AutoSize = True
		Me.PercentWidthLabel.Location = New System.Drawing.Point(6, 22)
		Me.PercentWidthLabel.Name = "PercentWidthLabel"
		Me.PercentWidthLabel.Size = New System.Drawing.Size(37, 13)
		Me.PercentWidthLabel.TabIndex = 8
		Me.PercentWidthLabel.Text = "Width"
		'
		'PercentWidthBox
		'
		Me.PercentWidthBox.Location = New System.Drawing.Point(49, 20)
		Me.PercentWidthBox.Maximum = New Decimal(New Integer() {300, 0, 0, 0})
		Me.PercentWidthBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.PercentWidthBox.Name = "PercentWidthBox"
		Me.PercentWidthBox.Size = New System.Drawing.Size(51, 20)
		Me.PercentWidthBox.TabIndex = 2
		Me.PercentWidthBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		Me.PercentWidthBox.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'PixelRadio
		'
		Me.PixelRadio.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.PixelRadio.AutoSize = True
		Me.PixelRadio.Checked = True
		Me.PixelRadio.Location = New System.Drawing.Point(7, 191)
		Me.PixelRadio.Name = "PixelRadio"
		Me.PixelRadio.Size = New System.Drawing.Size(14, 13)
		Me.PixelRadio.TabIndex = 0
		Me.PixelRadio.TabStop = True
		Me.PixelRadio.UseVisualStyleBackColor = True
		'
		'PercentRadio
		'
		Me.PercentRadio.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.PercentRadio.AutoSize = True
		Me.PercentRadio.Location = New System.Drawing.Point(309, 191)
		Me.PercentRadio.Name = "PercentRadio"
		Me.PercentRadio.Size = New System.Drawing.Size(14, 13)
		Me.PercentRadio.TabIndex = 5
		Me.PercentRadio.TabStop = True
		Me.PercentRadio.UseVisualStyleBackColor = True
		'
		'KeepAspectCheck
		'
		Me.KeepAspectCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.KeepAspectCheck.AutoSize = True
		Me.KeepAspectCheck.Checked = True
		Me.KeepAspectCheck.CheckState = System.Windows.Forms.CheckState.Checked
		Me.KeepAspectCheck.Location = New System.Drawing.Point(7, 168)
		Me.KeepAspectCheck.Name = "KeepAspectCheck"
		Me.KeepAspectCheck.Size = New System.Drawing.Size(159, 17)
		Me.KeepAspectCheck.TabIndex = 6
		Me.KeepAspectCheck.Text = "Maintain aspect ratio"
		Me.KeepAspectCheck.UseVisualStyleBackColor = True
		'
		'InchGroup
		'
		Me.InchGroup.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.InchGroup.Controls.Add(Me.InchUnitLabel1)
		Me.InchGroup.Controls.Add(Me.InchUnitLabel2)
		Me.InchGroup.Controls.Add(Me.InchHeightLabel)
		Me.InchGroup.Controls.Add(Me.InchWidthLabel)
		Me.InchGroup.Controls.Add(Me.InchHeightBox)
		Me.InchGroup.Controls.Add(Me.InchWidthBox)
		Me.InchGroup.Location = New System.Drawing.Point(154, 191)
		Me.InchGroup.Name = "InchGroup"
		Me.InchGroup.Size = New System.Drawing.Size(138, 80)
		Me.InchGroup.TabIndex = 8
		Me.InchGroup.TabStop = False
		Me.InchGroup.Text = "DPI"
		'
		'InchUnitLabel1
		'
		Me.InchUnitLabel1.AutoSize = True
		Me.InchUnitLabel1.Location = New System.Drawing.Point(109, 49)
		Me.InchUnitLabel1.Name = "InchUnitLabel1"
		Me.InchUnitLabel1.Size = New System.Drawing.Size(21, 13)
		Me.InchUnitLabel1.TabIndex = 7
		Me.InchUnitLabel1.Text = "PPI"
		'
		'InchUnitLabel2
		'
		Me.InchUnitLabel2.AutoSize = True
		Me.InchUnitLabel2.Location = New System.Drawing.Point(109, 22)
		Me.InchUnitLabel2.Name = "InchUnitLabel2"
		Me.InchUnitLabel2.Size = New System.Drawing.Size(21, 13)
		Me.InchUnitLabel2.TabIndex = 6
		Me.InchUnitLabel2.Text = "PPI"
		'
		'InchHeightLabel
		'
		Me.InchHeightLabel.AutoSize = True
		Me.InchHeightLabel.Location = New System.Drawing.Point(6, 49)
		Me.InchHeightLabel.Name = "InchHeightLabel"
		Me.InchHeightLabel.Size = New System.Drawing.Size(36, 13)
		Me.InchHeightLabel.TabIndex = 5
		Me.InchHeightLabel.Text = "Height"
		'
		'InchWidthLabel
		'
		Me.InchWidthLabel.AutoSize = True
		Me.InchWidthLabel.Location = New System.Drawing.Point(6, 22)
		Me.InchWidthLabel.Name = "InchWidthLabel"
		Me.InchWidthLabel.Size = New System.Drawing.Size(37, 13)
		Me.InchWidthLabel.TabIndex = 4
		Me.InchWidthLabel.Text = "Width"
		'
		'InchHeightBox
		'
		Me.InchHeightBox.DecimalPlaces = 2
		Me.InchHeightBox.Location = New System.Drawing.Point(49, 47)
		Me.InchHeightBox.Maximum = New Decimal(New Integer() {300, 0, 0, 0})
		Me.InchHeightBox.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
		Me.InchHeightBox.Name = "InchHeightBox"
		Me.InchHeightBox.Size = New System.Drawing.Size(59, 20)
		Me.InchHeightBox.TabIndex = 1
		Me.InchHeightBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		Me.InchHeightBox.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'InchWidthBox
		'
		Me.InchWidthBox.DecimalPlaces = 2
		Me.InchWidthBox.Location = New System.Drawing.Point(49, 20)
		Me.InchWidthBox.Maximum = New Decimal(New Integer() {300, 0, 0, 0})
		Me.InchWidthBox.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
		Me.InchWidthBox.Name = "InchWidthBox"
		Me.InchWidthBox.Size = New System.Drawing.Size(59, 20)
		Me.InchWidthBox.TabIndex = 0
		Me.InchWidthBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		Me.InchWidthBox.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'InchRadio
		'
		Me.InchRadio.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.InchRadio.AutoSize = True
		Me.InchRadio.Location = New System.Drawing.Point(149, 191)
		Me.InchRadio.Name = "InchRadio"
		Me.InchRadio.Size = New System.Drawing.Size(14, 13)
		Me.InchRadio.TabIndex = 9
		Me.InchRadio.TabStop = True
		Me.InchRadio.UseVisualStyleBackColor = True
		'
		'ResolutionHintLabel
		'
		Me.ResolutionHintLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ResolutionHintLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ResolutionHintLabel.Location = New System.Drawing.Point(93, 341)
		Me.ResolutionHintLabel.Name = "ResolutionHintLabel"
		Me.ResolutionHintLabel.Size = New System.Drawing.Size(260, 26)
		Me.ResolutionHintLabel.TabIndex = 10
		Me.ResolutionHintLabel.Text = "This can cause problems when working with screen images. If you edited a screensh" &
    "ot, you can reset the images to its original size by deleting the active file an" &
    "d retaking a screenshot."
		'
		'ResolutionLabel
		'
		Me.ResolutionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.ResolutionLabel.AutoSize = True
		Me.ResolutionLabel.Location = New System.Drawing.Point(9, 274)
		Me.ResolutionLabel.Name = "ResolutionLabel"
		Me.ResolutionLabel.Size = New System.Drawing.Size(57, 13)
		Me.ResolutionLabel.TabIndex = 11
		Me.ResolutionLabel.Text = "Image size"
		'
		'DpiXLabel
		'
		Me.DpiXLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.DpiXLabel.AutoSize = True
		Me.DpiXLabel.Location = New System.Drawing.Point(9, 292)
		Me.DpiXLabel.Name = "DpiXLabel"
		Me.DpiXLabel.Size = New System.Drawing.Size(57, 13)
		Me.DpiXLabel.TabIndex = 12
		Me.DpiXLabel.Text = "Image DPI"
		Me.DpiXLabel.UseMnemonic = False
		'
		'DpiYLabel
		'
		Me.DpiYLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.DpiYLabel.AutoSize = True
		Me.DpiYLabel.Location = New System.Drawing.Point(9, 318)
		Me.DpiYLabel.Name = "DpiYLabel"
		Me.DpiYLabel.Size = New System.Drawing.Size(45, 13)
		Me.DpiYLabel.TabIndex = 13
		Me.DpiYLabel.Text = "Width  :"
		Me.DpiYLabel.UseMnemonic = False
		'
		'DpiXBox
		'
		Me.DpiXBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.DpiXBox.Location = New System.Drawing.Point(72, 290)
		Me.DpiXBox.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
		Me.DpiXBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.DpiXBox.Name = "DpiXBox"
		Me.DpiXBox.Size = New System.Drawing.Size(60, 20)
		Me.DpiXBox.TabIndex = 8
		Me.DpiXBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		Me.DpiXBox.Value = New Decimal(New Integer() {96, 0, 0, 0})
		'
		'DpiYBox
		'
		Me.DpiYBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.DpiYBox.Location = New System.Drawing.Point(72, 316)
		Me.DpiYBox.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
		Me.DpiYBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.DpiYBox.Name = "DpiYBox"
		Me.DpiYBox.Size = New System.Drawing.Size(60, 20)
		Me.DpiYBox.TabIndex = 14
		Me.DpiYBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
		Me.DpiYBox.Value = New Decimal(New Integer() {96, 0, 0, 0})
		'
		'DpiXUnitLabel
		'
		Me.DpiXUnitLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.DpiXUnitLabel.AutoSize = True
		Me.DpiXUnitLabel.Location = New System.Drawing.Point(132, 292)
		Me.DpiXUnitLabel.Name = "DpiXUnitLabel"
		Me.DpiXUnitLabel.Size = New System.Drawing.Size(21, 13)
		Me.DpiXUnitLabel.TabIndex = 15
		Me.DpiXUnitLabel.Text = "PPI"
		'
		'DpiYUnitLabel
		'
		Me.DpiYUnitLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.DpiYUnitLabel.AutoSize = True
		Me.DpiYUnitLabel.Location = New System.Drawing.Point(132, 318)
		Me.DpiYUnitLabel.Name = "DpiYUnitLabel"
		Me.DpiYUnitLabel.Size = New System.Drawing.Size(21, 13)
		Me.DpiYUnitLabel.TabIndex = 16
		Me.DpiYUnitLabel.Text = "PPI"
		'
		'DpiXHintLabel
		'
		Me.DpiXHintLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.DpiXHintLabel.AutoSize = True
		Me.DpiXHintLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.DpiXHintLabel.Location = New System.Drawing.Point(154, 292)
		Me.DpiXHintLabel.Name = "DpiXHintLabel"
		Me.DpiXHintLabel.Size = New System.Drawing.Size(170, 13)
		Me.DpiXHintLabel.TabIndex = 17
		Me.DpiXHintLabel.Text = ""
		'
		'DpiYHintLabel
		'
		Me.DpiYHintLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.DpiYHintLabel.AutoSize = True
		Me.DpiYHintLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.DpiYHintLabel.Location = New System.Drawing.Point(154, 318)
		Me.DpiYHintLabel.Name = "DpiYHintLabel"
		Me.DpiYHintLabel.Size = New System.Drawing.Size(86, 13)
		Me.DpiYHintLabel.TabIndex = 18
		Me.DpiYHintLabel.Text = ""
		'
		'ImageResizeForm
		'
		Me.AcceptButton = Me.OkButton
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		MyBase.CancelButton = Me.CancelButton
		Me.ClientSize = New System.Drawing.Size(446, 376)
		Me.Controls.Add(Me.DpiYHintLabel)
		Me.Controls.Add(Me.InchRadio)
		Me.Controls.Add(Me.DpiXHintLabel)
		Me.Controls.Add(Me.DpiYUnitLabel)
		Me.Controls.Add(Me.DpiXUnitLabel)
		Me.Controls.Add(Me.DpiYBox)
		Me.Controls.Add(Me.DpiXBox)
		Me.Controls.Add(Me.DpiYLabel)
		Me.Controls.Add(Me.DpiXLabel)
		Me.Controls.Add(Me.ResolutionLabel)
		Me.Controls.Add(Me.ResolutionHintLabel)
		Me.Controls.Add(Me.InchGroup)
		Me.Controls.Add(Me.KeepAspectCheck)
		Me.Controls.Add(Me.PercentRadio)
		Me.Controls.Add(Me.PixelRadio)
		Me.Controls.Add(Me.PercentGroup)
		Me.Controls.Add(Me.PixelGroup)
		Me.Controls.Add(Me.PreviewPanel)
		Me.Controls.Add(Me.CancelButton)
		Me.Controls.Add(Me.OkButton)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
		Me.MinimumSize = New System.Drawing.Size(462, 410)
		Me.Name = "ImageResizeForm"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Image Editing"
		Me.PreviewPanel.ResumeLayout(False)
		DirectCast(Me.PreviewBox, System.ComponentModel.ISupportInitialize).EndInit()
		Me.PixelGroup.ResumeLayout(False)
		Me.PixelGroup.PerformLayout()
		DirectCast(Me.PixelHeightBox, System.ComponentModel.ISupportInitialize).EndInit()
		DirectCast(Me.PixelWidthBox, System.ComponentModel.ISupportInitialize).EndInit()
		Me.PercentGroup.ResumeLayout(False)
		Me.PercentGroup.PerformLayout()
		DirectCast(Me.PercentHeightBox, System.ComponentModel.ISupportInitialize).EndInit()
		DirectCast(Me.PercentWidthBox, System.ComponentModel.ISupportInitialize).EndInit()
		Me.InchGroup.ResumeLayout(False)
		Me.InchGroup.PerformLayout()
		DirectCast(Me.InchHeightBox, System.ComponentModel.ISupportInitialize).EndInit()
		DirectCast(Me.InchWidthBox, System.ComponentModel.ISupportInitialize).EndInit()
		DirectCast(Me.DpiXBox, System.ComponentModel.ISupportInitialize).EndInit()
		DirectCast(Me.DpiYBox, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
	Friend WithEvents UpdateTimer As Timer
	Friend WithEvents OkButton As Button
	Friend Shadows WithEvents CancelButton As Button
	Friend WithEvents PreviewPanel As Panel
	Friend WithEvents PreviewBox As PictureBox
	Friend WithEvents PixelGroup As GroupBox
	Friend WithEvents PercentGroup As GroupBox
	Friend WithEvents PixelRadio As RadioButton
	Friend WithEvents PercentRadio As RadioButton
	Friend WithEvents KeepAspectCheck As CheckBox
	Friend WithEvents PixelWidthBox As NumericUpDown
	Friend WithEvents PixelHeightBox As NumericUpDown
	Friend WithEvents PercentHeightBox As NumericUpDown
	Friend WithEvents PercentWidthBox As NumericUpDown
	Friend WithEvents PixelHeightLabel As Label
	Friend WithEvents PixelWidthLabel As Label
	Friend WithEvents PixelUnitLabel1 As Label
	Friend WithEvents PixelUnitLabel2 As Label
	Friend WithEvents PercentUnitLabel1 As Label
	Friend WithEvents PercentHeightLabel As Label
	Friend WithEvents PercentWidthLabel As Label
	Friend WithEvents PercentUnitLabel2 As Label
	Friend WithEvents InchGroup As GroupBox
	Friend WithEvents InchUnitLabel1 As Label
	Friend WithEvents InchUnitLabel2 As Label
	Friend WithEvents InchHeightLabel As Label
	Friend WithEvents InchWidthLabel As Label
	Friend WithEvents InchHeightBox As NumericUpDown
	Friend WithEvents InchWidthBox As NumericUpDown
	Friend WithEvents InchRadio As RadioButton
	Friend WithEvents ResolutionHintLabel As Label
	Friend WithEvents ResolutionLabel As Label
	Friend WithEvents DpiXLabel As Label
	Friend WithEvents DpiYLabel As Label
	Friend WithEvents DpiXBox As NumericUpDown
	Friend WithEvents DpiYBox As NumericUpDown
	Friend WithEvents DpiXUnitLabel As Label
	Friend WithEvents DpiYUnitLabel As Label
	Friend WithEvents DpiXHintLabel As Label
	Friend WithEvents DpiYHintLabel As Label
End Class
