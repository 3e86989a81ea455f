using System;
using System.IO;
using Newtonsoft.Json;
using AgilityLanguage;

namespace AgilityLogin
{
    /// <summary>
    /// AuthUtility class
    /// </summary>
    public class AuthUtility
    {
        /// <summary>
        /// Path of the remembered credentials file
        /// </summary>
        public static string AgilityRememberPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + StringTable.cg(2110480299);
        /// <summary>
        /// Currently authenticated user
        /// </summary>
        public static AgilityDataManagement.Models.User.User UserAuthenticated = new AgilityDataManagement.Models.User.User();
    }
}
