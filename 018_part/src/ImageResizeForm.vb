Public NotInheritable Class ImageResizeForm
	Private Sub ImageResizeForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		'Fetch current image
		PreviewBox.Image = My.Forms.EditorForm.PropPictureBox1.Image
		Dim Img As Bitmap = PreviewBox.Image
		'Set Control and Images Size to image size
		PreviewBox.Size = Img.Size
		OrigImgSize = Img.Size
		OrigAspectRatio = OrigImgSize.Width / OrigImgSize.Height
		'Set Image info
		SetNumericValue(1, OrigImgSize.Width)
		SetNumericValue(2, OrigImgSize.Height)
		SetNumericValue(3, 100)
		SetNumericValue(4, 100)
		SetNumericValue(5, CSng((Img.Width / Img.HorizontalResolution * 2.54F)))
		SetNumericValue(6, CSng((Img.Height / Img.VerticalResolution * 2.54F)))
		SetNumericValue(7, Img.HorizontalResolution)
		SetNumericValue(8, Img.VerticalResolution)
		AllowResolutionEdit = True
	End Sub
	'Variables
	Dim MaintainAspectRatio As Boolean = True
	Dim OrigAspectRatio As Double
	Dim OrigImgSize As Size
	Dim AllowUpdate As Boolean = True
	Dim AllowResolutionEdit As Boolean = False
	Dim ChangeResolution As Boolean = False
	Public Sub SetNumericValue(ByVal Control As Integer, ByVal Value As Single)
		AllowUpdate = False
		Dim CurrentControl As NumericUpDown
		Select Case Control
			Case 1
				CurrentControl = PixelWidthBox
			Case 2
				CurrentControl = PixelHeightBox
			Case 3
				CurrentControl = PercentWidthBox
			Case 4
				CurrentControl = PercentHeightBox
			Case 5
				CurrentControl = InchWidthBox
			Case 6
				CurrentControl = InchHeightBox
			Case 7
				CurrentControl = DpiXBox
			Case Else
				CurrentControl = DpiYBox
		End Select
		If Value > Convert.ToSingle(CurrentControl.Maximum) Then CurrentControl.Maximum = Value
		Dim Min As Single = 1
		If CurrentControl.Name.Contains("Inch") Then Min = 0.01
		If Value < Min Then Value = Min
		CurrentControl.Value = Value
		AllowUpdate = True
	End Sub
	Private Sub PxChangeUpdate(ByVal sender As Object, ByVal e As EventArgs) Handles PixelWidthBox.KeyUp, PixelWidthBox.ValueChanged, PixelHeightBox.KeyUp, PixelHeightBox.ValueChanged
		If PixelRadio.Checked And AllowUpdate Then
			If MaintainAspectRatio Then
				If sender.Equals(PixelWidthBox) Then
					SetNumericValue(2, PixelWidthBox.Value / OrigAspectRatio)
				Else
					SetNumericValue(1, PixelHeightBox.Value * OrigAspectRatio)
				End If
			End If

			ApplyImageSize()
			SetNumericValue(3, PreviewBox.Width / OrigImgSize.Width * 100)
			SetNumericValue(4, PreviewBox.Height / OrigImgSize.Height * 100)
			SetNumericValue(5, (PixelWidthBox.Value / DpiXBox.Value) * 2.54F)
			SetNumericValue(6, (PixelHeightBox.Value / DpiYBox.Value) * 2.54F)
		End If
		ApplyImageSize()
	End Sub
	Private Sub PctChangeUpdate(ByVal sender As Object, ByVal e As EventArgs) Handles PercentHeightBox.KeyUp, PercentHeightBox.ValueChanged, PercentWidthBox.KeyUp, PercentWidthBox.ValueChanged
		If PercentRadio.Checked And AllowUpdate Then
			If MaintainAspectRatio Then
				If sender.Equals(PercentWidthBox) Then
					SetNumericValue(4, PercentWidthBox.Value)
				Else
					SetNumericValue(3, PercentHeightBox.Value)
				End If
			End If
			ApplyImageSize()
			SetNumericValue(1, PreviewBox.Width)
			SetNumericValue(2, PreviewBox.Height)
			SetNumericValue(5, (CDec(PreviewBox.Width) / DpiXBox.Value) * 2.54F)
			SetNumericValue(6, (CDec(PreviewBox.Height) / DpiYBox.Value) * 2.54F)
		End If
		ApplyImageSize()
	End Sub
	Private Sub InchChangeUpdate(ByVal sender As Object, ByVal e As EventArgs) Handles InchHeightBox.KeyUp, InchHeightBox.ValueChanged, InchWidthBox.KeyUp, InchWidthBox.ValueChanged
		If InchRadio.Checked And AllowUpdate Then
			ApplyImageSize()
			If MaintainAspectRatio Then
				If sender.Equals(InchWidthBox) Then
					SetNumericValue(6, InchWidthBox.Value / OrigAspectRatio)
				Else
					SetNumericValue(5, InchHeightBox.Value * OrigAspectRatio)
				End If
			End If
			SetNumericValue(1, PreviewBox.Width)
			SetNumericValue(2, PreviewBox.Height)
			SetNumericValue(3, PreviewBox.Width / OrigImgSize.Width * 100)
			SetNumericValue(4, PreviewBox.Height / OrigImgSize.Height * 100)
		End If
		ApplyImageSize()
	End Sub
	Private Sub ImageResolutionUpdate(ByVal sender As Object, e As EventArgs) Handles DpiXBox.KeyUp, DpiXBox.ValueChanged, DpiYBox.KeyUp, DpiYBox.ValueChanged
		If Not (AllowResolutionEdit And AllowUpdate) Then Exit Sub
		ChangeResolution = True
		Dim CurrentImage As Bitmap = PreviewBox.Image
		If MaintainAspectRatio Then
			If sender.Equals(DpiXBox) Then
				SetNumericValue(8, DpiXBox.Value)
			Else
				SetNumericValue(7, DpiYBox.Value)
			End If
		End If

		CurrentImage.SetResolution(DpiXBox.Value, DpiYBox.Value)

		SetNumericValue(5, (PixelWidthBox.Value / DpiXBox.Value) * 2.54F)
		SetNumericValue(6, (PixelHeightBox.Value / DpiYBox.Value) * 2.54F)

		ApplyImageSize()
		ChangeResolution = False
	End Sub

	'Methods
	Public Sub ApplyImageSize()
		If PixelRadio.Checked Then
			PreviewBox.Width = PixelWidthBox.Value
			PreviewBox.Height = PixelHeightBox.Value
		ElseIf PercentRadio.Checked Then
			PreviewBox.Width = PercentWidthBox.Value / 100 * OrigImgSize.Width
			PreviewBox.Height = PercentHeightBox.Value / 100 * OrigImgSize.Height
		ElseIf InchRadio.Checked Or ChangeResolution Then
			PreviewBox.Width = InchWidthBox.Value / 2.54F * DpiXBox.Value
			PreviewBox.Height = InchHeightBox.Value / 2.54F * DpiYBox.Value
		End If
		PreviewBox.Refresh()
	End Sub

	'Event Handlers
	Private Sub Confirm(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
		My.Forms.EditorForm.EndImageModChange(PreviewBox.Width, PreviewBox.Height, PreviewBox.Image.HorizontalResolution, PreviewBox.Image.VerticalResolution)
		Me.Close()
	End Sub
	Private Sub Cancel(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click
		Me.Close()
	End Sub
	Private Sub KeepAspectCheck_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles KeepAspectCheck.CheckedChanged
		MaintainAspectRatio = KeepAspectCheck.Checked
	End Sub
	Private Sub Groupenable(ByVal sender As Object, e As EventArgs) Handles PercentRadio.CheckedChanged, PixelRadio.CheckedChanged, InchRadio.CheckedChanged
		PercentGroup.Enabled = PercentRadio.Checked
		PixelGroup.Enabled = PixelRadio.Checked
		InchGroup.Enabled = InchRadio.Checked()
	End Sub
End Class
