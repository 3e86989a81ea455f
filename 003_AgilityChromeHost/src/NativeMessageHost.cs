/*
 * Extends the native messaging Host so that each incoming browser message is handed to
 * HostWindow.ShowMessage, which returns it over the pipe.
 */
using AgilityChromeHost;
using NativeMessaging;

public class NativeMessageHost : Host
{
    public NativeMessageHost(HostWindow mainWindow) : base()
    {
        this.mainWindow = mainWindow;
    }

    private HostWindow mainWindow;

    public HostWindow MainWindow { get => mainWindow; set => mainWindow = value; }

    public new bool AttemptMessageProcessing(string message, int currentAttempt)
    {
        this.MainWindow.ShowMessage(message);
        return true;
    }
}
