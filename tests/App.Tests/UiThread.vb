''' <summary>
''' Runs test bodies on one thread with a message loop, where the part's default form instances
''' live. Without a DISPLAY it starts its own Xvfb.
''' </summary>
Friend Module UiThread

    Private Host As Control

    ' A start on a fresh profile downloads the data file: no test reaches the server the settings name.
    Public Const NoUpdateServer As String = "http://127.0.0.1:9"

    Private Function Start() As Control
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then
            ' Xvfb is stopped once this process has gone.
            Dim script = "Xvfb -displayfd 1 -screen 0 1024x768x24 & while kill -0 " & Process.GetCurrentProcess().Id & " 2>/dev/null; do sleep 1; done; kill $!"
            Dim xvfb = Process.Start(New ProcessStartInfo("sh", "-c """ & script & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Environment.SetEnvironmentVariable("DISPLAY", ":" & xvfb.StandardOutput.ReadLine().Trim())
        End If
        Global.My.Settings.updateserver = NoUpdateServer
        Dim ready As New Threading.ManualResetEvent(False)
        Dim created As Control = Nothing
        Dim t As New Threading.Thread(Sub()
                                          created = New Control()
                                          Dim handle = created.Handle
                                          ready.Set()
                                          Application.Run()
                                      End Sub)
        t.IsBackground = True
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        ready.WaitOne()
        Return created
    End Function

    Public Sub Run(ByVal body As Action)
        SyncLock GetType(UiThread)
            If Host Is Nothing Then Host = Start()
        End SyncLock
        Dim failure As Exception = Nothing
        Dim pending = Host.BeginInvoke(Sub()
                                        Try
                                            body()
                                        Catch ex As Exception
                                            failure = ex
                                        End Try
                                    End Sub)
        ' A form left modal would block the run for good.
        If Not pending.AsyncWaitHandle.WaitOne(60000) Then Throw New TimeoutException()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

End Module
