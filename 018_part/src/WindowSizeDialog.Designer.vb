<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WindowSizeDialog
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
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.WidthUpDown = New System.Windows.Forms.NumericUpDown()
        Me.HeightUpDown = New System.Windows.Forms.NumericUpDown()
        Me.HeightLabel = New System.Windows.Forms.Label()
        Me.WidthLabel = New System.Windows.Forms.Label()
        Me.CaptionLabel = New System.Windows.Forms.Label()
        Me.PreviewPanel = New System.Windows.Forms.Panel()
        CType(Me.WidthUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeightUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.Location = New System.Drawing.Point(120, 72)
        Me.CloseButton.Name = "btnOk"
        Me.CloseButton.Size = New System.Drawing.Size(73, 23)
        Me.CloseButton.TabIndex = 3
        Me.CloseButton.Text = "OK"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'WidthUpDown
        '
        Me.WidthUpDown.Location = New System.Drawing.Point(55, 25)
        Me.WidthUpDown.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.WidthUpDown.Name = "numWidth"
        Me.WidthUpDown.Size = New System.Drawing.Size(45, 20)
        Me.WidthUpDown.TabIndex = 0
        Me.WidthUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.WidthUpDown.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'HeightUpDown
        '
        Me.HeightUpDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HeightUpDown.Location = New System.Drawing.Point(148, 25)
        Me.HeightUpDown.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.HeightUpDown.Name = "numHeight"
        Me.HeightUpDown.Size = New System.Drawing.Size(45, 20)
        Me.HeightUpDown.TabIndex = 1
        Me.HeightUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.HeightUpDown.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'HeightLabel
        '
        Me.HeightLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HeightLabel.AutoSize = True
        Me.HeightLabel.Location = New System.Drawing.Point(106, 27)
        Me.HeightLabel.Name = "Label1"
        Me.HeightLabel.Size = New System.Drawing.Size(36, 13)
        Me.HeightLabel.TabIndex = 0
        Me.HeightLabel.Text = "Height"
        '
        'WidthLabel
        '
        Me.WidthLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WidthLabel.AutoSize = True
        Me.WidthLabel.Location = New System.Drawing.Point(12, 27)
        Me.WidthLabel.Name = "Label2"
        Me.WidthLabel.Size = New System.Drawing.Size(37, 13)
        Me.WidthLabel.TabIndex = 0
        Me.WidthLabel.Text = "Width"
        '
        'CaptionLabel
        '
        Me.CaptionLabel.AutoSize = True
        Me.CaptionLabel.Location = New System.Drawing.Point(12, 9)
        Me.CaptionLabel.Name = "Label3"
        Me.CaptionLabel.Size = New System.Drawing.Size(123, 13)
        Me.CaptionLabel.TabIndex = 0
        Me.CaptionLabel.Text = "Size of the Hot Corner:"
        '
        'PreviewPanel
        '
        Me.PreviewPanel.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PreviewPanel.Location = New System.Drawing.Point(12, 51)
        Me.PreviewPanel.Name = "pnlPreview"
        Me.PreviewPanel.Size = New System.Drawing.Size(15, 15)
        Me.PreviewPanel.TabIndex = 2
        '
        'WindowSizeDialog
        '
        Me.AcceptButton = Me.CloseButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(205, 107)
        Me.Controls.Add(Me.PreviewPanel)
        Me.Controls.Add(Me.CaptionLabel)
        Me.Controls.Add(Me.WidthLabel)
        Me.Controls.Add(Me.HeightLabel)
        Me.Controls.Add(Me.HeightUpDown)
        Me.Controls.Add(Me.WidthUpDown)
        Me.Controls.Add(Me.CloseButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MinimumSize = New System.Drawing.Size(211, 131)
        Me.Name = "bb"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Hot Corner Options"
        CType(Me.WidthUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeightUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents CloseButton As Button
    Friend WithEvents WidthUpDown As NumericUpDown
    Friend WithEvents HeightUpDown As NumericUpDown
    Friend WithEvents HeightLabel As Label
    Friend WithEvents WidthLabel As Label
    Friend WithEvents CaptionLabel As Label
    Friend WithEvents PreviewPanel As Panel
End Class
