using System;
using System.IO;
using AgilityDataManagement;
using AgilityDataManagement.Models.User;

namespace AgilityFramework.Utility {
    /// <summary>
    /// Settings shared by the programs of the suite: configuration stores, folders, names and pipe keys.
    /// </summary>
    public static class ConstantsUtility {
        private static DataManagement _dataManagement;
        private static DataManagement _menuDataManagement;

        /// <summary>
        /// Configuration of the running program (AgilityConfiguration.CFG in its folder).
        /// </summary>
        public static DataManagement DataManagement {
            get => _dataManagement ?? (_dataManagement = new DataManagement());
            set => _dataManagement = value;
        }

        /// <summary>
        /// Configuration kept by the menu in the Agility folder.
        /// </summary>
        public static DataManagement MenuDataManagement {
            get => _menuDataManagement ??
                   (_menuDataManagement = new DataManagement(Path.Combine(Program.AGILITY_PATH, "AgilityConfiguration.CFG")));
            set => _menuDataManagement = value;
        }

        public static ControlRoomConnection ControlRoomConnection => DataManagement.AgilityConfiguration.ControlRoomConnection;

        public static AgilityConnection AgilityConnection { get; set; }

        public static AgilityMode AgilityMode { get; set; }

        public static readonly string BaseDirectoryLocation = AppDomain.CurrentDomain.BaseDirectory;

        public static readonly string MachineName = Environment.MachineName;

        public static readonly string BaseAutosFolder = Path.Combine(BaseDirectoryLocation, "Autos") + Path.DirectorySeparatorChar;

        public const string AgilityMonitorName = "agilitymonitor";

        public static readonly string AgilityMonitorFolder = Path.Combine(BaseDirectoryLocation, "AgilityMonitor") + Path.DirectorySeparatorChar;

        public const string AgilityIntercommunicationName = "AgilityIntercommunication";

        public const string AgilityStatusName = "AgilityStatusIcon";

        /// <summary>
        /// Action file of a menu instance; {0}: folder of the instance.
        /// </summary>
        public static readonly string IntercommunicationActionPath = Path.Combine("{0}", "Agility.action");

        public const string MenuAgilityDdeServer = "Agility";

        public const string PipeServerName = "Agility.ChromeHost";

        public const string LogKey = "LOG_KEY_PLACEHOLDER";

        public const string ExtAgt = ".agt";

        /// <summary>Extensions of automation files, in the order they are looked for.</summary>
        public static readonly string[] ExtArray = { "agt", "exe", "jar", "dll" };

        /// <summary>Files whose hash the manifest checks.</summary>
        public static readonly string[] ExtArrayValid = { ".exe", ".dll", ".jar" };

        /// <summary>Files the manifest leaves out.</summary>
        public static readonly string[] ExtArrayNoValid = { ".agt", ".zip" };

        public const string PipeKey = "Request";
        public const string ResponseTypeKey = "ResponseType";
        public const string Connection = "Connection";
        public const string Raw = "Raw";
        public const string RequestLogout = "RequestLogout";

        public const string Authentication = "auth/login";
        public const string Logout = "auth/logout";
        public const string TokenVerification = "auth/verify?source=";
        public const string Permission = "&permission=true";
    }
}
