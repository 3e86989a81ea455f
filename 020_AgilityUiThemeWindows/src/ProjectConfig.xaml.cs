using AgilityDataManagement.Models.AgilityProject;
using AgilityFramework.Playback.Global;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Button = System.Windows.Controls.Button;
using ComboBox = System.Windows.Controls.ComboBox;
using DatePicker = System.Windows.Controls.DatePicker;
using TextBox = System.Windows.Controls.TextBox;

namespace AgilityUiTheme.Windows
{
    /// <summary>
    /// Логика взаимодействия для ProjectConfig.xaml
    /// </summary>
    public partial class ProjectConfigUc : UserControl
    {
        private enum ControlKind
        {
            ComboBox,
            PasswordBox,
            TextBox,
            DatePicker,
            Button
        }

        public ProjectConfigUc()
        {
            InitializeComponent();
        }

        public void UpdateItems()
        {
            // The list shows the settings collection itself, so the add and delete handlers edit
            // that collection directly.
            SettingsItems.ItemsSource = Global.AutomationData.AgilityConfiguration.AgilityProjectSettings.AutomationSettings;
        }
        
        private void DelBtnOnClick(object sender, RoutedEventArgs e)
        {
            // Each row's DataContext is its setting; a click from anything else is ignored.
            if ((sender as FrameworkElement)?.DataContext is not AutomationSetting automationSetting)
                return;

            // The entry is found by name and value, not by reference, so with duplicates the first
            // matching entry is removed.
            automationSetting = Global.AutomationData.AgilityConfiguration.AgilityProjectSettings.AutomationSettings.FirstOrDefault(x => x.VariableName == automationSetting.VariableName && x.Value == automationSetting.Value);
            
            if (automationSetting == null)
                return;

            Global.AutomationData.AgilityConfiguration.AgilityProjectSettings.AutomationSettings.Remove(automationSetting);
        }
        
        private void ShowAddItemsBtn_OnClick(object sender, RoutedEventArgs e)
        {
            // A new row starts as a default AutomationSetting that is appended at the end.
            Global.AutomationData.AgilityConfiguration.AgilityProjectSettings.AutomationSettings.Add(new AutomationSetting());
        }
        
        private void ComboBoxChanged(object sender, SelectionChangedEventArgs e)
        {
            var control = (sender as ComboBox);
            // A cleared selection, or more than one added item, passes null; otherwise the item's
            // text.
            SetControlValue(e.AddedItems.Count > 1 || e.AddedItems.Count == 0 ? null : e.AddedItems[0]?.ToString(), GetControl(control, ControlKind.ComboBox, control?.Name, out var _));
        }

        private void PasswordChanged(object sender, RoutedEventArgs e)
        {
            if (sender is not PasswordBox passBox)
                return;
            
            // The out position indexes AutomationSettings directly, so it is used only after a
            // control is found.
            if(GetControl(passBox, ControlKind.PasswordBox, passBox.Name, out var listPosition) == null)
                return;

            Global.AutomationData.AgilityConfiguration.AgilityProjectSettings.AutomationSettings[listPosition].Value = passBox.Password;
        }
        
        #region Get collections of type DependencyObject

        /// <summary>
        /// Depth-first and lazy: each match comes before its own descendants, and a null root
        /// yields nothing.
        /// </summary>
        private static IEnumerable<T> GetCollection<T>(DependencyObject depObj) where T : DependencyObject
        {
            if (depObj != null)
            {
                for (int i = 0; i < VisualTreeHelper.GetChildrenCount(depObj); i++)
                {
                    DependencyObject child = VisualTreeHelper.GetChild(depObj, i);
                    if (child is T dependencyObject)
                    {
                        yield return dependencyObject;
                    }

                    foreach (T childOfChild in GetCollection<T>(child))
                    {
                        yield return childOfChild;
                    }
                }
            }
        }
        
        #endregion
        
        #region  Get controls

        private void LeaveSettingsFolder(object sender, RoutedEventArgs e)
        {
            var projectSettingsFolder = new System.Windows.Forms.FolderBrowserDialog {ShowNewFolderButton = true};
            // The dialog result goes along with the path, since the path alone does not show a
            // cancel.
            SetControlValue(sender, projectSettingsFolder.ShowDialog(), projectSettingsFolder.SelectedPath);
        }

        private void LeaveSettingsFile(object sender, RoutedEventArgs e)
        {
            // With single selection, FileName holds the one chosen file.
            var projectSettingsFile = new System.Windows.Forms.OpenFileDialog {Multiselect = false};
            SetControlValue(sender, projectSettingsFile.ShowDialog(), projectSettingsFile.FileName);
        }

        #endregion

        #region Save config

        public void SaveConfig()
        {
            // No handler here calls this; edits stay in memory until the host saves.
            Global.AutomationData.SaveToConfigurationFile();
        }

        #endregion

        #region Only number

        private void PreviewTextInputOnly_Number(object sender, TextCompositionEventArgs e)
        {
            Regex regex = new Regex(@"[^0-9]+", RegexOptions.ECMAScript);
            e.Handled = !regex.IsMatch(e.Text);
        }

        private void SpaceForbidden(object sender, KeyEventArgs e)
        {
            // Space is blocked in PreviewKeyDown because a TextBox does not report it through
            // PreviewTextInput.
            if (e.Key == Key.Space)
                e.Handled = true;
        }
        
        #endregion
    }
}
