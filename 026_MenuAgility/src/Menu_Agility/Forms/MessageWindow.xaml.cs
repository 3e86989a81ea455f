/*
 * Topmost popup that sizes itself to its message and closes either when the button is clicked or
 * by itself after two seconds.
 */
using System.Threading;
using System.Windows;

namespace Menu_Agility.Forms
{
    /// <summary>
    /// Lógica de interacción para MessageWindow.xaml
    /// </summary>
    public partial class MessageWindow
    {
        public MessageWindow(string title, string message)
        {
            InitializeComponent();
            Title = title;
            lblName.Content = message;
            Topmost = true;
            FixWindowWidth();
            // One-shot timer: it fires once after 2000 ms, because the period is Timeout.Infinite.
            new Timer(TimerComplete, null, 2000, Timeout.Infinite);
        }

        /// <summary>
        /// Width is estimated at 7 pixels per character. For example, 20 characters give a 140
        /// label, a 155 window and a button left margin of 155/2 − 47 = 30.5.
        /// </summary>
        public void FixWindowWidth()
        {
            var textLength = lblName.Content.ToString().Length;
            var labelWidth = textLength * 7;
            Width = labelWidth + 15;
            lblName.Width = labelWidth;
            var newButtonMargin = (Width / 2) - 47;
            btnAceptar.Margin = new Thickness(newButtonMargin, btnAceptar.Margin.Top, btnAceptar.Margin.Right, btnAceptar.Margin.Bottom);
        }

        private void TimerComplete(object state)
        {
            // The timer callback runs on a thread-pool thread, so Close is marshalled onto the
            // window's dispatcher.
            Dispatcher.BeginInvoke((System.Action) (() =>
            {
                Close();
            }));
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
