''' <summary>
''' Module to set system hooks.
''' </summary>
Friend Module PrintScreenHook
    Private hookHandle As IntPtr

    ''' <summary>
    ''' GetModuleHandle api.
    ''' </summary>
    ''' <returns>The handle of the module.</returns>
    <System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="GetModuleHandleW", CharSet:=System.Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)>
    Private Function GetModuleHandle(ByVal moduleName As IntPtr) As IntPtr

    End Function
    ''' <summary>
    ''' The SetWindowsHookEx function installs an application-defined hook procedure into a hook chain. You would install a hook procedure to monitor the system for certain types of events.
    ''' </summary>
    ''' <returns>The handle of the hook procedure if the function succeeds, zero otherwise.</returns>
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SetWindowsHookExW", CharSet:=System.Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)>
    Private Function SetWindowsHookEx(ByVal code As Integer, ByVal callback As HookProc, ByVal moduleHandle As IntPtr, ByVal threadId As UInteger) As IntPtr

    End Function
    ''' <summary>
    ''' The UnhookWindowsHookEx function removes a hook procedure installed in a hook chain by the SetWindowsHookEx function.
    ''' </summary>
    ''' <returns>TRUE if the function succeeds, FALSE otherwise.</returns>
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="UnhookWindowsHookEx", CharSet:=System.Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)>
    Private Function UnhookWindowsHookEx(ByVal hook As IntPtr) As UInteger

    End Function
    ''' <summary>
    ''' The CallNextHookEx function passes the hook information to the next hook procedure in the current hook chain.
    ''' </summary>
    ''' <returns>The return value is the value returned by the next hook procedure in the chain. This value must be returned by the current hook procedure to the Windows. The meaning of the return value depends on the hook type.</returns>
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="CallNextHookEx", CharSet:=System.Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)>
    Private Function CallNextHookEx(ByVal hook As IntPtr, ByVal code As Integer, ByVal wParam As IntPtr, ByRef lParam As KeyHookStruct) As IntPtr

    End Function

    ''' <summary>
    ''' Kept in a module field so the delegate lives as long as the hook. Native code holds only a
    ''' pointer to it, and a collected delegate would crash the next callback.
    ''' </summary>
    Private hookDelegate As HookProc = New HookProc(AddressOf KeyboardProc)

    ''' <summary>
    ''' handle the shift key down
    ''' </summary>
    Private shiftIsDown As Boolean = False

    Public Function IsEnabled() As Boolean
        Return hookHandle <> IntPtr.Zero
    End Function

    Public Sub SetEnabled(ByVal enable As Boolean)
        ' Repeated calls with the same state do nothing, so the hook is never installed twice or
        ' unhooked when absent.
        If IsEnabled() = enable Then
            Return
        End If
        If enable Then
            ' 13 is WH_KEYBOARD_LL and thread id 0 hooks every thread on the desktop. If the call
            ' fails it returns zero, so IsEnabled stays False.
            hookHandle = SetWindowsHookEx(13, hookDelegate, GetModuleHandle(IntPtr.Zero), 0UI)
            Return
        End If
        UnhookWindowsHookEx(hookHandle)
        ' Clearing the handle lets IsEnabled report False and a later enable install again.
        hookHandle = IntPtr.Zero
    End Sub

    Private Function KeyboardProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByRef lParam As KeyHookStruct) As IntPtr
        ' 256 is WM_KEYDOWN and 257 is WM_KEYUP. Every Shift variant sets the same flag, and Print
        ' Screen acts on release.
        If wParam = CType(256, IntPtr) And (lParam.VirtualKey = Keys.ShiftKey Or lParam.VirtualKey = Keys.Shift Or lParam.VirtualKey = Keys.LShiftKey Or lParam.VirtualKey = Keys.RShiftKey) Then
            shiftIsDown = True
        ElseIf wParam = CType(257, IntPtr) Then
            If lParam.VirtualKey = Keys.ShiftKey Or lParam.VirtualKey = Keys.Shift Or lParam.VirtualKey = Keys.LShiftKey Or lParam.VirtualKey = Keys.RShiftKey Then
                shiftIsDown = False
            ElseIf lParam.VirtualKey = Keys.Snapshot Then
                ' Settings values 1 to 4 choose the action. Any other value does nothing.
                Select Case If(shiftIsDown, My.Settings.sprintbutton, My.Settings.printbutton)
                    Case 1
                        My.Forms.MainWindow.Show()
                    Case 2
                        My.Forms.MainWindow.Hide()
                        ' The flag is set before CheckForegroundWindow is called so that it sees it.
                        My.Forms.WaitForm.IsHidingWindow = True
                        My.Forms.WaitForm.CheckForegroundWindow()
                    Case 3
                        My.Forms.ScreenCaptureOverlay.Show()
                    Case 4
                        My.Forms.SnipOverlayForm.Show()
                End Select
            End If
        End If
        ' Every message is passed on, so other programs still receive Print Screen.
        Return CallNextHookEx(hookHandle, nCode, wParam, lParam)
    End Function

    ''' <summary>
    ''' Method to handle hotkey press.
    ''' </summary>
    ''' <param name="actionname"></param>
    Public Sub ExecuteCommand(ByVal actionname As String)
        ' Names that match no case are ignored.
        Select Case actionname
            Case CallerChecker.tk(444803751)
                My.Forms.ScreenCaptureOverlay.Show()
            Case CallerChecker.tk(444803775)
                My.Forms.SnipOverlayForm.Show()
            Case CallerChecker.tk(444803767)
                My.Forms.MainWindow.Show()
            Case CallerChecker.tk(444803663)
                ' The flag is set before Show so the form sees it when it opens.
                My.Forms.WaitForm.DisableConfirm = True
                My.Forms.WaitForm.Show()
        End Select
    End Sub

    ''' <summary>
    ''' Structure that hold information about the pressed key.
    ''' </summary>
    Public Structure KeyHookStruct
        ''' <summary>
        ''' Fields are read from the hook's lParam in this order, so their order and sizes must not
        ''' change.
        ''' </summary>
        Public VirtualKey As Keys
        Public ScanCode As UInteger
        Public Flags As UInteger
        Public Time As UInteger
        Public ExtraInfo As UInteger

        Sub New(ByVal key As Keys, ByVal scan As UInteger, ByVal keyFlags As UInteger, ByVal keyTime As UInteger, ByVal extra As UInteger)
            Me.VirtualKey = Keys.A
            Me.ScanCode = scan
            Me.Flags = keyFlags
            Me.Time = keyTime
            Me.ExtraInfo = extra
        End Sub
    End Structure

    ''' <summary>
    ''' A delegate used to create our own procedure .
    ''' </summary>
    ''' <returns>IntPtr</returns>
    Private Delegate Function HookProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByRef lParam As KeyHookStruct) As IntPtr
End Module

Public NotInheritable Class ListenEndpoint
    Public Addresses() As String
    Public Host As String
    Public Port As Integer

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New(Optional ByVal hostName As String = "0.0.0.0", Optional ByVal addressList() As String = Nothing, Optional ByVal portNumber As Integer = 0)
        Dim emptyList(-1) As String
        Host = hostName
        ' Nothing becomes an empty array, so Addresses is never Nothing after construction.
        Addresses = IIf(IsNothing(addressList), emptyList, addressList)
        Port = portNumber
    End Sub
End Class
