/*
 * Hosts a DownloadProgressWindow, which starts its download when it is built, and brings the owner
 * window forward when this window closes.
 */
using AgilityUiTheme.Windows;
using System.Windows;
using System.Windows.Controls;

namespace Agility.Desktop
{
    /// <summary>
    /// Lógica de interacción para window_si_no.xaml
    /// </summary>
    public sealed partial class ProgressHostWindow : Window
    {
        public ProgressHostWindow()
        {
        }

        public ProgressHostWindow(string Url, string path)
        {
            InitializeComponent();
            // Replaces the window's content with the download control.
            Content = new DownloadProgressWindow(Url, path);
        }
        private void Window_Closed(object sender, System.EventArgs e)
        {
            Owner?.Activate();
        }


    }
}
