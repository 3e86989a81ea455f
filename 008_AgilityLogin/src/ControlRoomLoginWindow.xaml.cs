/*
 * Hosts the ControlRoomLogin control in a window: the constructor hands the control its mode and
 * timeout, starts validation with the given connections, and closes the window on the control's
 * success event, while the closing handler resets the control's session.
 */
using System.ComponentModel;
using System.Windows;
using AgilityDataManagement.Models.User;
using AgilityFramework;

namespace AgilityLogin;

/// <summary>
///     Interaction logic for ControlRoomLoginWindow.xaml
/// </summary>
public partial class ControlRoomLoginWindow : Window
{
    public ControlRoomLoginWindow(bool isConnected, AgilityConnection connection, ControlRoomConnection controlRoom, string mode, int timeout)
    {
        InitializeComponent();
        // Activate is deferred to Loaded so the window is brought to the foreground once it is
        // shown.
        Loaded += (sender, e) => { Activate(); };
        ControlRoomLogin.AgilityMode = mode;
        ControlRoomLogin.Timeout = timeout;
        ControlRoomLogin.ValidateControlRoomLogin(isConnected, connection, controlRoom);
        ControlRoomLogin.ControlRoomLoginSuccess += Close;
    }

    private void LoginWindow_Closing(object sender, CancelEventArgs e)
    {
        ControlRoomLogin.ResetSession();
    }
}
