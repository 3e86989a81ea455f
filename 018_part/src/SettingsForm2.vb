Imports System.Configuration
Imports System.IO
Imports System.Text
Imports System.Xml

Public Class SettingsForm2

    Private doDefaults As Boolean = False
    Private configXml As String = String.Empty

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub SettingsForm2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.MinimumSize = New System.Drawing.Size(Me.Width, Me.Height)

            Dim y As Integer = 103
            For Each prop As String In ConfigFormLoader.LabelPairs.Keys
                Dim info As String() = ConfigFormLoader.LabelPairs(prop)
                Dim value As Object = My.Settings(prop)
                Dim sp As SettingsPropertyValue = My.Settings.PropertyValues(prop)
                Dim myType As Type = sp.Property.PropertyType

                Dim chk As New CheckBox
                chk.Name = "Check_" + prop
                chk.Location = New System.Drawing.Point(6, y)
                chk.Checked = True
                chk.Text = info(0)
                chk.Width = 200
                chk.Tag = prop
                Me.DisplayPage.Controls.Add(chk)
                HelpToolTip.SetToolTip(chk, info(1))

                If myType.Equals(GetType(String)) Then
                    Dim ctrl As New System.Windows.Forms.TextBox
                    ctrl.Name = "Control_" + prop
                    ctrl.Location = New System.Drawing.Point(206, y)
                    ctrl.Text = CType(value, String)
                    Me.DisplayPage.Controls.Add(ctrl)
                    HelpToolTip.SetToolTip(ctrl, "Default value: " & sp.Property.DefaultValue & ".")
                ElseIf myType.Equals(GetType(Boolean)) Then
                    Dim ctrl As New System.Windows.Forms.ComboBox
                    ctrl.Name = "Control_" + prop
                    ctrl.Location = New System.Drawing.Point(206, y)
                    ctrl.Items.AddRange(New String() {"True", "False"})
                    ctrl.SelectedIndex = If(CBool(sp.PropertyValue), 0, 1)
                    ctrl.DropDownStyle = ComboBoxStyle.DropDownList
                    Me.DisplayPage.Controls.Add(ctrl)
                    HelpToolTip.SetToolTip(ctrl, "Default value: " + sp.Property.DefaultValue.ToString() + ".")
                ElseIf myType.Equals(GetType(Integer)) Then
                    Dim isListRule As Boolean = False
                    If ConfigFormLoader.RangeRules.ContainsKey(prop) AndAlso ConfigFormLoader.RangeRules(prop)(1).GetType().Equals(GetType(String)) Then
                        isListRule = True
                    End If

                    If isListRule Then
                        Dim ctrl As New System.Windows.Forms.ComboBox
                        ctrl.Name = "Control_" + prop
                        ctrl.Location = New System.Drawing.Point(206, y)
                        For i As Integer = 1 To ConfigFormLoader.RangeRules(prop).Length - 1
                            ctrl.Items.Add(ConfigFormLoader.RangeRules(prop)(i))
                        Next
                        ctrl.SelectedIndex = CInt(sp.PropertyValue - ConfigFormLoader.RangeRules(prop)(0))
                        ctrl.DropDownStyle = ComboBoxStyle.DropDownList
                        Me.DisplayPage.Controls.Add(ctrl)
                    Else
                        Dim ctrl As New System.Windows.Forms.NumericUpDown
                        ctrl.Name = "Control_" + prop
                        ctrl.Location = New System.Drawing.Point(206, y)
                        If ConfigFormLoader.RangeRules.ContainsKey(prop) AndAlso ConfigFormLoader.RangeRules(prop)(1).GetType().Equals(GetType(Integer)) Then
                            ctrl.Minimum = ConfigFormLoader.RangeRules(prop)(0)
                            ctrl.Maximum = ConfigFormLoader.RangeRules(prop)(1)
                        End If
                        ctrl.Value = CDec(sp.PropertyValue)
                        Me.DisplayPage.Controls.Add(ctrl)
                    End If
                ElseIf myType.Equals(GetType(Color)) Then
                    Dim ctrl As New System.Windows.Forms.Panel
                    ctrl.Name = "Control_" + prop
                    ctrl.Location = New System.Drawing.Point(206, y)
                    ctrl.BackColor = If(CType(sp.PropertyValue, Color?), System.Drawing.Color.Aqua)
                    ctrl.BorderStyle = BorderStyle.FixedSingle
                    ctrl.Height = 20 'to match the other controls
                    Me.DisplayPage.Controls.Add(ctrl)
                    AddHandler ctrl.Click, AddressOf Panel_Click
                ElseIf myType.Equals(GetType(Font)) Then
                    Dim ctrl As New System.Windows.Forms.TextBox
                    ctrl.Name = "Control_" + prop
                    ctrl.Location = New System.Drawing.Point(206, y)
                    ctrl.Text = ""
                    ctrl.AutoSize = False
                    ctrl.Font = sp.PropertyValue
                    ctrl.ReadOnly = True
                    ctrl.BackColor = System.Drawing.Color.White
                    Me.DisplayPage.Controls.Add(ctrl)
                    AddHandler ctrl.Click, AddressOf Font_Click
                End If

                Dim generalControl As Control = Me.DisplayPage.Controls("Control_" + prop)
                generalControl.Tag = prop
                generalControl.Width = 147 'field width
                generalControl.Anchor = AnchorStyles.Right Or AnchorStyles.Left Or AnchorStyles.Top
                HelpToolTip.SetToolTip(generalControl, "Default value: " + sp.Property.DefaultValue.ToString() + ".")

                Dim btn As New System.Windows.Forms.Button
                btn.Name = "bDefault_" + prop
                btn.Location = New System.Drawing.Point(359, y)
                btn.Text = "Default"
                btn.Width = 90
                btn.Tag = prop
                btn.Anchor = AnchorStyles.Top Or AnchorStyles.Right 'to keep in view
                Me.DisplayPage.Controls.Add(btn)
                AddHandler btn.Click, AddressOf DefaultButton_Click
                HelpToolTip.SetToolTip(btn, "Set the default value for this property.")
                y += 23
            Next

            doDefaults = True
        Catch ex As Exception
            MsgBox("Error opening configuration file: " + ex.Message + vbCrLf + ex.ToString())
        End Try
    End Sub

    Private Sub SettingsForm2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        My.Forms.EditorForm.Enabled = True
        My.Forms.EditorForm.CancelSnip()
    End Sub

    Private Sub MainTabs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles MainTabs.SelectedIndexChanged
        ModeLabel.Text = "Application started as " & IIf(MainTabs.SelectedIndex = 0, "project.", "snippet tool.")
    End Sub

    Private Sub Panel_Click(sender As Panel, e As EventArgs)
        ColorPicker.Color = sender.BackColor
        If ColorPicker.ShowDialog() = DialogResult.OK Then
            sender.BackColor = ColorPicker.Color
        End If
    End Sub

    Private Sub Font_Click(sender As TextBox, e As EventArgs)
        FontPicker.Font = sender.Font
        If FontPicker.ShowDialog() = DialogResult.OK Then
            sender.Font = FontPicker.Font
        End If
    End Sub

    Private Sub DefaultButton_Click(sender As Button, e As EventArgs)
        Try
            Dim prop As String = CStr(sender.Tag)
            Dim sp As SettingsProperty = My.Settings.Properties(prop)
            Dim myType As Type = sp.PropertyType
            Dim control As Control = Me.DisplayPage.Controls.Item("Control_" + prop)
            If myType.Equals(GetType(String)) Then
                control.Text = sp.DefaultValue
            ElseIf myType.Equals(GetType(Boolean)) Then
                CType(control, ComboBox).SelectedIndex = CInt(IIf(sp.DefaultValue = "True", 0, 1))
            ElseIf myType.Equals(GetType(Integer)) Then
                If control.GetType().Equals(GetType(NumericUpDown)) Then
                    CType(control, NumericUpDown).Value = CInt(sp.DefaultValue)
                Else
                    CType(control, ComboBox).SelectedIndex = CInt(sp.DefaultValue) - ConfigFormLoader.RangeRules(prop)(0)
                End If
            ElseIf myType.Equals(GetType(Color)) Then
                Dim col As New System.Drawing.ColorConverter
                Try
                    control.BackColor = If(CType(col.ConvertFromString(sp.DefaultValue), Color?), System.Drawing.Color.Aqua)
                Catch
                    Dim c As String() = CType(sp.DefaultValue.Split(","), String())
                    control.BackColor = If(c.Length = 3, System.Drawing.Color.FromArgb(CInt(c(0)), CInt(c(1)), CInt(c(2))), System.Drawing.Color.FromArgb(CInt(c(0)), CInt(c(1)), CInt(c(2)), CInt(c(3))))
                End Try
            ElseIf myType.Equals(GetType(Font)) Then
                Dim fc As New System.Drawing.FontConverter
                control.Font = CType(fc.ConvertFromString(sp.DefaultValue), System.Drawing.Font)
            End If
        Catch
            MsgBox("Error setting property field to default.")
        End Try
    End Sub

    Private Sub CheckAllButtons_Click(sender As Button, e As EventArgs) Handles UncheckAllButton.Click, CheckAllButton.Click
        SetAllChecked(sender.Tag = "1")
    End Sub

    Public Sub SetAllChecked(defaultCheck As Boolean)
        'Protect from invalid cast exception by checking the name ...
        Try
            For Each e As Control In Me.DisplayPage.Controls
                If e.Name.StartsWith("Check_") Then
                    CType(e, CheckBox).Checked = defaultCheck
                End If
            Next
        Catch
            'Exceptions ignored
        End Try
    End Sub

    Private Sub ExportButton_Click(sender As Object, e As EventArgs) Handles ExportButton.Click
        If EnableExtrasCheckBox.Checked Then
            MsgBox("Note, if application part is selected, the application snippets will be opened automatically." + vbCrLf +
                   "Therefore, select 'No' in the saving window or the upload will not work.",
                   vbInformation, Nothing)
        End If

        SaveDialog.FileName = ""
        If SaveDialog.ShowDialog() = DialogResult.OK Then
            SaveConfigFile(SaveDialog.FileName)
        End If
    End Sub

    Public Sub SaveConfigFile(filename As String)
        Try
            Dim unicode As New UnicodeEncoding()
            Dim xw As New XmlTextWriter(filename, unicode)
            xw.Formatting = Formatting.Indented
            xw.Indentation = 2

            xw.WriteStartDocument()
            xw.WriteComment("Agility Snipping Tool config file")
            xw.WriteStartElement("configuration")
            xw.WriteAttributeString("markupStandardTab", EnableExtrasCheckBox.Checked)
            xw.WriteAttributeString("useTooltips", ExtrasCheckBox.Checked)

            For Each conf As String In ConfigFormLoader.LabelPairs.Keys
                If CType(Me.DisplayPage.Controls.Item("Check_" + conf), CheckBox).Checked Then
                    xw.WriteStartElement("Setting")
                    xw.WriteAttributeString("name", conf)
                    Dim myType As Type = My.Settings.Properties(conf).PropertyType
                    Dim valueControl As Control = Me.DisplayPage.Controls.Item("Control_" + conf)
                    If myType.Equals(GetType(String)) Then
                        xw.WriteAttributeString("value", valueControl.Text)
                    ElseIf myType.Equals(GetType(Boolean)) Then
                        xw.WriteAttributeString("value", CType(CType(valueControl, ComboBox).SelectedIndex = 0, String))
                    ElseIf myType.Equals(GetType(Integer)) Then
                        If valueControl.GetType().Equals(GetType(NumericUpDown)) Then
                            xw.WriteAttributeString("value", CType(CType(valueControl, NumericUpDown).Value, String))
                        Else
                            xw.WriteAttributeString("value", CType(CType(valueControl, ComboBox).SelectedIndex + ConfigFormLoader.RangeRules(conf)(0), String))
                        End If
                    ElseIf myType.Equals(GetType(Color)) Then
                        xw.WriteAttributeString("value", CType(valueControl.BackColor.ToArgb(), String)) 'to store transparency information
                    ElseIf myType.Equals(GetType(Font)) Then
                        Dim fc As New System.Drawing.FontConverter
                        xw.WriteAttributeString("value", fc.ConvertToString(valueControl.Font))
                    End If
                    xw.WriteEndElement()
                End If
            Next

            xw.WriteEndElement()
            xw.Close()
            MsgBox("Config file written to " + filename,
                   vbInformation, Nothing)
        Catch ex As Exception
            MsgBox("Error writing configuration file: " + ex.Message + vbCrLf + ex.ToString(),
                   MsgBoxStyle.Critical,
                   "Error")
        End Try
    End Sub

    Private Sub EnableExtrasCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles EnableExtrasCheckBox.CheckedChanged
        ExtrasCheckBox.Enabled = EnableExtrasCheckBox.Checked
        If Not EnableExtrasCheckBox.Checked Then
            ExtrasCheckBox.Checked = False
        End If
    End Sub

    Private Sub PathTextBox_Click(sender As Object, e As EventArgs) Handles PathTextBox.Click

        If Not (PathTextBox.BackColor = System.Drawing.Color.LightGray) Then
            If OpenDialog.ShowDialog() = DialogResult.OK Then
                LoadConfigFile(OpenDialog.FileName)
            End If
        End If
    End Sub

    Public Sub LoadConfigFile(filename As String)
        Try
            LoadButton.Enabled = False
            LoadingLabel.Visible = True
            LoadingLabel.Refresh()
            PathTextBox.BackColor = System.Drawing.Color.LightGray
            configXml = File.ReadAllText(filename)
            PathTextBox.Text = filename

            RowsPanel.Controls.Clear()
            LegendPanel.Visible = False

            Dim y As Integer = 2

            Dim reader As XmlTextReader = New XmlTextReader(New StringReader(configXml))
            reader.XmlResolver = Nothing
            While (reader.Read())
                If (reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "Setting" AndAlso ConfigFormLoader.LabelPairs.ContainsKey(reader.GetAttribute("name"))) Then
                    Dim lbl As New System.Windows.Forms.Label
                    lbl.Name = "Summary_" + reader.GetAttribute("name")
                    lbl.AutoSize = True
                    lbl.Text = ConfigFormLoader.LabelPairs(reader.GetAttribute("name"))(0) + " = " + reader.GetAttribute("value")
                    lbl.Location = New System.Drawing.Point(6, y)
                    y += 18
                    RowsPanel.Controls.Add(lbl) 'add to the controls
                    HelpToolTip.SetToolTip(lbl, ConfigFormLoader.LabelPairs(reader.GetAttribute("name"))(1))
                End If
            End While
            reader.Close()

            PathTextBox.BackColor = System.Drawing.Color.White
            LoadButton.Enabled = True
        Catch ex As Exception
            MsgBox("Error reading configuration file: " + ex.Message + vbCrLf + ex.ToString(),
                   MsgBoxStyle.Critical,
                   "Error")
        End Try
        LoadingLabel.Visible = False
    End Sub

    Private Sub LoadButton_Click(sender As Object, e As EventArgs) Handles LoadButton.Click

        LoadButton.Enabled = False
        LoadingLabel.Visible = True
        LoadingLabel.Refresh()
        PathTextBox.BackColor = System.Drawing.Color.LightGray

        ConfigFormLoader.LoadSettingsXml(configXml, True)

        PathTextBox.BackColor = System.Drawing.Color.White
        LoadingLabel.Visible = False
        LegendPanel.Visible = True

    End Sub

End Class
