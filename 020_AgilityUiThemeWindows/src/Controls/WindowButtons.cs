using System.Windows.Controls;

namespace AgilityUiTheme.Controls
{
    /// <summary>
    /// Title-bar button that closes the window or signs out; the host handles the click.
    /// </summary>
    public class CloseOrSignOutButton : Button
    {
        public CloseOrSignOutButton()
        {
            Content = "X";
        }
    }

    /// <summary>
    /// Title-bar button that minimizes the window; the host handles the click.
    /// </summary>
    public class MinimizeButton : Button
    {
        public MinimizeButton()
        {
            Content = "_";
        }
    }
}
