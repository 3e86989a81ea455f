''' <summary>
''' Lets the user trace a freehand outline over the screen with the mouse and captures the enclosed
''' area as a bitmap. On load the translucent form copies its drawing options from My.Settings,
''' parks itself off screen, and FollowTimer then moves it onto MainWindow.zone_entiere. MouseDown
''' starts a fresh list of screen points, MouseMove appends to it and repaints, and OnPaint draws
''' the outline in client coordinates. MouseUp turns a large enough outline into a padded bounding
''' box for CaptureRegion, which copies the screen, fills everything outside the outline with a
''' background colour, hands the image to OverlayWindow and closes the form; _isCapturing blocks
''' further mouse input once capture begins.
''' </summary>
Public NotInheritable Class SnipOverlayForm

    ''' <summary>
    ''' Set by MouseMove once a point is recorded after MouseDown, so MouseUp can tell a drag from a
    ''' bare click.
    ''' </summary>
    Private bIsMouseDown As Boolean = False
    Public _isCapturing As Boolean = False
    ''' <summary>
    ''' Copies of the freehand settings read at load: preview fill, smoothed curve, margin in pixels
    ''' around the outline, and whether the margin rectangle is drawn.
    ''' </summary>
    Private vorschau As Boolean
    Private glatt As Boolean
    Private rand As Integer
    Private zeigrand As Boolean
    Private StartEndPoint As Point

    ''' <summary>
    ''' Outline points in screen coordinates; an empty list means no drag is in progress, which
    ''' MouseMove relies on.
    ''' </summary>
    Public _mousePoints As New List(Of Point)
    Private isPainting As Boolean = False
    ''' <summary>
    ''' Last outline box plus a 15-pixel margin; while its width is zero RefreshOverlay invalidates
    ''' the whole form.
    ''' </summary>
    Private updateRectangle As Rectangle


    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub SnipOverlayForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The form is placed off screen here and only moved into view when FollowTimer first
        ' ticks.
        My.Forms.res_frame.Close()

        'Aufnahmebereich auswählen
        Location = New Point(20000, 20000)



        're-draw when resized and use double buffering to prevent flickering
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or
                     ControlStyles.SupportsTransparentBackColor Or
                     ControlStyles.OptimizedDoubleBuffer, True)

        'Verstecke Bereichsauswahlform
        My.Forms.MainWindow.bIsSnippingActive = False


        My.Settings.showrect = False
        My.Forms.MainWindow.mtmr2.Enabled = True
        My.Forms.MainWindow.mtmr.Enabled = True
        vorschau = My.Settings.fhvorschau
        glatt = My.Settings.fhglatt
        rand = My.Settings.fhrand
        zeigrand = My.Settings.fhshowrand

        ' Sized to MainWindow.forme_interne so that, once placed at zone_entiere, it covers that
        ' area.
        Size = My.Forms.MainWindow.forme_interne

        Opacity = 0.65F '(1 nicht ganz durchsichtig 0 ganz durchsichtig)

        'Focus setzen
        ' Reading Handle forces the window handle to be created before it is passed on.
        SetForegroundWindow(Handle)
        ' The overlay is brought forward first, then MainWindow, so MainWindow ends up in front
        ' until a drag hides it.
        SetForegroundWindow(My.Forms.MainWindow.Handle)
        My.Forms.MainWindow.WindowState = FormWindowState.Normal
        StartEndPoint = My.Forms.MainWindow.Location
        ' FollowTimer fires once and positions the form; see FollowTimer_Tick.
        FollowTimer.Start()
    End Sub

    ''' <summary>
    ''' Win32 call that brings a window to the foreground; it returns nonzero on success.
    ''' </summary>
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Integer
    'click screen to start selection
    Private Sub SnipOverlayForm_MouseDown(sender As Object, e As EventArgs) Handles MyBase.MouseDown

        If _isCapturing = True Then
            Exit Sub
        End If

        _mousePoints.Clear()


        _mousePoints.Add(MousePosition)


        My.Forms.MainWindow.WindowState = FormWindowState.Normal
        Dim temp = My.Forms.MainWindow.Location

        ' MainWindow is moved far away before hiding, then given its old location while hidden, so
        ' a later Show puts it back where it was.
        My.Forms.MainWindow.Location = New Point(20000, 20000)
        My.Forms.MainWindow.Hide()

        My.Forms.MainWindow.Location = temp

    End Sub

    'mouse up
    Private Sub SnipOverlayForm_MouseUp(sender As Object, e As EventArgs) Handles MyBase.MouseUp

        ' Fewer than five points counts as a click, not an outline; the list is reset and
        ' MainWindow is shown again.
        If _mousePoints.Count > 4 Then

            Dim points() As Point = _mousePoints.ToArray
            Dim XMIN As Single = 20000
            Dim YMIN As Single = 20000

            Dim XMAX As Single = -20000
            Dim YMAX As Single = -20000

            For i As Integer = 0 To UBound(points)
                If points(i).X < XMIN Then XMIN = points(i).X
                If points(i).Y < YMIN Then YMIN = points(i).Y
                If points(i).X > XMAX Then XMAX = points(i).X
                If points(i).Y > YMAX Then YMAX = points(i).Y
            Next i

            Dim spanX As Single = XMAX - XMIN
            Dim spanY As Single = YMAX - YMIN

            ' Both spans must exceed one pixel, so a straight horizontal or vertical stroke does
            ' not start a capture.
            If spanX > 1 And spanY > 1 And bIsMouseDown Then
                ' The overlay shrinks to 1x1 and moves off screen so it is not part of the screen
                ' copy.
                Size = New Point(1, 1)

                Location = New Point(10000, 10000)
                _isCapturing = True
                ' The box grows by rand on every side; with XMIN 100, XMAX 300 and rand 5 the
                ' capture starts at x 95 with width 200 + 10 + 1 = 211.
                CaptureRegion(XMIN - rand, YMIN - rand, spanX + (2 * rand) + 1, spanY + (2 * rand) + 1)
            Else
                bIsMouseDown = False
                _mousePoints.Clear()
                RefreshOverlay()

                My.Forms.MainWindow.Show()

            End If
        Else
            bIsMouseDown = False
            _mousePoints.Clear()
            RefreshOverlay()
            My.Forms.MainWindow.Show()

        End If
    End Sub

    Public Sub CaptureRegion(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single)

        'Hier Rechteck generieren, Live-Bildchen beschneiden und Verzögerung einbauen!

        Dim LivePic As Bitmap = New Bitmap(CInt(w), CInt(h))
        Dim g As Graphics = Graphics.FromImage(LivePic)


        Dim temp As Point() = _mousePoints.ToArray
        If glatt Then
            'beschleunigt
            Dim templist As New List(Of Point)
            ' Thinning compares each point with the one just before it, not with the last kept
            ' point.
            Dim lastTemp As Point = _mousePoints(0)
            Dim iCount As Integer = 0
            templist.Add(_mousePoints(0))
            For i As Integer = 1 To _mousePoints.Count - 2
                ' A point is kept when its squared step exceeds 99 or after ten skipped points;
                ' from (0,0), (3,4) gives 25 and is skipped while (6,8) gives 100 and is kept.
                If (CInt((_mousePoints(i).X - lastTemp.X) ^ 2)) + CInt((_mousePoints(i).Y - lastTemp.Y) ^ 2) > 99 Or iCount >= 10 Then
                    templist.Add(_mousePoints(i))
                    iCount = 0
                Else
                    iCount = iCount + 1
                End If
                lastTemp = _mousePoints(i)
            Next
            ' The last point is always kept, so at least two points survive.
            templist.Add(_mousePoints(_mousePoints.Count - 1))
            temp = templist.ToArray

        End If
        ' Shifts points into bitmap coordinates; with x 95 a screen X of 100 becomes 5.
        For i As Integer = 0 To UBound(temp)
            temp(i).X = CInt(temp(i).X - x)
            temp(i).Y = CInt((temp(i).Y - y))
        Next

        Dim Path As New Drawing2D.GraphicsPath()
        If glatt = True Then
            If temp.Length < 3 Then
                ' A closed curve needs three points, so if thinning left two the first point is
                ' repeated as the third.
                ReDim Preserve temp(2)
                temp(2) = temp(0)
            End If
            Path.AddClosedCurve(temp)
        Else
            Path.AddCurve(temp)
            Path.AddLine(temp(temp.Length - 1), temp(0))
        End If

        Dim np As New Region(Path)
        ' The XOR with the full bitmap rectangle leaves the area outside the outline, which is the
        ' part filled with the background colour.
        np.Xor(New Rectangle(0, 0, CInt(w), CInt(h)))

        Dim iaktuell As Integer = Environment.TickCount
        ' Spins on the UI thread for waittime milliseconds before copying the screen.
        Do Until (Environment.TickCount - iaktuell) >= (My.Settings.waittime)
        Loop

        g.CopyFromScreen(CInt(x), CInt(y), 0, 0, New Size(CInt(w), CInt(h)))
        g.FillRegion(New SolidBrush(My.Settings.fhbackground), np)
        g.Dispose()

        'ausgabe Screen!
        My.Forms.OverlayWindow.omous0 = False
        ' Bounds of the screen that Screen.FromRectangle picks for the captured rectangle are
        ' passed to OverlayWindow.
        My.Forms.OverlayWindow.scr = Screen.FromRectangle(New Rectangle(CInt(x), CInt(y), CInt(w), CInt(h))).Bounds
        My.Forms.OverlayWindow.NewBildchenPack(LivePic, False, True)

        ' Closing runs OnClosing, which switches the MainWindow timers.
        Me.Close()
    End Sub

    'mouse move while recording
    Private Sub SnipOverlayForm_MouseMove(sender As Object, e As EventArgs) Handles MyBase.MouseMove, MyBase.MouseLeave

        If _isCapturing = True Then
            Exit Sub
        End If

        If _mousePoints.Count > 0 Then
            bIsMouseDown = True
        Else
            Exit Sub
        End If

        _mousePoints.Add(MousePosition)
        RefreshOverlay()
    End Sub


    ''' <summary>
    ''' Left empty so the background is not erased; OnPaint clears the surface itself, which avoids
    ''' flicker.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
    End Sub

    Public Sub RefreshOverlay()
        ' Skips invalidation while isPainting is set; RedrawTimer_Tick clears it.
        If isPainting = True Then
        Else
            If updateRectangle.Width <> 0 Then
                Me.Invalidate(updateRectangle)
            Else

                Invalidate()
            End If

        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' With Opacity 0.65 this fill appears as a light veil over the screen.
        e.Graphics.Clear(Color.WhiteSmoke)

        ' Nothing is drawn until at least four points exist.
        If _mousePoints.Count > 3 Then
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

            Dim temp As Point()

            If glatt Then
                'beschleunigt
                Dim templist As New List(Of Point)
                Dim lastTemp As Point = _mousePoints(0)
                Dim iCount As Integer = 0
                ' Subtracting zone_entiere gives client coordinates, since FollowTimer places the
                ' form there.
                templist.Add(New Point(_mousePoints(0).X - My.Forms.MainWindow.zone_entiere.X, _mousePoints(0).Y - My.Forms.MainWindow.zone_entiere.Y))

                For i As Integer = 1 To _mousePoints.Count - 2
                    If (CInt((_mousePoints(i).X - lastTemp.X) ^ 2)) + CInt((_mousePoints(i).Y - lastTemp.Y) ^ 2) > 99 Or iCount >= 10 Then
                        templist.Add(New Point(_mousePoints(i).X - My.Forms.MainWindow.zone_entiere.X, _mousePoints(i).Y - My.Forms.MainWindow.zone_entiere.Y))
                        iCount = 0
                    Else
                        iCount = iCount + 1
                    End If
                    lastTemp = _mousePoints(i)
                Next
                templist.Add(New Point(_mousePoints(_mousePoints.Count - 1).X - My.Forms.MainWindow.zone_entiere.X, _mousePoints(_mousePoints.Count - 1).Y - My.Forms.MainWindow.zone_entiere.Y))
                temp = templist.ToArray

            Else
                Dim templist As New List(Of Point)
                ' The unsmoothed path takes every point from the second one on.
                For i As Integer = 1 To _mousePoints.Count - 1
                    templist.Add(New Point(_mousePoints(i).X - My.Forms.MainWindow.zone_entiere.X, _mousePoints(i).Y - My.Forms.MainWindow.zone_entiere.Y))
                Next
                temp = templist.ToArray
            End If

            If temp.Length > 2 Then

                'hier bildchen malen
                If vorschau Then
                    Dim gp1 As New Drawing2D.GraphicsPath()
                    If glatt Then
                        gp1.AddClosedCurve(temp)
                    Else
                        gp1.AddCurve(temp)
                        gp1.AddLine(temp(temp.Length - 1), temp(0))
                    End If

                    Dim np1 As New Region(gp1)
                    e.Graphics.FillRegion(Brushes.DarkGray, np1)
                End If

                If glatt Then
                    e.Graphics.DrawClosedCurve(Pens.Red, temp)
                Else
                    e.Graphics.DrawCurve(Pens.Red, temp)
                    e.Graphics.DrawLine(Pens.Red, temp(temp.Length - 1), temp(0))
                End If

                Dim XMIN As Single = 20000
                Dim YMIN As Single = 20000

                Dim XMAX As Single = -1
                Dim YMAX As Single = -1

                For i As Integer = 0 To temp.Length - 1
                    If temp(i).X < XMIN Then XMIN = temp(i).X
                    If temp(i).Y < YMIN Then YMIN = temp(i).Y
                    If temp(i).X > XMAX Then XMAX = temp(i).X
                    If temp(i).Y > YMAX Then YMAX = temp(i).Y
                Next i

                Dim spanX As Single = XMAX - XMIN
                Dim spanY As Single = YMAX - YMIN

                ' The box gains 15 pixels on each side so the next partial invalidation also
                ' covers points that moved slightly past it; XMIN 50 and XMAX 150 give X 35 and
                ' width 130.
                Dim rrect As Rectangle = New Rectangle(CInt(XMIN - 15), CInt(YMIN - 15), CInt(spanX + 30), CInt(spanY + 30))
                updateRectangle = rrect

                If zeigrand Then
                    ' Uses the same rand margin as MouseUp, so it shows the area that will be
                    ' captured.
                    e.Graphics.DrawRectangle(Pens.Green, XMIN - rand, YMIN - rand, spanX + (2 * rand) + 1, spanY + (2 * rand) + 1)
                End If

            End If
        End If


        ' RedrawTimer clears isPainting on its next tick.
        RedrawTimer.Start()
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As ComponentModel.CancelEventArgs)


        MyBase.OnClosing(e)
        ' Load enabled both MainWindow timers; closing turns mtmr off and leaves mtmr2 on.
        My.Forms.MainWindow.mtmr.Enabled = False
        My.Forms.MainWindow.mtmr2.Enabled = True

    End Sub

    'Timer 1 für zeichnung
    Private Sub RedrawTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles RedrawTimer.Tick
        ' Disabling makes the timer fire once per Start from OnPaint.
        RedrawTimer.Enabled = False
        isPainting = False
    End Sub

    'Timer2 für Positionierung
    Private Sub FollowTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles FollowTimer.Tick

        ' One-shot: the form is placed once after loading.
        FollowTimer.Enabled = False

        Location = My.Forms.MainWindow.zone_entiere
        RefreshOverlay()

    End Sub

End Class
