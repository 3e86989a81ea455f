<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial NotInheritable Class SettingsForm2
    Inherits System.Windows.Forms.Form

    'Dialog reimplementiert den Löschmethode, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsForm2))
        Me.MainTabs = New System.Windows.Forms.TabControl()
        Me.SettingsPage = New System.Windows.Forms.TabPage()
        Me.LoadButton = New System.Windows.Forms.Button()
        Me.RowsPanel = New System.Windows.Forms.Panel()
        Me.PathTextBox = New System.Windows.Forms.TextBox()
        Me.PathLabel = New System.Windows.Forms.Label()
        Me.DisplayPage = New System.Windows.Forms.TabPage()
        Me.ExtrasCheckBox = New System.Windows.Forms.CheckBox()
        Me.EnableExtrasCheckBox = New System.Windows.Forms.CheckBox()
        Me.UncheckAllButton = New System.Windows.Forms.Button()
        Me.CheckAllButton = New System.Windows.Forms.Button()
        Me.ExportButton = New System.Windows.Forms.Button()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.ModeLabel = New System.Windows.Forms.Label()
        Me.FontPicker = New System.Windows.Forms.FontDialog()
        Me.ColorPicker = New System.Windows.Forms.ColorDialog()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SaveDialog = New System.Windows.Forms.SaveFileDialog()
        Me.OpenDialog = New System.Windows.Forms.OpenFileDialog()
        Me.LoadingLabel = New System.Windows.Forms.Label()
        Me.LegendPanel = New System.Windows.Forms.Panel()
        Me.GreenSwatch = New System.Windows.Forms.Panel()
        Me.RedSwatch = New System.Windows.Forms.Panel()
        Me.AppliedLegendLabel = New System.Windows.Forms.Label()
        Me.SavedLegendLabel = New System.Windows.Forms.Label()
        Me.MainTabs.SuspendLayout()
        Me.SettingsPage.SuspendLayout()
        Me.DisplayPage.SuspendLayout()
        Me.LegendPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainTabs
        '
        Me.MainTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainTabs.Controls.Add(Me.SettingsPage)
        Me.MainTabs.Controls.Add(Me.DisplayPage)
        Me.MainTabs.Location = New System.Drawing.Point(12, 12)
        Me.MainTabs.Name = "MainTabs"
        Me.MainTabs.SelectedIndex = 0
        Me.MainTabs.Size = New System.Drawing.Size(463, 314)
        Me.MainTabs.TabIndex = 0
        '
        'SettingsPage
        '
        Me.SettingsPage.AutoScroll = True
        Me.SettingsPage.Controls.Add(Me.LegendPanel)
        Me.SettingsPage.Controls.Add(Me.LoadingLabel)
        Me.SettingsPage.Controls.Add(Me.LoadButton)
        Me.SettingsPage.Controls.Add(Me.RowsPanel)
        Me.SettingsPage.Controls.Add(Me.PathTextBox)
        Me.SettingsPage.Controls.Add(Me.PathLabel)
        Me.SettingsPage.Location = New System.Drawing.Point(4, 22)
        Me.SettingsPage.Name = "SettingsPage"
        Me.SettingsPage.Padding = New System.Windows.Forms.Padding(3)
        Me.SettingsPage.Size = New System.Drawing.Size(455, 288)
        Me.SettingsPage.TabIndex = 0
        Me.SettingsPage.Text = ""
        Me.SettingsPage.UseVisualStyleBackColor = True
        '
        'LoadButton
        '
        Me.LoadButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LoadButton.Enabled = False
        Me.LoadButton.Location = New System.Drawing.Point(297, 34)
        Me.LoadButton.Name = "LoadButton"
        Me.LoadButton.Size = New System.Drawing.Size(151, 23)
        Me.LoadButton.TabIndex = 0
        Me.LoadButton.Text = ""
        Me.LoadButton.UseVisualStyleBackColor = True
        '
        'RowsPanel
        '
        Me.RowsPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RowsPanel.AutoScroll = True
        Me.RowsPanel.Location = New System.Drawing.Point(0, 63)
        Me.RowsPanel.Name = "RowsPanel"
        Me.RowsPanel.Size = New System.Drawing.Size(455, 225)
        Me.RowsPanel.TabIndex = 3
        '
        'PathTextBox
        '
        Me.PathTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PathTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.PathTextBox.Location = New System.Drawing.Point(47, 8)
        Me.PathTextBox.Name = "PathTextBox"
        Me.PathTextBox.ReadOnly = True
        Me.PathTextBox.Size = New System.Drawing.Size(402, 20)
        Me.PathTextBox.TabIndex = 2
        '
        'PathLabel
        '
        Me.PathLabel.AutoSize = True
        Me.PathLabel.Location = New System.Drawing.Point(6, 11)
        Me.PathLabel.Name = "PathLabel"
        Me.PathLabel.Size = New System.Drawing.Size(35, 13)
        Me.PathLabel.TabIndex = 1
        Me.PathLabel.Text = ""
        '
        'DisplayPage
        '
        Me.DisplayPage.AutoScroll = True
        Me.DisplayPage.Controls.Add(Me.ExtrasCheckBox)
        Me.DisplayPage.Controls.Add(Me.EnableExtrasCheckBox)
        Me.DisplayPage.Controls.Add(Me.UncheckAllButton)
        Me.DisplayPage.Controls.Add(Me.CheckAllButton)
        Me.DisplayPage.Controls.Add(Me.ExportButton)
        Me.DisplayPage.Controls.Add(Me.DescriptionLabel)
        Me.DisplayPage.Location = New System.Drawing.Point(4, 22)
        Me.DisplayPage.Name = "DisplayPage"
        Me.DisplayPage.Padding = New System.Windows.Forms.Padding(3)
        Me.DisplayPage.Size = New System.Drawing.Size(455, 288)
        Me.DisplayPage.TabIndex = 1
        Me.DisplayPage.Tag = ""
        Me.DisplayPage.Text = ""
        Me.DisplayPage.UseVisualStyleBackColor = True
        '
        'ExtrasCheckBox
        '
        Me.ExtrasCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExtrasCheckBox.AutoSize = True
        Me.ExtrasCheckBox.Enabled = False
        Me.ExtrasCheckBox.Location = New System.Drawing.Point(357, 78)
        Me.ExtrasCheckBox.Name = "ExtrasCheckBox"
        Me.ExtrasCheckBox.Size = New System.Drawing.Size(91, 17)
        Me.ExtrasCheckBox.TabIndex = 5
        Me.ExtrasCheckBox.Text = ""
        Me.HelpToolTip.SetToolTip(Me.ExtrasCheckBox, "")
        Me.ExtrasCheckBox.UseVisualStyleBackColor = True
        '
        'EnableExtrasCheckBox
        '
        Me.EnableExtrasCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EnableExtrasCheckBox.AutoSize = True
        Me.EnableExtrasCheckBox.Location = New System.Drawing.Point(357, 32)
        Me.EnableExtrasCheckBox.Name = "EnableExtrasCheckBox"
        Me.EnableExtrasCheckBox.Size = New System.Drawing.Size(92, 43)
        Me.EnableExtrasCheckBox.TabIndex = 4
        Me.EnableExtrasCheckBox.Text = ""
        Me.HelpToolTip.SetToolTip(Me.EnableExtrasCheckBox, "")
        Me.EnableExtrasCheckBox.UseVisualStyleBackColor = True
        '
        'UncheckAllButton
        '
        Me.UncheckAllButton.Location = New System.Drawing.Point(112, 74)
        Me.UncheckAllButton.Name = "SelectAllButton"
        Me.UncheckAllButton.Size = New System.Drawing.Size(100, 23)
        Me.UncheckAllButton.TabIndex = 3
        Me.UncheckAllButton.Text = ""
        Me.UncheckAllButton.UseVisualStyleBackColor = True
        '
        'CheckAllButton
        '
        Me.CheckAllButton.Location = New System.Drawing.Point(6, 74)
        Me.CheckAllButton.Name = "CheckAllButton"
        Me.CheckAllButton.Size = New System.Drawing.Size(100, 23)
        Me.CheckAllButton.TabIndex = 2
        Me.CheckAllButton.Tag = "1"
        Me.CheckAllButton.Text = ""
        Me.CheckAllButton.UseVisualStyleBackColor = True
        '
        'ExportButton
        '
        Me.ExportButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExportButton.Location = New System.Drawing.Point(359, 6)
        Me.ExportButton.Name = "ExportButton"
        Me.ExportButton.Size = New System.Drawing.Size(90, 23)
        Me.ExportButton.TabIndex = 0
        Me.ExportButton.Text = ""
        Me.ExportButton.UseVisualStyleBackColor = True
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(3, 6)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(312, 65)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.Text = resources.GetString("DescriptionLabel.Text")
        '
        'ModeLabel
        '
        Me.ModeLabel.AutoSize = True
        Me.ModeLabel.Location = New System.Drawing.Point(150, 17)
        Me.ModeLabel.Name = "ModeLabel"
        Me.ModeLabel.Size = New System.Drawing.Size(99, 13)
        Me.ModeLabel.TabIndex = 1
        Me.ModeLabel.Text = ""
        '
        'FontPicker
        '
        Me.FontPicker.ShowColor = True
        '
        'ColorPicker
        '
        Me.ColorPicker.AnyColor = True
        '
        'SaveDialog
        '
        Me.SaveDialog.Filter = ""
        Me.SaveDialog.Title = ""
        '
        'OpenDialog
        '
        Me.OpenDialog.FileName = ""
        Me.OpenDialog.Filter = ""
        '
        'LoadingLabel
        '
        Me.LoadingLabel.AutoSize = True
        Me.LoadingLabel.Location = New System.Drawing.Point(6, 39)
        Me.LoadingLabel.Name = "LoadingLabel"
        Me.LoadingLabel.Size = New System.Drawing.Size(72, 13)
        Me.LoadingLabel.TabIndex = 4
        Me.LoadingLabel.Text = ""
        Me.LoadingLabel.Visible = False
        '
        'LegendPanel
        '
        Me.LegendPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LegendPanel.Controls.Add(Me.SavedLegendLabel)
        Me.LegendPanel.Controls.Add(Me.AppliedLegendLabel)
        Me.LegendPanel.Controls.Add(Me.RedSwatch)
        Me.LegendPanel.Controls.Add(Me.GreenSwatch)
        Me.LegendPanel.Location = New System.Drawing.Point(93, 29)
        Me.LegendPanel.Name = "LegendPanel"
        Me.LegendPanel.Size = New System.Drawing.Size(200, 33)
        Me.LegendPanel.TabIndex = 5
        Me.LegendPanel.Visible = False
        '
        'GreenSwatch
        '
        Me.GreenSwatch.BackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(200, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(200, Byte), Integer))
        Me.GreenSwatch.Location = New System.Drawing.Point(3, 1)
        Me.GreenSwatch.Name = "GreenSwatch"
        Me.GreenSwatch.Size = New System.Drawing.Size(41, 15)
        Me.GreenSwatch.TabIndex = 0
        '
        'RedSwatch
        '
        Me.RedSwatch.BackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(200, Byte), Integer), CType(CType(200, Byte), Integer))
        Me.RedSwatch.Location = New System.Drawing.Point(3, 17)
        Me.RedSwatch.Name = "RedSwatch"
        Me.RedSwatch.Size = New System.Drawing.Size(41, 15)
        Me.RedSwatch.TabIndex = 1
        '
        'AppliedLegendLabel
        '
        Me.AppliedLegendLabel.AutoSize = True
        Me.AppliedLegendLabel.Location = New System.Drawing.Point(45, 2)
        Me.AppliedLegendLabel.Name = "AppliedLegendLabel"
        Me.AppliedLegendLabel.Size = New System.Drawing.Size(154, 13)
        Me.AppliedLegendLabel.TabIndex = 2
        Me.AppliedLegendLabel.Text = ""
        '
        'SavedLegendLabel
        '
        Me.SavedLegendLabel.AutoSize = True
        Me.SavedLegendLabel.Location = New System.Drawing.Point(45, 18)
        Me.SavedLegendLabel.Name = "SavedLegendLabel"
        Me.SavedLegendLabel.Size = New System.Drawing.Size(111, 13)
        Me.SavedLegendLabel.TabIndex = 3
        Me.SavedLegendLabel.Text = ""
        '
        'SettingsForm2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(487, 338)
        Me.Controls.Add(Me.ModeLabel)
        Me.Controls.Add(Me.MainTabs)
        Me.Name = "SettingsForm2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = ""
        Me.MainTabs.ResumeLayout(False)
        Me.SettingsPage.ResumeLayout(False)
        Me.SettingsPage.PerformLayout()
        Me.DisplayPage.ResumeLayout(False)
        Me.DisplayPage.PerformLayout()
        Me.LegendPanel.ResumeLayout(False)
        Me.LegendPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MainTabs As TabControl
    Friend WithEvents SettingsPage As TabPage
    Friend WithEvents DisplayPage As TabPage
    Friend WithEvents ModeLabel As Label
    Friend WithEvents FontPicker As FontDialog
    Friend WithEvents ColorPicker As ColorDialog
    Friend WithEvents HelpToolTip As ToolTip
    Friend WithEvents ExportButton As Button
    Friend WithEvents DescriptionLabel As Label
    Friend WithEvents UncheckAllButton As Button
    Friend WithEvents CheckAllButton As Button
    Friend WithEvents SaveDialog As SaveFileDialog
    Friend WithEvents EnableExtrasCheckBox As CheckBox
    Friend WithEvents ExtrasCheckBox As CheckBox
    Friend WithEvents PathTextBox As TextBox
    Friend WithEvents PathLabel As Label
    Friend WithEvents LoadButton As Button
    Friend WithEvents OpenDialog As OpenFileDialog
    Friend WithEvents RowsPanel As Panel
    Friend WithEvents LoadingLabel As Label
    Friend WithEvents LegendPanel As Panel
    Friend WithEvents RedSwatch As Panel
    Friend WithEvents GreenSwatch As Panel
    Friend WithEvents SavedLegendLabel As Label
    Friend WithEvents AppliedLegendLabel As Label
End Class
