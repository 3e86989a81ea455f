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
        Me.FirstButton = New System.Windows.Forms.Button()
        Me.SecondButton = New System.Windows.Forms.Button()
        Me.ConfigureButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'FirstButton
        '
        Me.FirstButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FirstButton.Location = New System.Drawing.Point(12, 47)
        Me.FirstButton.Name = "PasteUiaButton"
        Me.FirstButton.Size = New System.Drawing.Size(217, 29)
        Me.FirstButton.TabIndex = 0
        Me.FirstButton.Text = "New Paste To UI"
        Me.FirstButton.UseVisualStyleBackColor = True
        '
        'SecondButton
        '
        Me.SecondButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SecondButton.Location = New System.Drawing.Point(12, 12)
        Me.SecondButton.Name = "AjsToUiaButton"
        Me.SecondButton.Size = New System.Drawing.Size(217, 29)
        Me.SecondButton.TabIndex = 1
        Me.SecondButton.Text = "Cross Platform To UI"
        Me.SecondButton.UseVisualStyleBackColor = True
        '
        'ConfigureButton
        '
        Me.ConfigureButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConfigureButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConfigureButton.Location = New System.Drawing.Point(12, 105)
        Me.ConfigureButton.Name = "CaptureButton"
        Me.ConfigureButton.Size = New System.Drawing.Size(217, 29)
        Me.ConfigureButton.TabIndex = 2
        Me.ConfigureButton.Text = "Capture / Animation Mode"
        Me.ConfigureButton.UseVisualStyleBackColor = True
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
        'EnableCheckBox
        '
        Me.EnableCheckBox.AutoSize = True
        Me.EnableCheckBox.Checked = True
        Me.EnableCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.EnableCheckBox.Location = New System.Drawing.Point(12, 82)
        Me.EnableCheckBox.Name = "CheckBox1"
        Me.EnableCheckBox.Size = New System.Drawing.Size(221, 17)
        Me.EnableCheckBox.TabIndex = 4
        Me.EnableCheckBox.Text = "ASYNC Load, Check snippet before proceed"
        Me.EnableCheckBox.UseVisualStyleBackColor = True
        '
        'OptionsDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(241, 181)
        Me.Controls.Add(Me.EnableCheckBox)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ConfigureButton)
        Me.Controls.Add(Me.SecondButton)
        Me.Controls.Add(Me.FirstButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "w"
        Me.Text = "Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents FirstButton As Button
    Friend WithEvents SecondButton As Button
    Friend WithEvents ConfigureButton As Button
    Friend WithEvents OkButton As Button
    Friend WithEvents EnableCheckBox As CheckBox
End Class
