using System.Windows;

namespace Menu_Agility.Forms
{
    /// <summary>
    /// Lógica de interacción para IncomingMessage.xaml
    /// </summary>
    public partial class IncomingMessage : Window
    {
        public IncomingMessage()
        {
            // Loads the XAML layout, so it must run before any element is used.
            InitializeComponent();
        }
    }
}
