' Covers the capture area with a semi-transparent form on which the user drags out a rectangle; it
' draws the selection, an optional size label and an optional magnifier fed from a screenshot of
' the area. Mouse moves, Ctrl presses, mouse up and a one-shot follow timer all call
' UpdateSelection, which picks what to draw and what to invalidate; OnPaint draws it and starts
' PaintTimer, whose tick clears zonedef so the next unforced update can repaint. On mouse up a
' non-empty selection either raises RegionSelected or is captured here and handed to
' OverlayWindow. The point (20000, 20000) serves both as a far window location that moves a form
' out of view and as the "no selection started" value of _selectionStart.
Imports System
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.ComponentModel

Partial Public Class ScreenCaptureOverlay
#Region "declarations"
    <DllImport("user32", SetLastError:=True)> Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Integer : End Function

    ''' <summary>
    ''' Frame image drawn over the magnified view; loaded only when the magnifier or the Ctrl toggle
    ''' is enabled, the same condition that creates front and gr_front.
    ''' </summary>
    Private img_loupe As Bitmap
    ''' <summary>
    ''' Setting for whether the magnifier is shown by default; while Ctrl is held with ctrldown set,
    ''' the opposite is shown.
    ''' </summary>
    Private con_affiche_mirror As Boolean
    Private ctrldown As Boolean
    ''' <summary>
    ''' Size label mode: 0 draws pixels, 2 draws no label, any other value draws centimetres.
    ''' </summary>
    Private typeaff As Integer
    ''' <summary>
    ''' Screenshot of the whole capture area at form size, the source the magnifier samples from.
    ''' </summary>
    Private front As Bitmap
    Private gr_front As System.Drawing.Graphics
    ''' <summary>
    ''' Set by OnPaint once a selection has been drawn; MouseUp captures only when it is set.
    ''' </summary>
    Private bpaint As Boolean
    Private point_debut_souris As Point
    Public _isCapturing As Boolean
    Public _selectionStart As Point
    Public _selectionEnd As Point
    Public _invertMode As Boolean
    Private hidepress As Boolean
    ''' <summary>
    ''' Passed as the force flag on the next mouse move and cleared right after it.
    ''' </summary>
    Private supdecoude As Boolean
    Private drawloupe As Boolean
    Private drawzoom As Boolean
    Private forcepaint As Boolean
    ''' <summary>
    ''' Throttle flag: while set, unforced UpdateSelection calls return early; PaintTimer clears it
    ''' after a paint.
    ''' </summary>
    Private zonedef As Boolean
    ''' <summary>
    ''' Bounds painted last time for the magnifier (gdif), the selection (gdis) and its label
    ''' (gdisinfobox), reused as the region to invalidate.
    ''' </summary>
    Private gdif As System.Drawing.Rectangle
    Private gdis As System.Drawing.Rectangle
    Private gdisinfobox As System.Drawing.Rectangle
    Public Event RegionSelected As RegionCallback
#End Region
#Region "constructor"
    Public Sub New()

        con_affiche_mirror = My.Settings.showmglass
        ctrldown = My.Settings.strgglass
        typeaff = My.Settings.showsize
        bpaint = False
        _isCapturing = False
        ' The far point marks that no drag has started, which keeps drawzoom off in
        ' UpdateSelection.
        _selectionStart = New Point(20000, 20000)
        _invertMode = False
        hidepress = False
        supdecoude = False
        drawloupe = False
        drawzoom = False
        forcepaint = False
        zonedef = False
        ' Cet appel est nécessaire pour le concepteur.
        InitializeComponent()
    End Sub
