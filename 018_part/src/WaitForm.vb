' Stays on top after hiding the main window and polls which window has the foreground, and once
' another window takes it, captures that window's screen rectangle and hands control to the
' overlay. Load stops the activity timer, starts the capture timer and starts PollTimer. Each tick
' passes control to CheckForegroundWindow once this form loses the foreground. IsHidingWindow
' marks that no usable window was found, and while it is set a close request reopens the main
' window instead.
Partial Public NotInheritable Class WaitForm

    Public Declare Function GetWindowRect Lib "user32" (ByVal hWnd As IntPtr, ByRef lpRect As WindowRect) As Int32
    Public Declare Function GetForegroundWindow Lib "user32.dll" () As IntPtr
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Public Declare Function SetFocus Lib "user32.dll" (ByVal hWnd As Long) As Long

    Public Structure WindowRect
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    Public IsHidingWindow As Boolean = False
    Public DisableConfirm As Boolean = False

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private LastLocation As Point = New Point(10, 10)
    Private TickCountStart As Integer

    Public Sub ShowMainForm()

        IsHidingWindow = False

        MainWindow.Show()

        Me.Close()

    End Sub

    Private Sub WaitForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        If Not IsHidingWindow Then
            Exit Sub
        End If

        ' ShowMainForm clears IsHidingWindow before its own Close, so that inner close goes
        ' through while this outer one is cancelled.
        ShowMainForm()

        e.Cancel = True

    End Sub

    Private Sub DismissButton_Click(sender As Object, e As EventArgs) Handles DismissButton.Click

        ShowMainForm()

    End Sub

    Private Sub WaitForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ScreenCaptureOverlay.Close()
        SnipOverlayForm.Close()

        MainWindow.TimerActivity.Enabled = False
        MainWindow.TimerCapture.Enabled = True

        MainWindow.Hide()

        ' Start of the 500 ms grace period checked in CheckForegroundWindow.
        TickCountStart = Environment.TickCount

        If DisableConfirm Then
            Me.ConfirmButton.Enabled = False
        End If

        Me.ConfirmButton.Focus()

        Me.TopMost = True
        SetForegroundWindow(Me.Handle)

        Me.PollTimer.Enabled = True

    End Sub

    Private Sub PollTimer_Tick(sender As Object, e As EventArgs) Handles PollTimer.Tick

        Try

            ' Nothing to do while this form still owns the foreground, and polling stops before
            ' the check so it can't run twice.
            If GetForegroundWindow() = Me.Handle Then
                Exit Sub
            End If

            Me.PollTimer.Enabled = False

            CheckForegroundWindow()

        Catch ex As Exception

            Me.PollTimer.Enabled = False

            MsgBox("An error occurred trying to Quick Look : " + ex.ToString)

            If MsgBox("Do you want to look again ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Do you want to look again ?") = vbYes Then
                Me.PollTimer.Enabled = True
            End If

        End Try

    End Sub

    Public Sub CheckForegroundWindow()

        ' Within 500 ms of load, losing focus is not acted on and the form takes it back: with
        ' start 1000 and now 1400, 400 is at most 500, so polling resumes.
        If Environment.TickCount - TickCountStart <= 500 And Not IsHidingWindow Then
            Me.PollTimer.Enabled = True
            Me.TopMost = True
            SetForegroundWindow(Me.Handle)
            Exit Sub
        End If

        IsHidingWindow = False

        LastLocation = Me.Location

        ' Moves the form far off-screen so it is not in the captured area, then busy-waits 50 ms
        ' before measuring.
        Me.Location = New Point(0, 10000)

        Dim TickMovedAway As Integer = Environment.TickCount
        Do
        Loop While Environment.TickCount - TickMovedAway < 50

        Dim NewRect As WindowRect
        NewRect = New WindowRect
        GetWindowRect(GetForegroundWindow(), NewRect)

        Dim W As Integer = NewRect.Right - NewRect.Left
        Dim H As Integer = NewRect.Bottom - NewRect.Top

        ' A zero or negative size, as a zeroed rectangle gives, restores the form and keeps
        ' polling with IsHidingWindow set; Left 100 and Right 900 give W 800 and pass.
        If W <= 0 Or H <= 0 Then

            Me.Location = LastLocation

            SetForegroundWindow(Me.Handle)
            IsHidingWindow = True

            Me.PollTimer.Enabled = True

            Exit Sub

        End If

        ScreenCaptureOverlay.CaptureRegion(NewRect.Left, NewRect.Top, W, H, True)

        If Not OverlayWindow.Visible Then
            OverlayWindow.Show()
        End If

        Do
        Loop While Environment.TickCount - TickMovedAway < 10

        SetForegroundWindow(OverlayWindow.Handle)

        Me.Close()

    End Sub

    Private Sub ConfirmButton_Click(sender As Object, e As EventArgs) Handles ConfirmButton.Click

        Me.TopMost = False
        ' Hides rather than closes, leaving PollTimer running so the next foreground window is
        ' still captured.
        Me.Hide()

    End Sub

End Class
