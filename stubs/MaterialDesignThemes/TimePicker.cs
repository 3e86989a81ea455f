// Plain stand-in for MaterialDesignThemes' TimePicker (not served here): a text box holding the time as text.
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://materialdesigninxaml.net/winfx/xaml/themes", "MaterialDesignThemes.Wpf")]

namespace MaterialDesignThemes.Wpf
{
    public class TimePicker : TextBox
    {
        public bool Is24Hours { get; set; }

        public bool IsInvalidTextAllowed { get; set; }
    }
}
