using System.Windows;

namespace AgilityRecorderComponents.SupportForms
{
    /// <summary>
    /// Window asking for the master key. The player keeps a field of this type that nothing sets or shows.
    /// </summary>
    public class MasterKeyWindow : Window
    {
    }
}
