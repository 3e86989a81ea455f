/*
 * Lists the supported languages; each lowercased name selects a folder of XAML string
 * dictionaries.
 */
namespace AgilityLanguage
{
	public enum Language
	{
		/// <summary>
		/// En is the fallback when a language string fails to parse.
		/// </summary>
		En = 0,
		Es = 1,
	}
}
