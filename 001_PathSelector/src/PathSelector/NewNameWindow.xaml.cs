/*
 * Shows a workspace chooser as an overlay inside the window rather than as a separate window.
 * ShowPicker shows it, disables the element given to SetTargetElement, and pumps the dispatcher
 * until OK or Cancel closes it, then returns which button was pressed. The list holds the names of
 * non-hidden .awfproj files in the folder shown in PathTextBox. SelectedItem defaults to that
 * folder's own name and reaches bindings through PropertyChanged.
 */
#pragma warning disable CS0108, CS1591

namespace PathSelector
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.IO;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using System.ComponentModel;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Shapes;
    using System.Threading;
    using System.Windows.Threading;
    using Microsoft.WindowsAPICodePack.Dialogs;
    using AgilityLanguage;

    public sealed partial class WorkspacePicker : UserControl, INotifyPropertyChanged
    {
        /// <summary>
        /// Must be set through SetTargetElement before ShowPicker, which dereferences it.
        /// </summary>
        UIElement _parent;
        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register("Title", typeof(string),
                typeof(WorkspacePicker), new UIPropertyMetadata(string.Empty, null));
        public static readonly DependencyProperty ProjectPathProperty = DependencyProperty.Register("ProjectPath", typeof(string),
                typeof(WorkspacePicker), new UIPropertyMetadata(string.Empty));
        public static readonly DependencyProperty ProjectNameProperty = DependencyProperty.Register("ProjectName", typeof(string),
                typeof(WorkspacePicker), new UIPropertyMetadata(string.Empty));
        public WorkspacePicker()
        {
            InitializeComponent();
            this.Visibility = Visibility.Hidden;
        }

        /// <summary>
        /// Set by Close to end the wait loop in ShowPicker.
        /// </summary>
        private bool _bEnd = false;
        /// <summary>
        /// Not reset by ShowPicker, so it keeps the last OK or Cancel result if the dispatcher
        /// shuts down first.
        /// </summary>
        private bool _bDialogResult = false;
        ObservableCollection<string> _itemsNameWorkSpaces = new ObservableCollection<string>();
        string _selectedItem;

        /// <summary>
        /// Searches only the top level of the folder. Example: with the path "C:\Work\Demo" the
        /// list gets each visible *.awfproj name without its extension, and "Demo" is selected.
        /// </summary>
        void Search()
        {
            string extension = "*.awfproj";
            // Directory.GetFiles throws if PathTextBox.Text is not an existing directory.
            var workspaceNames = Directory.GetFiles(PathTextBox.Text, extension).Where(f => (System.IO.File.GetAttributes(f) & System.IO.FileAttributes.Hidden) == 0).Select(System.IO.Path.GetFileNameWithoutExtension).ToArray();
            NameWorkSpaces.Clear();
            NameWorkSpaces.AddRange(workspaceNames);

            SelectedItem = System.IO.Path.GetFileNameWithoutExtension(PathTextBox.Text);

        }

        public ObservableCollection<string> NameWorkSpaces
        {
            get { return _itemsNameWorkSpaces; }
            set
            {
                _itemsNameWorkSpaces = value;
                RaisePropertyChanged("NameWorkSpaces");
            }
        }
        public string SelectedItem
        {
            get { return _selectedItem; }
            set
            {
                _selectedItem = value;
                RaisePropertyChanged("SelectedItem");
            }
        }

        public void SetTargetElement(UIElement parent)
        {
            _parent = parent;
        }

        #region Public Methode and Property
        public string Title
        {
            get { return (string)GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }

        /// <summary>
        /// Null or empty values are ignored, and a new name is added to the list once, so
        /// duplicates never appear.
        /// </summary>
        public string NewNameWorkSpace
        {
            get
            {
                return SelectedItem;
            }
            set
            {
                if (!String.IsNullOrEmpty(value))
                {
                    if (!NameWorkSpaces.Contains(value))
                    {
                        NameWorkSpaces.Add(value);
                    }
                    SelectedItem = value;
                }
            }
        }
        public string ProjectPath
        {
            get { return (string)GetValue(ProjectPathProperty); }
            set { SetValue(ProjectPathProperty, value); }
        }

        public string ProjectName
        {
            get { return (string)GetValue(ProjectNameProperty); }
            set { SetValue(ProjectNameProperty, value); }
        }

        /// <summary>
        /// Blocks its caller while keeping the UI responsive.
        /// </summary>
        public bool ShowPicker(string title)
        {
            Title = title;
            string[] sDir = PathTextBox.Text.Split('\\');
            // A path with at least one backslash is searched; a bare name or empty text is not.
            bool bSearch = sDir.Length > 1 ? true : false;
            if (bSearch)
            {
                Search();
            }
            this.Visibility = Visibility.Visible;
            _parent.IsEnabled = false;
            _bEnd = false;
            while (!_bEnd)
            {
                if (!Dispatcher.HasShutdownStarted &&
                       !Dispatcher.HasShutdownFinished)
                {
                    // An empty Background-priority delegate returns only after pending input and
                    // rendering work has run, so the OK and Cancel clicks are handled inside this
                    // loop.
                    Dispatcher.Invoke(DispatcherPriority.Background, new ThreadStart(delegate { }));
                    // The loop checks _bEnd about every 20 ms.
                    Thread.Sleep(20);
                }
                else break;
            }
            return _bDialogResult;
        }
        #endregion
        #region Private Methode and Property
        /// <summary>
        /// Setting _bEnd ends the ShowPicker loop on its next pass.
        /// </summary>
        private void Close()
        {
            _bEnd = true;
            this.Visibility = Visibility.Hidden;
            _parent.IsEnabled = true;
        }
        private void OnOkClick(object sender, RoutedEventArgs e)
        {
            _bDialogResult = true;
            Close();
        }
        private void OnCancelClick(object sender, RoutedEventArgs e)
        {
            _bDialogResult = false;
            Close();
        }

        /// <summary>
        /// A file is picked only to take its folder. Example: choosing "C:\Work\Demo\Demo.awfproj"
        /// sets the path to "C:\Work\Demo" and searches it.
        /// </summary>
        private void Button_Click(object sender, RoutedEventArgs e)
        {
            var dialog = new CommonOpenFileDialog();
            dialog.IsFolderPicker = false;
            dialog.EnsurePathExists = true;
            dialog.EnsureFileExists = false;
            dialog.EnsureValidNames = false;
            dialog.InitialDirectory = PathTextBox.Text;
            dialog.EnsureValidNames = false;
            if (dialog.ShowDialog() == CommonFileDialogResult.Ok)
            {
                PathTextBox.Text = System.IO.Path.GetDirectoryName(dialog.FileName);
                Search();
            }
        }

        #endregion

        #region Event handlers

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged with the given property name when anyone has subscribed.
        /// </summary>
        public void RaisePropertyChanged(string info)
        {

            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(info));
            }
        }

        #endregion
    }
}
