/*
 * Code-behind for the preferences window: a left-button press wired to MouseL_DragMove drags the
 * window, and the close handler simply closes it.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;

namespace AgilityUiTheme.Windows
{
    public partial class PreferencesWindow : Window
    {
        public PreferencesWindow()
        {
            InitializeComponent();
        }

        private void MouseL_DragMove(object sender, MouseButtonEventArgs e)
        {
            // Only the left button starts a drag, since DragMove needs the left button to be down.
            if (e.ChangedButton == MouseButton.Left)
                DragMove();
        }

        private void PreferencesWindow_Closing(object sender, CancelEventArgs e)
        {
        }
        
        private void CloseWindow_Click(object sender, MouseButtonEventArgs e)
        {
            Close();
        }
    }
}
