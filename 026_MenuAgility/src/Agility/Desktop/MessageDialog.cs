/*
 * Shows a topmost window with a title and a message, widened to fit the text, that closes when its
 * button is clicked or by itself about two seconds after it is created.
 */
using System;
using System.Threading;
using System.Windows;
using System.Windows.Controls;

namespace Agility.Desktop
{
    /// <summary>
    ///     Lógica de interacción para ContentWait.xaml
    /// </summary>
    public sealed partial class MessageDialog : Window
    {
        public MessageDialog(string title, string message)
        {
            InitializeComponent();
            Title = title;
            MessageLabel.Content = message;
            Topmost = true;
            ResizeToText();
            // One-shot thread-pool timer: a period of 0 fires the callback once, 2000 ms after
            // creation.
            new Timer(ThreadFunction, null, 2000, 0);

        }

        public void ResizeToText()
        {

            var textLength = MessageLabel.Content.ToString().Length;
            // Assumes about 7 units per character. A 20-character message gives a 140-wide label,
            // a 155-wide window and a button left margin of 155/2 - 47 = 30.5.
            var labelWidth = textLength * 7;

            Width = labelWidth + 15;
            MessageLabel.Width = labelWidth;
            var newXpos = Width / 2 - 47;
            OkButton.Margin = new Thickness(newXpos, OkButton.Margin.Top, OkButton.Margin.Right, OkButton.Margin.Bottom);
        }

        private void ThreadFunction(object data)
        {
            Action action = () =>
            {
                Close();

            };
            // The timer callback runs off the UI thread, so Close is queued on the dispatcher.
            Dispatcher.BeginInvoke(action);
        }

        private void ButtonClose(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
