/*
 * Lets the user edit the automation settings list held in Global.AutomationData, where each row's
 * controls have an AutomationSetting as DataContext. The combo, date picker, password box and
 * browse-button handlers resolve the row's setting and write the chosen type or value back into
 * that shared list. GetControl finds the setting's index in the list and, when needed, the sibling
 * control of a given kind in the same row panel. Rows are added to and removed from the list
 * directly, and SaveConfig writes it out.
 */
using AgilityDataManagement.Models.AgilityProject;
using AgilityFramework.Playback;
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
        /// <summary>
        /// Member names match the WPF class names, because GetControl compares
        /// controlKind.ToString() with the control's runtime type name.
        /// </summary>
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
            SettingsItems.ItemsSource = Global.AutomationData.AgilityConfiguration.AgilityProjectSettings.AutomationSettings;
        }
        
        private void DelBtnOnClick(object sender, RoutedEventArgs e)
        {
            if ((sender as FrameworkElement)?.DataContext is not AutomationSetting automationSetting)
                return;

            // The row is looked up again by Name and Value rather than by reference, so when two
            // rows share both, the earliest of them is the one removed.
            automationSetting = Global.AutomationData.AgilityConfiguration.AgilityProjectSettings.AutomationSettings.FirstOrDefault(x => x.Name == automationSetting.Name && x.Value == automationSetting.Value);
            
            if (automationSetting == null)
                return;

            Global.AutomationData.AgilityConfiguration.AgilityProjectSettings.AutomationSettings.Remove(automationSetting);
        }
        
        private void ShowAddItemsBtn_OnClick(object sender, RoutedEventArgs e)
        {
            // Adds a blank setting to the shared list for the user to fill in.
            Global.AutomationData.AgilityConfiguration.AgilityProjectSettings.AutomationSettings.Add(new AutomationSetting());
        }
        
        private void ComboBoxChanged(object sender, SelectionChangedEventArgs e)
        {
            var control = (sender as ComboBox);
            // Only a single added item is used; no added item (a cleared selection) or several
            // give null, which SetControlValue then stores as the setting's Type.
            SetControlValue(e.AddedItems.Count > 1 || e.AddedItems.Count == 0 ? null : e.AddedItems[0]?.ToString(), GetControl(control, ControlKind.ComboBox, control?.Name, out var _));
        }

        private void ComboBoxLoaded(object sender, RoutedEventArgs e)
        {
            // The combo offers the variable types and shows the row's own type.
            if (sender is not ComboBox comboBox || comboBox.DataContext is not AutomationSetting automationSetting)
                return;

            comboBox.ItemsSource = AutomationSetting.ComboBoxItems;
            comboBox.SelectedItem = automationSetting.Type;
        }

        private void DatePickerChanged(object sender, SelectionChangedEventArgs e)
        {
            var control = (sender as DatePicker);
            // A cleared date gives null; otherwise the date's ToString text, in the current
            // culture's format, becomes the setting's Value.
            SetControlValue(control?.SelectedDate?.ToString(), GetControl(control, ControlKind.DatePicker, control?.Name, out var _));
        }

        private void PasswordChanged(object sender, RoutedEventArgs e)
        {
            if (sender is not PasswordBox passBox)
                return;
            
            // The password box matches its own kind, so GetControl returns it and listPosition
            // holds the row's index in the list; a setting not in the list gives -1 and stops
            // here.
            if(GetControl(passBox, ControlKind.PasswordBox, passBox.Name, out var listPosition) == null)
                return;

            Global.AutomationData.AgilityConfiguration.AgilityProjectSettings.AutomationSettings[listPosition].Value = passBox.Password;
        }
        
        #region Get collections of type DependencyObject

        /// <summary>
        /// Walks the visual tree depth first and lazily, yielding every descendant of type T in
        /// pre-order; depObj itself is not yielded, and null yields nothing.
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

        /// <summary>
        /// Finds the control of the given kind in the row of the given control; the row's setting gives the
        /// list position in AutomationSettings. Null when the control belongs to no setting.
        /// </summary>
        private FrameworkElement GetControl(FrameworkElement control, ControlKind controlKind, string name, out int listPosition)
        {
            // IndexOf finds the row's setting in the shared list; a control whose DataContext is
            // not an AutomationSetting, or whose setting is not in the list, gives -1.
            listPosition = control?.DataContext is AutomationSetting automationSetting
                ? Global.AutomationData.AgilityConfiguration.AgilityProjectSettings.AutomationSettings.IndexOf(automationSetting)
                : -1;

            if (listPosition < 0)
                return null;

            // Matching is by type name: a TextBox asked for ControlKind.TextBox returns itself,
            // while a browse Button asked for TextBox falls through to its siblings.
            if (control.GetType().Name == controlKind.ToString())
                return control;

            // Searches only the direct children of the control's parent Panel, which is the row;
            // the first child of the wanted kind wins, and a parent that is not a Panel gives
            // null.
            return (control.Parent as Panel)?.Children.OfType<FrameworkElement>().FirstOrDefault(x => x.GetType().Name == controlKind.ToString());
        }

        private void SetControlValue(string value, FrameworkElement control)
        {
            // The combo holds the setting's type; every other control holds its value.
            if (control?.DataContext is not AutomationSetting automationSetting)
                return;

            if (control is ComboBox)
                automationSetting.Type = value;
            else
                automationSetting.Value = value;
        }

        private void SetControlValue(object sender, System.Windows.Forms.DialogResult dialogResult, string path)
        {
            // A cancelled dialog leaves the row as it was; a chosen path goes into the row's text box.
            if (dialogResult != System.Windows.Forms.DialogResult.OK)
                return;

            if (GetControl(sender as FrameworkElement, ControlKind.TextBox, null, out var _) is not TextBox textBox)
                return;

            textBox.Text = path;
            // The path is also written into the row's setting as its Value, besides being shown in
            // the box.
            SetControlValue(path, textBox);
        }

        private void LeaveSettingsFolder(object sender, RoutedEventArgs e)
        {
            var projectSettingsFolder = new System.Windows.Forms.FolderBrowserDialog {ShowNewFolderButton = true};
            SetControlValue(sender, projectSettingsFolder.ShowDialog(), projectSettingsFolder.SelectedPath);
        }

        private void LeaveSettingsFile(object sender, RoutedEventArgs e)
        {
            var projectSettingsFile = new System.Windows.Forms.OpenFileDialog {Multiselect = false};
            SetControlValue(sender, projectSettingsFile.ShowDialog(), projectSettingsFile.FileName);
        }

        #endregion

        #region Save config

        public void SaveConfig()
        {
            // Saving is handed entirely to the shared automation data, which holds the same list
            // this control edits.
            Global.AutomationData.SaveToConfigurationFile();
        }

        #endregion

        #region Only number

        private void PreviewTextInputOnly_Number(object sender, TextCompositionEventArgs e)
        {
            // The pattern matches any run of non-digits, so typed text like "5" passes, while "a"
            // or "5a" is marked handled and never reaches the box.
            Regex regex = new Regex(@"[^0-9]+", RegexOptions.ECMAScript);
            e.Handled = regex.IsMatch(e.Text);
        }

        private void SpaceForbidden(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Space)
                e.Handled = true;
        }
        
        #endregion
    }
}
