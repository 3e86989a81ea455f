using System.Reflection;
using System.Windows;
using AgilityLanguage;

namespace AgilityLogViewer
{
    /// <summary>
    /// Lógica de interacción para AboutWindow.xaml
    /// </summary>
    public partial class AboutWindow
    {
        /// <summary>
        ///     About Agility´s constructor
        /// </summary>
        public AboutWindow()
        {
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterScreen;
            // Reads the version resource of the file the executing assembly was loaded from.
            var myFileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
            txtVersion.Text = LanguageManager.GetString("AgilityStudio_About_Version");
            // Each text is the label, one space, then the value; a null value leaves only the
            // label and a trailing space.
            txtVersion.Text += " " + myFileVersionInfo.FileVersion;

            txtCompany.Text = LanguageManager.GetString("AgilityStudio_About_Company");
            txtCompany.Text += " " + myFileVersionInfo.CompanyName;
            txtProduct.Text = LanguageManager.GetString("AgilityStudio_About_Product");
            txtProduct.Text += " " + myFileVersionInfo.ProductName;
            txtCopyright.Text = LanguageManager.GetString("AgilityStudio_About_Company");
            txtCopyright.Text += " " + myFileVersionInfo.LegalCopyright;
        }
    }
}
