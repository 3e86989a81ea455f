/*
 * A progress window that shows a title and a name label and fills its bar up to a target value.
 * SetParameters sets both labels, then hands the fill to a pool thread. That thread sleeps between
 * steps and pushes each value onto the UI thread through the bar's dispatcher. Dispose closes the
 * window.
 */
using System;
using System.Threading;
using System.Windows;
using System.Windows.Input;

namespace AgilityUiTheme.Windows
{
    public partial class ProgressBar : Window, IDisposable
    {
        public ProgressBar()
        {
            InitializeComponent();
        }

        public ProgressBar(bool visibility) : this()
        {
            SetVisibility(visibility);
        }

        ~ProgressBar()
        {
        }

        private void SetVisibility(bool visibility)
        {
            Visibility = visibility ? Visibility.Visible : Visibility.Hidden;
        }

        private void SetProgressValue(int value)
        {
            for (int i = 0; i < value; i++)
            {
                // Each step waits 50 ms on a pool thread, so a value of 40 fills the bar in about 2 s
                // while the window keeps redrawing.
                Thread.Sleep(50);
                ProgressIndicator.Dispatcher?.Invoke(() => { 
                    // Invoke is synchronous, so i is read before the loop moves on; the bar takes
                    // the values 0 to value − 1.
                    ProgressIndicator.Value = i;
                });
            }
        }

        public void SetParameters(string title, string nameProgress, int value)
        {
            TitleLabel.Content = title;
            NameLabel.Content = nameProgress;
            ThreadPool.QueueUserWorkItem(_ => SetProgressValue(value));
        }

        public void ShowProgress(bool value)
        {
            SetVisibility(value);
        }

        public void Dispose()
        {
            Close();
            // Closing the window is the whole cleanup, so finalization of the empty finalizer is
            // skipped.
            GC.SuppressFinalize(this);
        }
        
        private void MouseL_DragMove(object sender, MouseButtonEventArgs e)
        {
            if (e.ChangedButton == MouseButton.Left)
                DragMove();
        }
    }
}
