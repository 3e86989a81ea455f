/*
 * Dialog that accepts only a key derived from today's date and closes with DialogResult true when
 * the typed value matches. Any other entry shows an error and leaves the window open. The expected
 * key changes every day.
 */
using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Windows;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;

namespace Menu_Agility.Forms
{
    /// <summary>
    /// Lógica de interacción para MasterPasswordWindow.xaml
    /// </summary>
    public partial class MasterPasswordWindow
    {
        #region Fields
        private readonly string treeKey;
        #endregion Fields

        #region Constructors

        public MasterPasswordWindow(string treeKey)
        {
            this.treeKey = treeKey;
            InitializeComponent();
        }

        #endregion Constructors

        #region Mehods

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            // The expected key is built in steps: encrypt a text stamped with today's date, hash
            // it with SHA-256, and write the hash as 64 uppercase hex characters. The hex string
            // is then doubled to 128 characters and a 16-character slice is chosen by the day of
            // the month. The comparison with the typed text is exact and case-sensitive.
            var key = MenuAgilityEncryption
                .Encrypt("1", $"MASTER_KEY_PREFIX{DateTime.Today:ddMMyyyy}MASTER_KEY_SUFFIX");
            var hash = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(key));
            key = hash.Aggregate("", (current, b) => current + b.ToString("x2")).ToUpper();
            key = GetPasswordByDay(key + key, DateTime.Today.Day);

            if (key.Equals(txtKey.Text))
            {
                DialogResult = true;
                Close();
            }
            else
            {
                MessageBox.Show("La llave ingresada no es valida", "Arbol Vencido",MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        /// <summary>
        /// Worked example: on day 31 the slice starts at 62 and ends at 78, which stays inside the
        /// 128-character doubled hash.
        /// </summary>
        private string GetPasswordByDay(string completeKey, int day) => completeKey.Substring(day * 2, 16);

        #endregion Mehods
    }
}
