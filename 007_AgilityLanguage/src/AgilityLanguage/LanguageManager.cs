using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using AgilityFramework;
using AgilityFramework.Utility;

namespace AgilityLanguage
{
	public class LanguageManager
	{
		#region Language management
		private static Language? _language = null;
		/// <summary>
		/// Gets the application language.
		/// </summary>
		/// <value>
		/// The language.
		/// </value>
		public static Language Language
		{
			get
			{
				// Throws until a language has been set.
				if (!_language.HasValue)
					throw new AgilityFramework.Exceptions.LanguageNullException();

				return _language.Value;
			}
			set => _language = value;
		}
		#endregion

		#region Events management

		private static readonly object _languageChangeEventHandlerLock = new object();
		private static EventHandler _languageChangeEventHandler;
		/// <summary>
		/// Occurs when [on update languege].
		/// </summary>
		public static event EventHandler OnUpdateLanguage
		{
			add
			{
				// The lock keeps concurrent add and remove from losing handlers.
				lock (_languageChangeEventHandlerLock)
				{
					_languageChangeEventHandler = (EventHandler)Delegate.Combine(_languageChangeEventHandler, value);
				}
			}
			remove
			{
				lock (_languageChangeEventHandlerLock)
				{
					_languageChangeEventHandler = (EventHandler)Delegate.Remove(_languageChangeEventHandler, value);
				}
			}
		}

		#endregion

		#region Language files management
		private static readonly List<string> _dictionaryList = new List<string>();
		private static readonly List<ResourceDictionary> _actualResourceDictionaries = new List<ResourceDictionary>();
		private static List<ResourceDictionary> GetActualResourceDictionaries()
		{
			return _actualResourceDictionaries;
		}

		private static AgilityMode _application;
		private static AgilityMode GetApplication()
		{
			return _application;
		}
		private static void SetApplication(AgilityMode value)
		{
			_application = value;
		}

		/// <summary>
		/// Loads the language files.
		/// </summary>
		/// <param name="application">The application.</param>
		/// <param name="additionalDictionaries">The additional dictionaries.</param>
		public static void LoadLanguageFiles(AgilityMode application, string[] additionalDictionaries = null)
		{
			SetApplication(application);

			_dictionaryList.AddRange(new string[] { GetApplication().ToString(), "Common" });

			// Add additional dictionaries for new applications
			if (additionalDictionaries != null)
				_dictionaryList.AddRange(additionalDictionaries);
		}

		/// <summary>
		/// Sets the current Language.
		/// </summary>
		/// <param name="lang">The language.</param>
		public static void SetLanguage(string lang)
		{
			// Parsing ignores case, so "es" and "ES" both give Es; null or unparsable text falls
			// back to En.
			Language = Enum.TryParse(lang, true, out Language l) ? l : Language.En;


			// Empty until LoadLanguageFiles runs, so then only preferences and listeners are
			// updated.
			foreach (var dictionary in _dictionaryList)
				UpdateLanguageDictionaries(dictionary);

			// The raw lang text is saved, and only when the whole settings chain exists.
			if (AgilityFramework.Utility.ConstantsUtility.DataManagement?.AgilityConfiguration?.UserSettings?.Preferences != null)
				AgilityFramework.Utility.ConstantsUtility.DataManagement.AgilityConfiguration.UserSettings.Preferences.Language = lang;

			// Raised after the dictionaries are swapped so handlers read new texts; the sender is
			// the Language value.
			_languageChangeEventHandler?.Invoke(Language, EventArgs.Empty);
		}

		private static void UpdateLanguageDictionaries(string dictName)
		{
			var dictionary = GetLanguageResourceDictionary(dictName);

			// A name not merged yet gets its dictionary on the first load.
			if (dictionary == null)
				dictionary = new ResourceDictionary();

			// Re-adding after the Source change puts the dictionary last, and later merged
			// dictionaries win key lookups.
			Application.Current.Resources.MergedDictionaries.Remove(dictionary);

			// For Es and "Common" this gives
			// "pack://application:,,,/AgilityLanguage;component/Languages/es/Common.xaml".
			dictionary.Source = new System.Uri("pack://application:,,,/AgilityLanguage;component/Languages/"
					+ Language.ToString().ToLower() + "/"
					+ dictName +
					".xaml", System.UriKind.Absolute);

			Application.Current.Resources.MergedDictionaries.Add(dictionary);
			GetActualResourceDictionaries().Add(dictionary);
		}

		/// <summary>
		/// Gets the language resource dictionary by the language.
		/// </summary>
		/// <returns></returns>
		private static ResourceDictionary GetLanguageResourceDictionary(string dictName)
		{
			if (!string.IsNullOrWhiteSpace(dictName))
				return Application.Current.Resources.MergedDictionaries.FirstOrDefault(d => d.Source != null && d.Source.OriginalString.Contains("/" + dictName + ".xaml"));
			return null;
		}

		#endregion

		#region Read string methods

		/// <summary>
		/// Gets the string from the implementated languages.
		/// </summary>
		/// <param name="key">The key.</param>
		/// <returns></returns>
		public static string GetString(string key)
		{
			// The first dictionary holding the key wins; a missing or non-string value gives an
			// empty string.
			var rd = GetActualResourceDictionaries().FirstOrDefault(r => r.Contains(key));

			if (rd == null)
				return string.Empty;
			else
				return (rd[key] as string)?.Replace("\\n", System.Environment.NewLine) ?? string.Empty;
		}

		/// <summary>
		/// Gets the error message in the selected language.
		/// </summary>
		/// <returns></returns>
		public static string GetErrorMessageTitle()
		{
			return GetString("Error");
		}

		#endregion
	}
}
