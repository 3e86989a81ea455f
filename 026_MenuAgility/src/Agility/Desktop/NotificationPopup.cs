/*
 * Shows a small notification with a header, body and footer near the lower-right corner of the
 * primary screen. It closes after five seconds or on a mouse button event.
 */
using System.Windows;
using System.Windows.Forms;
using System.Windows.Input;

namespace Agility.Desktop
{
    /// <summary>
    ///     Lógica de interacción para NotificationPopup.xaml
    /// </summary>
    public sealed partial class NotificationPopup : Window
    {
        public NotificationPopup(string Title, string Message, string Menu)
        {
            InitializeComponent();
            HeaderLabel.Content = Title;
            BodyLabel.Content = Message;
            FooterLabel.Content = Menu;
            PositionOnScreen();
            StartCloseTimer();
        }

        public void PositionOnScreen()
        {
            // Offsets 360 from the right edge and 125 from the bottom, in WPF device-independent
            // units.
            Left = SystemParameters.PrimaryScreenWidth - 360;
            Top = SystemParameters.PrimaryScreenHeight - 125;

        }

        public void StartCloseTimer()
        {
            // A Windows Forms timer raises Tick on the UI thread, so Close can be called directly.
            var timer = new Timer { Interval = 5000, Enabled = true };
            timer.Tick += CloseWindow;

        }

        private void CloseWindow(object sender, System.EventArgs e)
        {
           Close();
        }

        private void CloseWindow(object sender, MouseButtonEventArgs e)
        {
           Close();
        }
    }

}
