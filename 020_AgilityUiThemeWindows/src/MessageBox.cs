using System.Windows;

namespace AgilityUiTheme.Windows
{
    /// <summary>
    /// Message box of the theme, called in the forms of System.Windows.MessageBox.
    /// </summary>
    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageBoxText, string caption)
        {
            return System.Windows.MessageBox.Show(messageBoxText, caption);
        }

        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button)
        {
            return System.Windows.MessageBox.Show(messageBoxText, caption, button);
        }

        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon)
        {
            return System.Windows.MessageBox.Show(messageBoxText, caption, button, icon);
        }

        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon, MessageBoxResult defaultResult)
        {
            return System.Windows.MessageBox.Show(messageBoxText, caption, button, icon, defaultResult);
        }

        public static MessageBoxResult Show(Window owner, string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon, MessageBoxResult defaultResult, int options)
        {
            // Without an owner window the box is shown on its own.
            if (owner == null)
                return System.Windows.MessageBox.Show(messageBoxText, caption, button, icon, defaultResult, (MessageBoxOptions)options);

            return System.Windows.MessageBox.Show(owner, messageBoxText, caption, button, icon, defaultResult, (MessageBoxOptions)options);
        }
    }
}
