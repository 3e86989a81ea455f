<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsDialog
    Inherits System.Windows.Forms.Form

    '窗体重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意:  以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PasteUiaButton = New System.Windows.Forms.Button()
        Me.AjsToUiaButton = New System.Windows.Forms.Button()
        Me.CaptureButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CheckSnippetCheckBox = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'PasteUiaButton
        '
        Me.PasteUiaButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PasteUiaButton.Location = New System.Drawing.Point(12, 47)
        Me.PasteUiaButton.Name = "PasteUiaButton"
        Me.PasteUiaButton.Size = New System.Drawing.Size(217, 29)
        Me.PasteUiaButton.TabIndex = 0
        Me.PasteUiaButton.Text = "New Paste To UI"
        Me.PasteUiaButton.UseVisualStyleBackColor = True
        '
        'AjsToUiaButton
        '
        Me.AjsToUiaButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AjsToUiaButton.Location = New System.Drawing.Point(12, 12)
        Me.AjsToUiaButton.Name = "AjsToUiaButton"
        Me.AjsToUiaButton.Size = New System.Drawing.Size(217, 29)
        Me.AjsToUiaButton.TabIndex = 1
        Me.AjsToUiaButton.Text = "Cross Platform To UI"
        Me.AjsToUiaButton.UseVisualStyleBackColor = True
        '
        'CaptureButton
        '
        Me.CaptureButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CaptureButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptureButton.Location = New System.Drawing.Point(12, 105)
        Me.CaptureButton.Name = "CaptureButton"
        Me.CaptureButton.Size = New System.Drawing.Size(217, 29)
        Me.CaptureButton.TabIndex = 2
        Me.CaptureButton.Text = "Capture / Animation Mode"
        Me.CaptureButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OkButton.Location = New System.Drawing.Point(12, 140)
        Me.OkButton.Name = "StartProlicuButton"
        Me.OkButton.Size = New System.Drawing.Size(217, 29)
        Me.OkButton.TabIndex = 3
        Me.OkButton.Text = "Start Prolicu UI Editor"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CheckSnippetCheckBox
        '
        Me.CheckSnippetCheckBox.AutoSize = True
        Me.CheckSnippetCheckBox.Checked = True
        Me.CheckSnippetCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckSnippetCheckBox.Location = New System.Drawing.Point(12, 82)
        Me.CheckSnippetCheckBox.Name = "CheckBox1"
        Me.CheckSnippetCheckBox.Size = New System.Drawing.Size(221, 17)
        Me.CheckSnippetCheckBox.TabIndex = 4
        Me.CheckSnippetCheckBox.Text = "ASYNC Load, Check snippet before proceed"
        Me.CheckSnippetCheckBox.UseVisualStyleBackColor = True
        '
        'OptionsDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(241, 181)
        Me.Controls.Add(Me.CheckSnippetCheckBox)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CaptureButton)
        Me.Controls.Add(Me.AjsToUiaButton)
        Me.Controls.Add(Me.PasteUiaButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "w"
        Me.Text = "Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PasteUiaButton As Button
    Friend WithEvents AjsToUiaButton As Button
    Friend WithEvents CaptureButton As Button
    Friend WithEvents OkButton As Button
    Friend WithEvents CheckSnippetCheckBox As CheckBox
End Class