#End Region
#Region "events"
    Public Sub OnCtrlKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If ctrldown And (e.KeyCode = Keys.Control Or e.KeyCode = Keys.ControlKey) Then
            ' Held keys send repeated KeyDown events; this stops every repeat from forcing a full
            ' repaint.
            If _invertMode = True Then Return
            _invertMode = True
            UpdateSelection(Not con_affiche_mirror, True)
        End If
    End Sub

    Public Sub OnCtrlKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        If ctrldown And (e.KeyCode = Keys.Control Or e.KeyCode = Keys.ControlKey) Then
            _invertMode = False
            UpdateSelection(con_affiche_mirror, True)
        End If
    End Sub

    Public Sub ShowOverlay()
        ' With hidepress set, MouseUp raises RegionSelected instead of capturing here; it is set
        ' even when the form is already visible.
        hidepress = True
        If Me.Visible = True Then Exit Sub
        MyBase.Show()
    End Sub

    Private Sub ScreenCaptureOverlay_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        My.Forms.res_frame.Close()
        ' The form is parked away before the screen copy so the overlay does not appear in the
        ' magnifier source; FollowTimer moves it onto the capture area later.
        Me.Location = New Point(20000, 20000)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or _
                    ControlStyles.SupportsTransparentBackColor Or _
                    ControlStyles.OptimizedDoubleBuffer Or _
                    ControlStyles.UserPaint, True)
        My.Forms.MainWindow.affdown = True
        My.Settings.showrect = True
        My.Forms.MainWindow.mtmr2.Enabled = False
        My.Forms.MainWindow.mtmr.Enabled = True
        If con_affiche_mirror Or ctrldown Then
            front = New Bitmap(My.Forms.MainWindow.forme_interne.Width, My.Forms.MainWindow.forme_interne.Height)
            gr_front = Graphics.FromImage(front)
            gr_front.CopyFromScreen(My.Forms.MainWindow.zone_entiere.X, My.Forms.MainWindow.zone_entiere.Y, 0, 0, front.Size)
            img_loupe = ImageResources.GetBitmapResource28()
        End If
        Me.Size = My.Forms.MainWindow.forme_interne
        Me.Opacity = 0.65!
        SetForegroundWindow(Me.Handle)
        ' The second call leaves the main window in the foreground, above the overlay.
        SetForegroundWindow(My.Forms.MainWindow.Handle)
        My.Forms.MainWindow.WindowState = FormWindowState.Normal
        point_debut_souris = My.Forms.MainWindow.Location
        FollowTimer.Start()
    End Sub

    Private Sub ScreenCaptureOverlay_MouseDown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseDown
        ' Once a capture is under way the form is already shrunk and parked, so further clicks are
        ' ignored.
        If _isCapturing = True Then Exit Sub
        ' Stored in screen coordinates; OnPaint subtracts zone_entiere to get form coordinates.
        _selectionStart = System.Windows.Forms.Control.MousePosition
        My.Forms.MainWindow.WindowState = FormWindowState.Normal
        Dim oldpos As Point = My.Forms.MainWindow.Location
        My.Forms.MainWindow.Location = New Point(20000, 20000)
        My.Forms.MainWindow.Hide()
        If con_affiche_mirror Or ctrldown Then
            Me.Location = New Point(20000, 20000)
            ' Recopies the screen with both the overlay and the main window out of view, so the
            ' magnifier shows current content; the overlay then returns to the capture area.
            gr_front.CopyFromScreen(My.Forms.MainWindow.zone_entiere.X, My.Forms.MainWindow.zone_entiere.Y, 0, 0, Me.Size)
            Me.Location = My.Forms.MainWindow.zone_entiere
        Else
            Me.Invalidate()
        End If
        ' Restores the hidden main window's position so that a later Show puts it back where it
        ' was.
        My.Forms.MainWindow.Location = oldpos

    End Sub

    Private Sub ScreenCaptureOverlay_MouseUp(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseUp
        ' Normalises the drag in any direction, e.g. start (300, 200) and end (100, 250) give x
        ' 100, y 200, width 200, height 50.
        Dim tmppx As Single = Math.Min(_selectionStart.X, _selectionEnd.X)
        Dim tmppy As Single = Math.Min(_selectionStart.Y, _selectionEnd.Y)
        Dim tmppw As Single = Math.Abs(_selectionStart.X - _selectionEnd.X)
        Dim tmpph As Single = Math.Abs(_selectionStart.Y - _selectionEnd.Y)
        If tmppw <> 0 And tmpph <> 0 And bpaint Then
            ' The overlay shrinks to one pixel and moves away before the capture so it is not
            ' copied into the image.
            Me.Size = New Point(1, 1)
            Me.Location = New Point(20000, 20000)
            _isCapturing = True
            If hidepress = True Then
                RaiseEvent RegionSelected(tmppx, tmppy, tmppw, tmpph)
            Else
                CaptureRegion(tmppx, tmppy, tmppw, tmpph, False)
            End If
        Else
            ' A click without a drag, or a zero width or height, resets to the no-selection state
            ' and shows the main window again.
            bpaint = False
            _selectionStart = New Point(20000, 20000)
            Dim showLoupe = con_affiche_mirror
            If _invertMode = True Then showLoupe = Not showLoupe
            UpdateSelection(showLoupe, True)
            My.Forms.MainWindow.Show()
            _selectionEnd = New Point()
        End If

    End Sub

    Public Sub CaptureRegion(ByVal px As Single, ByVal py As Single, ByVal pw As Single, ByVal ph As Single, ByVal chgsize As Boolean)
        Dim tmpbit As New Bitmap(CInt(pw), CInt(ph))
        Dim tmpgr As Graphics = Graphics.FromImage(tmpbit)
        Dim temps = Environment.TickCount
        ' Busy-waits waittime milliseconds so the moved overlay has left the screen before the
        ' copy.
        Do While Environment.TickCount - temps < My.Settings.waittime
        Loop
        tmpgr.CopyFromScreen(px, py, 0, 0, New Size(CInt(pw), CInt(ph)))
        tmpgr.Dispose()
        My.Forms.OverlayWindow.omous0 = chgsize
        ' Screen.FromRectangle gives the monitor that holds the largest part of the region;
        ' OverlayWindow receives its bounds.
        My.Forms.OverlayWindow.scr = Screen.FromRectangle(New Rectangle(px, py, pw, ph)).Bounds
        My.Forms.OverlayWindow.NewBildchenPack(tmpbit, True, True)
        ' The bitmap has been handed to OverlayWindow, and the overlay closes itself.
        Me.Close()
    End Sub

    Private Sub ScreenCaptureOverlay_MouseMove(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.MouseMove, Me.MouseMove, Me.MouseLeave
        ' Handles pending window messages before the selection is updated; MouseLeave also runs
        ' this handler.
        Application.DoEvents()
        Dim showLoupe As Boolean = con_affiche_mirror
        If _invertMode = True Then showLoupe = Not showLoupe
        UpdateSelection(showLoupe, supdecoude)
        supdecoude = False
    End Sub

    ''' <summary>
    ''' Left empty so the background is not erased separately; OnPaint clears the whole surface
    ''' itself, which avoids flicker.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
    End Sub


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        e.Graphics.Clear(Color.WhiteSmoke)
        Dim actualx As Single
        Dim actualy As Single
        Dim actualw As Single
        Dim actualh As Single
        If drawzoom = True Then
            bpaint = True
            _selectionEnd = System.Windows.Forms.Control.MousePosition
            actualx = Math.Min(_selectionStart.X, _selectionEnd.X) - My.Forms.MainWindow.zone_entiere.X
            actualy = Math.Min(_selectionStart.Y, _selectionEnd.Y) - My.Forms.MainWindow.zone_entiere.Y
            actualw = Math.Abs(_selectionStart.X - _selectionEnd.X)
            actualh = Math.Abs(_selectionStart.Y - _selectionEnd.Y)
            e.Graphics.FillRectangle(Brushes.DarkGray, actualx, actualy, actualw, actualh)
            e.Graphics.DrawRectangle(Pens.Red, actualx, actualy, actualw, actualh)
            ' Grown by 8 pixels on each side so a later partial invalidation also covers the red
            ' border.
            gdis = New Rectangle(CInt(actualx - 8), CInt(actualy - 8), CInt(actualw + 16), CInt(actualh + 16))
            If typeaff <> 2 Then
                Dim affzone As String
                If typeaff = 0 Then
                    affzone = CStr(actualw) + " x " + CStr(actualh) + My.Resources.pixel
                Else
                    ' Pixels divided by DPI give inches, times 2.54 gives centimetres, e.g. 96
                    ' pixels at 96 DPI gives 2.54.
                    affzone = Format(CSng(actualw / e.Graphics.DpiX * 2.54!), "0.00###") + " x " + Format(CSng(actualh / e.Graphics.DpiY * 2.54!), "0.00###") + My.Resources.centimetre
                End If
                Dim tmpfont As Font = New Font(Me.Font.FontFamily, 8.75, FontStyle.Regular, GraphicsUnit.Pixel)
                Dim taildisp As Size = TextRenderer.MeasureText(affzone, tmpfont)
                e.Graphics.FillRectangle(Brushes.Black, actualx + 1, actualy + 1, taildisp.Width + 1, taildisp.Height + 3)
                e.Graphics.DrawString(affzone, tmpfont, Brushes.White, actualx + 2, actualy + 2)
                tmpfont.Dispose()
                ' Records the label box so UpdateSelection can repaint it in its invalidated
                ' region.
                gdisinfobox = New Rectangle(CInt(actualx - 1), CInt(actualy - 1), taildisp.Width + 5, taildisp.Height + 7)
            End If
        End If
        If drawloupe = True Then
            Dim positionsouris As Point = System.Windows.Forms.Control.MousePosition
            positionsouris.X -= My.Forms.MainWindow.zone_entiere.X
            positionsouris.Y -= My.Forms.MainWindow.zone_entiere.Y
            Dim candsizeloupe As Integer = 106
            Dim loupe As New Bitmap(candsizeloupe, candsizeloupe)
            Dim gr As Graphics = Graphics.FromImage(loupe)
            gr.InterpolationMode = InterpolationMode.NearestNeighbor
            ' An 18 by 18 pixel patch around the cursor is stretched with nearest-neighbour into a
            ' 125-pixel square offset by -2.5, about 6.9 times magnification, then cut to the
            ' 106-pixel bitmap.
            gr.DrawImage(front, New RectangleF(-2.5, -2.5, candsizeloupe + 19, candsizeloupe + 19), New RectangleF(positionsouris.X - 9, positionsouris.Y - 9, 18, 18), GraphicsUnit.Pixel)
            gr.Dispose()
            Dim diffbas = Me.Height - (candsizeloupe + 19)
            Dim decy = diffbas >= positionsouris.Y
            Dim decx = (Me.Width - (candsizeloupe + 19) >= positionsouris.X)
            ' The magnifier sits 14 pixels below and right of the cursor unless under 125 pixels
            ' remain to the form edge; e.g. height 800 and cursor y 700 give diffbas 675, so it
            ' moves above to y 580.
            Dim lpy As Integer = If(decy = True, positionsouris.Y + 14, positionsouris.Y - (candsizeloupe + 14))
            Dim lpx As Integer = If(decx = True, positionsouris.X + 14, positionsouris.X - (candsizeloupe + 14))
            e.Graphics.DrawImage(loupe, lpx, lpy)
            loupe.Dispose()
            e.Graphics.DrawImage(img_loupe, lpx, lpy, candsizeloupe, candsizeloupe)
            gdif = New Rectangle(lpx - 3, lpy - 3, (candsizeloupe + 6), candsizeloupe + 6)
        End If
        ' zonedef stays set until this timer ticks, so unforced updates that arrive before then
        ' are dropped.
        PaintTimer.Start()

    End Sub

    ''' <summary>
    ''' force repaints the whole form; otherwise only the bounds from the last paint are
    ''' invalidated.
    ''' </summary>
    Public Sub UpdateSelection(ByVal showLoupe As Boolean, ByVal force As Boolean)
        If zonedef = True And force = False Then Return
        zonedef = True
        drawzoom = _selectionStart <> New Point(20000, 20000) And Not _isCapturing
        If drawzoom Or showLoupe Or force Then
            drawloupe = showLoupe
            forcepaint = force
            If force = True Then
                Me.Invalidate()
                Return
            End If
            If drawzoom Then
                Dim tmprg As New Region(gdis)
                If showLoupe = True Then
                    tmprg.Union(gdif)
                Else
                    gdif = New Rectangle()
                End If
                If typeaff <> 2 Then tmprg.Union(gdisinfobox)
                ' Before the first paint gdis is empty, so the whole form is invalidated instead.
                If gdis.Width = 0 And gdis.Height = 0 Then Me.Invalidate() : Return

                Me.Invalidate(tmprg)

            Else
                If gdif.Width = 0 Then Me.Invalidate() : Return
                Me.Invalidate(New Region(gdif))
            End If
        Else
            ' Nothing is drawn, so the magnifier bounds are cleared and the next update does not
            ' invalidate a stale area.
            gdif = New Rectangle()
        End If
    End Sub

    Private Sub PaintTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles PaintTimer.Tick
        PaintTimer.Stop()
        ' Reopens UpdateSelection to unforced calls.
        zonedef = False
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
        ' Swaps the main window timers back, reversing what Load enabled and disabled.
        My.Forms.MainWindow.mtmr.Enabled = False
        My.Forms.MainWindow.mtmr2.Enabled = True
    End Sub

    Private Sub FollowTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles FollowTimer.Tick
        ' Runs only once: it moves the overlay from its parked position onto the capture area and
        ' triggers the first update.
        FollowTimer.Enabled = False
        Me.Location = My.Forms.MainWindow.zone_entiere
        Dim showLoupe As Boolean = con_affiche_mirror
        If _invertMode = True Then showLoupe = Not showLoupe
        UpdateSelection(showLoupe, False)
    End Sub

#End Region

    Public Delegate Sub RegionCallback(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)

End Class
