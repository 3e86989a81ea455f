/*
 * Shows a start window whose progress bar and status label are set together by one method, either
 * through the bar's UI-thread dispatcher or by direct assignment.
 */
using System;
using System.Windows;
using System.Windows.Threading;

namespace Menu_Agility.Forms {
    /// <summary>
    /// Interaction logic for StartWindow.xaml
    /// </summary>
    public partial class StartWindow : Window {
        public StartWindow() {
            
            InitializeComponent();
        }
        public void UpdateProgressBar(string labelContent, double progressPercentage, bool access = true) {
            // Invoke waits until the Background-priority update runs, so worker threads can call
            // this.
            if (access)
                ProgressBar.Dispatcher.Invoke(() =>
                        {
                            ProgressBar.Value = progressPercentage;
                            ProcessLabel.Content = labelContent;
                        },
                    DispatcherPriority.Background
                );
            else
            {
                // The direct path expects the caller to be on the window's UI thread.
                ProgressBar.Value = progressPercentage;
                ProcessLabel.Content = labelContent  ;
            }

        }
    }
}
