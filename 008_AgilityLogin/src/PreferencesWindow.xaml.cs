using System;
using System.Windows;
using System.Windows.Controls;
using AgilityDataManagement;
using AgilityLanguage;

namespace AgilityLogin;

/// <summary>
///     Fenêtre qui affiche les préférences
/// </summary>
public partial class PreferencesWindow
{
    public readonly DataManagement DataManagement;
    public bool AnyItemChanged;

    public PreferencesWindow(DataManagement dataManagement)
    {
        DataManagement = dataManagement ?? new DataManagement(string.Empty);
        InitializeComponent();
        Loaded += (sender, e) => { Activate(); };
        fillContent();
    }

    /// <summary>
    ///     Remplir le panel avec les préférences actuelles
    /// </summary>
    private void fillContent()
    {
        LanguageComboBox.ItemsSource = Enum.GetValues(typeof(Language));
        LanguageComboBox.Text = DataManagement.AgilityConfiguration.UserSettings.Preferences?.Language ?? string.Empty;
        OAuth2CheckBox.IsChecked = DataManagement.AgilityConfiguration.UserSettings.Preferences.OAuth2;
    }

    /// <summary>
    ///     Permet de sauvegarder quand l'utilisateur change de langue
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void CbLanguages_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
    {
        AnyItemChanged = true;
        DataManagement.AgilityConfiguration.UserSettings.Preferences.Language = LanguageComboBox.SelectedItem.ToString();
        LanguageManager.SetLanguage(DataManagement.AgilityConfiguration.UserSettings.Preferences.Language);
        DataManagement.SaveToConfigurationFile();
    }

    /// <summary>
    ///     Permet de sauvegarder quand l'utilisateur choisit d'utiliser l'authentification OAuth2
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void CbxAuthentication_OnChecked(object sender, RoutedEventArgs e)
    {
        AnyItemChanged = true;
        DataManagement.AgilityConfiguration.UserSettings.Preferences.OAuth2 = (bool)OAuth2CheckBox.IsChecked;
        DataManagement.SaveToConfigurationFile();
    }

    /// <summary>
    ///     Permet de sauvegarder quand l'utilisateur choisit de ne plus utiliser l'authentification OAuth2
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void CbxAuthentication_OnUnchecked(object sender, RoutedEventArgs e)
    {
        AnyItemChanged = true;
        DataManagement.AgilityConfiguration.UserSettings.Preferences.OAuth2 = (bool)OAuth2CheckBox.IsChecked;
        DataManagement.SaveToConfigurationFile();
    }
}
