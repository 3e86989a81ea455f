using System.Windows;
using System.Windows.Controls;
using AgilityDataManagement.Models.AgilityProject;
using Microsoft.Win32;

namespace AgilityRecorderComponents.Playback
{
    /// <summary>
    /// Modes in which the player presents an automation (project property <c>AgilityRunPresentationMode</c>).
    /// No file in the repository names them.
    /// </summary>
    public enum PresentationMode
    {
    }

    /// <summary>
    /// Playback control of the player: opens an automation file and holds the state of its run (running, paused,
    /// stopped). The engine that runs the nodes of an automation is not in the repository.
    /// </summary>
    public class UcPlayback : UserControl
    {
        private readonly Button executeButton = new Button { Content = "Execute" };
        private readonly Button openFileButton = new Button { Content = "Open" };
        private AutomationConfig sequenceFile;
        private bool running;
        private bool paused;

        public UcPlayback()
        {
            executeButton.Click += (sender, e) => ExecuteAuto();
            openFileButton.Click += OpenFileButton_Click;
            var buttons = new StackPanel { Orientation = Orientation.Horizontal };
            buttons.Children.Add(openFileButton);
            buttons.Children.Add(executeButton);
            Content = buttons;
        }

        public TabControl TabControl { get; set; }

        public TabItem CurrentTabItem { get; set; }

        public PresentationMode PresentationMode { get; set; }

        public bool HideExecuteButton
        {
            get => executeButton.Visibility != Visibility.Visible;
            set => executeButton.Visibility = value ? Visibility.Collapsed : Visibility.Visible;
        }

        public bool HideOpenFileButton
        {
            get => openFileButton.Visibility != Visibility.Visible;
            set => openFileButton.Visibility = value ? Visibility.Collapsed : Visibility.Visible;
        }

        /// <summary>
        /// Opens an automation file; null when it does not exist.
        /// </summary>
        public AutomationConfig OpenFile(string path, bool isPlayback, string languageFile, bool isOpeningFromCommandLine)
        {
            StopExecution();
            sequenceFile = System.IO.File.Exists(path) ? SequenceFile.Read(path) : null;
            return sequenceFile;
        }

        /// <summary>
        /// Starts the run of the open automation; false when none is open.
        /// </summary>
        public bool ExecuteAuto()
        {
            if (sequenceFile == null)
                return false;
            running = true;
            paused = false;
            return true;
        }

        public void PauseResumeExecution(bool pauseFromApplication)
        {
            if (!running)
                return;
            paused = pauseFromApplication || !paused;
        }

        public void StopExecution()
        {
            running = false;
            paused = false;
        }

        private void OpenFileButton_Click(object sender, RoutedEventArgs e)
        {
            var browseFile = new OpenFileDialog { Multiselect = false };
            if (browseFile.ShowDialog() == true)
                OpenFile(browseFile.FileName, false, languageFile: string.Empty, isOpeningFromCommandLine: false);
        }
    }
}
