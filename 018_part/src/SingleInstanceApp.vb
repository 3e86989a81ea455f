''' <summary>
''' Runs the program as a single-instance Windows Forms application with MainWindow as its main
''' form. A later launch hands its command line to the running instance. That instance closes its
''' secondary windows, shows or hides the tray form, and may pass a one-letter command to
''' PrintScreenHook. Unhandled exceptions are shown in a message box, then as compressed Base64 text
''' in an input box.
''' </summary>
Friend NotInheritable Class SingleInstanceApp
    Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

    <System.Diagnostics.DebuggerStepThrough()>
    Public Sub New()
        MyBase.New(Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
        ' A second launch raises StartupNextInstance in this process instead of starting a new
        ' copy; the process runs until every form is closed.
        Me.IsSingleInstance = True
        Me.EnableVisualStyles = True
        Me.SaveMySettingsOnExit = True
        Me.ShutdownStyle = Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterAllFormsClose
    End Sub

    <System.STAThread()>
    Friend Shared Sub Main(ByVal Args As String())
        System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(UseCompatibleTextRendering)
        MyModule.Application.Run(Args)
    End Sub

    Private Sub SingleInstanceApp_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance

        Dim bExit As Boolean = False
        Dim sCommand As String = String.Empty
        For Each cmd As String In e.CommandLine
            Dim switch As String = Right(cmd, 1)
            Select Case switch
                Case "q"
                    bExit = True
                Case "f", "A"
                    sCommand = switch
                    bExit = False
                    Exit For
                Case "I", "t"
                    sCommand = switch
                    bExit = True
                    Exit For
            End Select
        Next

        ' These windows are closed on every later launch, whatever the arguments.
        My.Forms.ThisUser.Close()
        My.Forms.ThisDoc.Close()
        My.Forms.ThisActivityLog.Close()
        My.Forms.ThisActivityLogTree.Close()
        My.Forms.ThisVersionInfo.Close()
        My.Forms.ThisLoginDialog.Close()
        My.Forms.ThisProjects.Close()
        My.Forms.ThisWebView.Close()
        My.Forms.ThisNotes.Close()

        If bExit Then
            My.Forms.CTray.Hide()
        Else
            My.Forms.CTray.Show()
            e.BringToForeground = True
        End If
        ' With no command letter, only the tray visibility changes.
        If sCommand.Length <= 0 Then
            Return
        End If
        PrintScreenHook.ExecuteCommand(sCommand)

    End Sub

    Private Sub SingleInstanceApp_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        MsgBox(">>>Possibly a C# problem, switch to Debug and send error!<<<<" & System.Environment.NewLine & "Details:" & e.Exception.Message & System.Environment.NewLine & System.Environment.NewLine & "Send this info, it's a Tagged Image Bug :)" & System.Environment.NewLine, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, "Dana Example")
        InputBox("This should be an error", "Dana Example", CompressToBase64(e.Exception.ToString()))
    End Sub

    ''' <summary>
    ''' Returns Base64 of a 4-byte uncompressed length followed by the gzip data; for "abc" the
    ''' prefix holds 3, in BitConverter's machine byte order.
    ''' </summary>
    Public Function CompressToBase64(ByVal s As String) As String

        Dim bytData As Byte() = System.Text.Encoding.UTF8.GetBytes(s)
        Dim ms As New System.IO.MemoryStream()
        ' The memory stream is left open so that disposing the GZipStream flushes the rest of the
        ' gzip data before it is read.
        Using gzs As New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress, True)
            gzs.Write(bytData, 0, bytData.Length)
        End Using
        ms.Position = 0
        ' VB array bounds are upper bounds, so this holds exactly ms.Length bytes.
        Dim compressed As Byte() = New Byte(CInt(ms.Length - 1)) {}
        ms.Read(compressed, 0, compressed.Length)

        Dim gzBuffer As Byte() = New Byte(compressed.Length + 3) {}
        Buffer.BlockCopy(compressed, 0, gzBuffer, 4, compressed.Length)
        Buffer.BlockCopy(BitConverter.GetBytes(bytData.Length), 0, gzBuffer, 0, 4)
        Return Convert.ToBase64String(gzBuffer)

    End Function

    <System.Diagnostics.DebuggerStepThrough()>
    Protected Overrides Sub OnCreateMainForm()
        Me.MainForm = My.Forms.MainWindow
    End Sub

End Class

''' <summary>
''' Sequential layout marshals the fields in declaration order to match the MAPI recipient
''' descriptor, so they must not be reordered.
''' </summary>
<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)>
Friend NotInheritable Class MapiRecipDesc
    Public Reserved As Integer
    Public RecipClass As Integer
    Public Name As String
    Public Address As String
    Public EIDSize As Integer
    Public EntryID As IntPtr
End Class
