/*
 * Keeps the menu's catalogue of automations, checks each local copy against the catalogue's
 * version or hash, downloads and unpacks a new copy from the backend when they differ, and
 * launches it. InitializeFromXml, or InitializeFromMachine, which builds the same XML, fills the
 * static automation list and the group list. RunByName, RunByVersion and RunIfExists then go
 * through RunInternal, which calls HasVersionEqual, DownloadAuto and Execute in that order. A
 * download records the automation and its folder paths in instance fields, and the completion
 * handler reads them to unzip the package, write the encrypted hash manifest and refresh the
 * automation's path and run extension, so one download may be in flight per instance. Status,
 * notices and log lines leave through the event handlers; the only dialogs shown here are the
 * download error message boxes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows;
using System.Xml;
using AgilityDataManagement;
using AgilityDataManagement.Enums;
using AgilityDataManagement.Models.Machine;
using AgilityFramework.EventArgs;
using AgilityFramework.Persistence;
using AgilityFramework.Utility;
using AgilityLog;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;

namespace AgilityFramework.Automation
{
    public class AutosManager
    {
        /// <summary>
        /// Pairs an automation name with the time its run began.
        /// </summary>
        public struct ExecutionDetails
        {
            public string AutomationName { get; set; }
            public DateTime StartExcecution { get; set; }
        }

        /// <summary>
        /// How a catalogue entry is started. The XML type "run" maps to Run, "hidden" to Hidden,
        /// "component" to Url, and any other nonblank type to Default. RunComponent is given only
        /// to the built-in Intercommunication, Status and Monitor entries.
        /// </summary>
        public enum TypeAuto
        {
            Default,
            Run,
            Hidden,
            Url,
            Component,
            RunComponent
        }

        /// <summary>
        /// A menu group: Id is the group's Group attribute, GroupId its position in the tree
        /// counting from zero, and Gid its Cid, which is 0 when the attribute is absent or is not a
        /// short.
        /// </summary>
        public class Group
        {
            public Group(int id, int groupId, string name, int gid)
            {
                Id = id;
                SetName(name);
                SetGroupId(groupId);
                Gid = gid;
            }

            public int Id { get; set; }
            public int GroupId { get; private set; }

            private void SetGroupId(int value)
            {
                GroupId = value;
            }

            public int Gid { get; set; }
            public string Name { get; private set; }

            private void SetName(string value)
            {
                Name = value;
            }
        }

        /// <summary>
        /// One automation entry. Its Path, ExtensionRun and AgilityRun are filled from the files
        /// found on disk by HasAutoInLocalPath(ref), not from the catalogue.
        /// </summary>
        public class Auto
        {
            /// <summary>
            /// Holds the owning group's Group attribute, not a per-automation id, and is the value
            /// the download URI is built from.
            /// </summary>
            public int Id { get; set; }
            public int GroupId { get; set; }
            public string Name { get; set; }
            public string Header { get; set; }
            /// <summary>
            /// When Hash is true, this holds the expected package hash, upper-cased from the
            /// catalogue, instead of a version number, and HasVersionEqual checks it against the
            /// manifest rather than the file version.
            /// </summary>
            public string Version { get; set; }
            public string Path { get; set; }
            public string Extension { get; set; }
            public string ExtensionRun { get; set; }
            public string Url { get; set; }
            /// <summary>
            /// Example: Name "Report" with Extension "agt" gives "Report.agt", the package file
            /// name used for downloads and for the manifest.
            /// </summary>
            public string FullName => Name + @"." + Extension;
            /// <summary>
            /// ExtensionRun already carries its dot because it comes from FileInfo.Extension, so
            /// Name "Report" with ".exe" gives "Report.exe".
            /// </summary>
            public string FullRun => Name + ExtensionRun;
            public string AgilityRun { get; set; }
            public string Key { get; set; }
            /// <summary>
            /// Default is also the type chosen for any unrecognised XML type.
            /// </summary>
            public TypeAuto TypeAuto { get; set; } = TypeAuto.Default;
            public bool Hash { get; set; }
            public string Args { get; set; }
            public int ControlRoomId { get; set; } = 0;
            /// <summary>
            /// When true, Execute requires a connected Control Room and appends the value fetched
            /// from it to the arguments.
            /// </summary>
            public bool ControlRoomHasValues { get; set; } = false;
            public int ProcessId { get; set; } = 0;
            /// <summary>
            /// Set to false by RunInternal when a newer copy is needed but there is no internet
            /// access.
            /// </summary>
            public bool CanDownload { get; set; } = true;
        }

        /// <summary>
        /// The key passed to MenuAgilityEncryption both when the per-automation manifest is written
        /// and when it is read, so both sides depend on this one value.
        /// </summary>
        private static readonly string EncryptionKey = "ENCRYPTION_KEY_PLACEHOLDER";

        private List<Group> _groups;
        /// <summary>
        /// Static, so every instance shares one list, and each constructor or InitializeFromXml
        /// call replaces it for all of them.
        /// </summary>
        private static List<Auto> _autos;
        private readonly string _localPath;

        /// <summary>
        /// Set by DownloadAuto and read by the completion handler. Because Auto is a class,
        /// refreshing the entry through this field also updates the caller's entry.
        /// </summary>
        private Auto _autoUpdating = null;
        /// <summary>
        /// Item1 is the unpack folder and Item2 the downloaded package path inside it, both
        /// produced by GetPaths.
        /// </summary>
        private Tuple<string, string> _paths = null;
        /// <summary>
        /// Signalled by the completion and failure handlers; an asynchronous download waits on it
        /// for up to five minutes.
        /// </summary>
        private readonly AutoResetEvent _downloadCompleted = new AutoResetEvent(false);

        /// <summary>
        /// When false, HasVersionEqual treats any locally found automation as current, so nothing
        /// is downloaded.
        /// </summary>
        public bool AutomaticUpdate;
        /// <summary>
        /// Set during InitializeFromXml to the Cid of the last group read.
        /// </summary>
        public string CompanyId { get; set; }
        /// <summary>
        /// Read by GetMonitorAuto when InitializeFromXml runs with the monitor enabled.
        /// </summary>
        public CompanySettings MonitorSettings { get; set; }

        /// <summary>
        /// Replaced by each InitializeFromXml call. Execute and the driver download in
        /// HasAutoInLocalPath use it, while most other methods take the connection as a parameter.
        /// </summary>
        private AgilityConnection Connection { get; set; }

        /// <summary>
        /// Turned on by InitializeFromXml when any entry has Control Room values, and never turned
        /// back off.
        /// </summary>
        public bool AnAutoHasCRValues { get; private set; } = false;

        public EventHandler<string> OnUpdateStatus;
        public EventHandler<string> OnNotify;
        /// <summary>
        /// Static like the automation list, so a handler attached here receives log lines from
        /// every instance; the lines are raised with a null sender.
        /// </summary>
        public static EventHandler<LogEventArgs> OnLog;
        public EventHandler<LogEventArgs> OnLogError;

        /// <summary>
        /// Leaves the lists empty and reads AutomaticUpdate once from the loaded configuration.
        /// </summary>
        public AutosManager(string autosPath, AgilityConnection connection)
        {
            _localPath = autosPath;
            _groups = new List<Group>();
            _autos = new List<Auto>();

            AutomaticUpdate = GetAutomaticUpdateSetting();

            Connection = connection;
        }

        /// <summary>
        /// Fills the list with name-only placeholders with Id -1, so ExistAuto and GetAuto can
        /// answer before the catalogue is loaded. These placeholders carry no path or version, and
        /// their type is Default.
        /// </summary>
        public AutosManager(string autosPath, List<AgilityDataManagement.Models.Machine.Automation> automations, AgilityConnection connection) : this(autosPath, connection)
        {
            _autos = new List<Auto>(automations.Count);
            automations.ForEach(a => { _autos.Add(new Auto(){Id = -1, Name = a.Name}); });
        }

        /// <summary>
        /// Rebuilds both lists from a tree of Group elements that hold automation elements.
        /// Intercommunication and Status always come first, and Monitor follows when the menu uses
        /// it. With updateAllAutos, each entry has its running processes killed, Hidden entries are
        /// refreshed and Run entries are started. Otherwise, only Run entries that are not already
        /// running are refreshed and started. Afterwards, folders under the autos folder that match
        /// no entry are deleted.
        /// </summary>
        public void InitializeFromXml(XmlDocument tree, AgilityConnection connection, bool updateAllAutos, string sleepMessage = "")
        {
            Connection = connection;

            // Counts groups in document order and becomes the GroupId of each group and of each of
            // its automations.
            int idGroup = 0;

            _groups = new List<Group>();
            _autos = new List<Auto>
            {
                GetDefaultAuto(),
                GetStatusAuto()
            };

            var useMonitor = Connection.AgilityDataManagement.AgilityConfiguration.MenuSettings.UseMonitor;

            // GetMonitorAuto reads MonitorSettings, so its thresholds reflect only settings
            // assigned before this call.
            if (useMonitor) _autos.Add(GetMonitorAuto());

            foreach (XmlElement grupo in tree.GetElementsByTagName("Group"))
            {
                // short.Parse throws on a missing or non-numeric Group attribute, which aborts the
                // whole load.
                var groupId = short.Parse(grupo.GetAttribute("Group"));

                // A missing or unparsable Cid leaves cid at 0 instead of failing.
                short.TryParse(grupo.GetAttribute("Cid") ?? string.Empty, out var cid);

                // Overwritten for every group, so after the loop it holds the last group's Cid.
                CompanyId = cid.ToString();

                _groups.Add(new Group(groupId, idGroup, grupo.GetAttribute("Name"), cid));

                foreach (XmlElement node in grupo.ChildNodes)
                {
                    var names = new string[2];
                    // Children without a File element are skipped.
                    if (node["File"] == null) continue; //error en reconocimiento

                    var file = new FileInfo(node["File"].InnerText);
                    names[0] = Path.GetFileNameWithoutExtension(file.FullName); //Nombre
                    // The extension without its leading dot: "Report.agt" gives "agt".
                    names[1] = file.Extension?.Substring(1); //Extension

                    var autoType = node["Type"]?.InnerText.ToLower() ?? string.Empty;
                    var url = node["Url"]?.InnerText ?? string.Empty;
                    var key = node["Key"]?.InnerText ?? string.Empty;
                    var version = node["Version"]?.InnerText.ToUpper() ?? string.Empty;
                    // Both Control Room fields default to "0". The id goes through
                    // Convert.ToInt32, which throws on non-numeric text.
                    var controlRoomId = node["ControlRoomId"]?.InnerText ?? "0";
                    var controlRoomHasValues = node["ControlRoomHasValues"]?.InnerText ?? "0";

                    // Entries with no Type are skipped before they reach the list.
                    if (string.IsNullOrWhiteSpace(autoType)) continue;

                    // A nonblank Version marks a hash-checked entry and is stored as the Version.
                    // Otherwise VersionShow is normalised by GetVersionNumber, so "2,5" becomes
                    // "2.5". Path is the first matching file found under the local autos folder,
                    // or empty when none is found.
                    var auto = new Auto
                    {
                        Id = groupId,
                        GroupId = idGroup,
                        Header = node.GetAttribute("Name"),
                        ControlRoomId = Convert.ToInt32(controlRoomId),
                        Version = string.IsNullOrWhiteSpace(version) ? GetVersionNumber(node.GetAttribute("VersionShow")) : version,
                        Name = names[0],
                        Extension = names.Length > 1 ? names[1] : string.Empty,
                        Key = key,
                        Hash = !string.IsNullOrWhiteSpace(version),
                        TypeAuto = autoType == "run" ? TypeAuto.Run : autoType == "hidden" ? TypeAuto.Hidden :
                        autoType == "component" ? TypeAuto.Url : TypeAuto.Default,
                        Path = FindFile(string.Concat(_localPath, names[0]), names[0]),
                        Url = url,
                        ControlRoomHasValues = controlRoomHasValues == "1"
                    };

                    if (auto.ControlRoomHasValues) AnAutoHasCRValues = true;

                    _autos.Add(auto);

                    if (updateAllAutos)
                    {
                        // Kills every process with the automation's name so that its files can be
                        // replaced.
                        if (AutoIsRunningByName(auto.Name))
                        {
                            var processes = Process.GetProcessesByName(auto.Name);
                            foreach (var p in processes)
                            {
                                p.Kill();
                            }
                        }

                        // Only Hidden entries are downloaded here, and the internet check runs
                        // only after the version check has failed.
                        if (!HasVersionEqual(auto.Name, string.Empty) && connection.VerifyInternetAccess(true) && auto.TypeAuto == TypeAuto.Hidden)
                            DownloadAuto(auto, connection);

                        if (auto.TypeAuto == TypeAuto.Run) Execute(auto);
                    }
                    else
                    {
                        // Default, Url and Hidden entries are left for the user to start. Since
                        // RunComponent never comes from the XML, only Run entries get past this
                        // line.
                        if (auto.TypeAuto == TypeAuto.Default || auto.TypeAuto == TypeAuto.Url || auto.TypeAuto == TypeAuto.Hidden) continue;

                        // An entry that is already running is neither replaced nor started again.
                        if (AutoIsRunningByName(auto.Name)) continue;

                        if (!HasVersionEqual(auto.Name, string.Empty) && connection.VerifyInternetAccess(true))
                            DownloadAuto(auto, connection);

                        if (auto.TypeAuto == TypeAuto.Run) Execute(auto);
                    }
                }

                idGroup++;
            }

            // Runs after the list is complete. A folder is kept only if it matches some entry's
            // Name, or some entry's AgilityRun with ".exe" removed.
            ClearUnusedDirectories();
        }

        /// <summary>
        /// The menu's catalogue: each automation of the machine configuration as the tree entry InitializeFromXml reads
        /// (its hash, when it has one, is the entry's Version, checked against the files; its version is VersionShow).
        /// </summary>
        public void InitializeFromMachine(Machine machine, AgilityConnection connection)
        {
            // Builds the XML in memory so that the machine data goes through the same parsing as a
            // downloaded tree; no file is written.
            var tree = new XmlDocument();
            var menu = tree.AppendChild(tree.CreateElement("Menu"));

            // Missing Groups or Automations are treated as empty lists.
            foreach (var group in machine.Groups ?? new List<AgilityDataManagement.Models.Machine.Group>())
            {
                var groupNode = (XmlElement)menu.AppendChild(tree.CreateElement("Group"));
                groupNode.SetAttribute("Group", group.Id.ToString());
                groupNode.SetAttribute("Cid", group.CompanyId.ToString());
                groupNode.SetAttribute("Name", group.Name);

                foreach (var automation in group.Automations ?? new List<AgilityDataManagement.Models.Machine.Automation>())
                {
                    var node = (XmlElement)groupNode.AppendChild(tree.CreateElement("Auto"));
                    node.SetAttribute("Name", automation.Name);
                    node.SetAttribute("VersionShow", automation.Version);
                    node.AppendChild(tree.CreateElement("File")).InnerText = automation.FileName;
                    // The Url type is written as "component" so that InitializeFromXml maps it
                    // back to TypeAuto.Url. Other types are written by name and lower-cased by the
                    // reader, so only names that become "run" or "hidden" get those types, and the
                    // rest become Default.
                    node.AppendChild(tree.CreateElement("Type")).InnerText = automation.AutomationType == AutomationType.Url ? "component" : automation.AutomationType.ToString();
                    node.AppendChild(tree.CreateElement("Url")).InnerText = automation.Url;
                    node.AppendChild(tree.CreateElement("Key")).InnerText = automation.Password;
                    node.AppendChild(tree.CreateElement("Version")).InnerText = automation.Hash;
                }
            }

            // Always loads without the update-all pass.
            InitializeFromXml(tree, connection, false);
        }

        /// <summary>
        /// Starts the menu's local components that the suite holds: AgilityIntercommunication and, with the monitor
        /// on, AgilityMonitor with its levels as --args. One whose exe is absent is logged.
        /// </summary>
        public void StartComponents()
        {
            // The Status entry is excluded. Intercommunication starts with no arguments because
            // its Args is never set.
            foreach (var auto in GetAutosByType(TypeAuto.RunComponent).Where(a => a.Name != ConstantsUtility.AgilityStatusName))
            {
                if (!File.Exists(auto.Path))
                {
                    Log.LogEvent(nameof(StartComponents), auto.Path, "Component not found", Log.LogSeverity.Warning);
                    continue;
                }

                // With the default thresholds, the monitor process receives --args "70;90;75;90".
                Process.Start(auto.Path, string.IsNullOrEmpty(auto.Args) ? string.Empty : "--args \"" + auto.Args + "\"");
            }
        }

        public IEnumerable<Group> Groups => _groups.AsEnumerable();
        public IEnumerable<Auto> Autos => _autos.AsEnumerable();

        /// <summary>
        /// Looks the entry up by name, ignoring case. An unknown name reaches RunInternal as null,
        /// and RunInternal's own handler then clears the status and logs the failure.
        /// </summary>
        public void RunByName(string fileName, AgilityConnection connection, string method,
            bool silent = true, string sleepMessage = "", string args = "", bool forceDownload = false, bool isAsync = true)
        {
            try
            {
                var auto = GetAuto(fileName);

                RunInternal(auto, connection, method, silent, sleepMessage, args, forceDownload, isAsync);
            }
            catch (Exception ex)
            {
                // Clears the status line so that a failed run does not leave a running or download
                // message on display.
                UpdateStatus("");
                WriteLogError(MethodBase.GetCurrentMethod().Name, string.Empty, ex.Message);
            }
        }

        /// <summary>
        /// Runs the automation of that name, as the menu's list, its remote call and its action file ask; false when the
        /// catalogue has no such name.
        /// </summary>
        public bool RunIfExists(string name, AgilityConnection connection, string method, string args)
        {
            // Checked first so that a missing name returns false instead of failing quietly inside
            // RunByName.
            if (!ExistAuto(name)) return false;

            // Not silent, so errors from Execute reach OnNotify.
            RunByName(name, connection, method, false, string.Empty, args);
            return true;
        }

        /// <summary>
        /// Works like RunByName but finds the entry by its Version text, ignoring case; for
        /// hash-checked entries that text is the hash.
        /// </summary>
        public void RunByVersion(string version, AgilityConnection connection, string method,
            bool silent = true, string sleepMessage = "", string args = "", bool forceDownload = false, bool isAsync = true)
        {
            try
            {
                var auto = GetAutoByVersion(version);

                RunInternal(auto, connection, method, silent, sleepMessage, args, forceDownload, isAsync);
            }
            catch (Exception ex)
            {
                UpdateStatus("");
                WriteLogError(MethodBase.GetCurrentMethod().Name, string.Empty, ex.Message);
            }
        }

        /// <summary>
        /// Refreshes the entry with that version without starting it. It downloads when the local
        /// copy does not match, and otherwise reports that the copy is current. Url entries are
        /// never downloaded. A version that is not in the list fails on the null entry, and the
        /// failure is only logged.
        /// </summary>
        public void UpdateAuto_Executed(string version, AgilityConnection connection)
        {
            try
            {
                var auto = GetAutoByVersion(version);

                if (auto.TypeAuto != TypeAuto.Url && HasVersionEqual(auto.Name, auto.Version) == false)
                {
                    var internetAccess = connection.VerifyInternetAccess(false);
                    if (internetAccess)
                        DownloadAuto(auto, connection);
                    else
                    {
                        UpdateStatus("Primero debes de verificar que tengas acceso a internet");
                        Notify("Debes de actualizar al nueva versión de Agility", false);
                        WriteLogError("UpdateAuto_Executed", "RestApiServer", "Error al descargar archivo de Agility");
                        return;
                    }
                }
                else
                {
                    UpdateStatus("Tienes la última versión de Agility");
                }
            }
            catch (Exception ex)
            {
                Log.LogEvent("UpdateAuto_Executed", "RestApiServer", ex, Log.LogSeverity.Error);
            }
        }

        /// <summary>
        /// Chooses between refreshing before the run and running as is. When the entry is not a Url
        /// and its local copy does not match, or forceDownload is set, a download is needed. With
        /// internet access it downloads, checks the driver and executes. Without access it sets
        /// CanDownload to false, reports and returns without running. Otherwise the entry's path
        /// and run extension are refreshed from disk before it executes.
        /// </summary>
        private void RunInternal(Auto auto, AgilityConnection connection, string method,
            bool silent, string sleepMessage, string args = "", bool forceDownload = false, bool isAsync = true)
        {
            try
            {
                if (auto.TypeAuto != TypeAuto.Url && (!HasVersionEqual(auto.Name, auto.Version) || forceDownload))
                {
                    var internetAccess = connection.VerifyInternetAccess(false);

                    if (internetAccess)
                    {
                        // DownloadAutoFromBackend returns after the completion or failure handler
                        // has signalled, or after the timeout. When the download succeeded, the
                        // completion handler has already refreshed this entry's Path and
                        // ExtensionRun before Execute runs.
                        DownloadAuto(auto, connection, isAsync);

                        var findedInLocal = HasAutoInLocalPath(auto);

                        if (findedInLocal)
                        {
                            Execute(auto, silent, args);

                            UpdateAutoStatus("Update Executed file from AutosManager.Run(" + method, auto.ControlRoomId, true);
                        }

                        // Returns here so that the run-as-is steps below are not repeated after a
                        // download.
                        return;
                    }

                    auto.CanDownload = false;

                    UpdateStatus("Primero debes de verificar que tengas acceso a internet");
                    Notify("Debes de actualizar al nueva versión de Agility", false);

                    return;
                }

                // Fills Path, ExtensionRun and AgilityRun from the file found on disk. Execute's
                // switch depends on ExtensionRun, which is otherwise unset for catalogue entries.
                HasAutoInLocalPath(ref auto);

                {
                    var findedInLocal = HasAutoInLocalPath(auto);

                    if (findedInLocal)
                    {
                        Execute(auto, silent, args);

                        UpdateAutoStatus("Update Executed file from AutosManager.Run(" + method, auto.ControlRoomId, true);
                    }
                }
            }
            catch (Exception ex)
            {
                UpdateStatus("");
                WriteLogError(MethodBase.GetCurrentMethod().Name, string.Empty, ex.Message);
            }
        }

        /// <summary>
        /// Only Default entries do any work here. The RunFile named in the entry's XML file, with
        /// ".agt" changed to ".exe", names a runner under the autos folder. That runner's
        /// chromedriver.exe is version-checked, and a separate entry is downloaded synchronously
        /// when it does not match. Every path that does not throw returns true.
        /// </summary>
        private bool HasAutoInLocalPath(Auto auto)
        {
            if (auto.TypeAuto == TypeAuto.Default)
            {
                var name = GetVersion(auto.Path).Replace(@".agt", @".exe");
                var pathNew = GetPath(name);

                // A missing driver file also counts as a mismatch, because FileCompare returns
                // false on any exception.
                var simulateAuto = (!FileCompare(name, pathNew));

                if (simulateAuto)
                {
                    // Id 14 and the runner name go into the download URI in the same way as the
                    // catalogue's own entries; Version is the name without ".exe".
                    var driverAuto = new Auto { Id = 14, Name = name, Extension = Constants.ExeFileType, Version = name.Replace(@".exe", string.Empty) };

                    DownloadAuto(driverAuto, Connection, false);
                }

                SetFilesAppExternalRun(pathNew);
            }

            return true;
        }

        /// <summary>
        /// Copies the two helper executables from the application folder next to the given file.
        /// This happens only when the file's parent folder is one of the listed application folders
        /// and the helper there is missing or is not exactly the expected file version.
        /// </summary>
        private void SetFilesAppExternalRun(string path)
        {
            string directoryName, newDogHelper, newFileCopy;

            var appsWithHelpers = new[]
            {
                "AgilityFramework", "AgilityStatusIcon", "AutoAgenda", "chrome-win", "chromedriver_win32", "OmniDocs_Externals", "AgilityMonitor"
            };

            // Only the immediate parent folder name is compared, and the comparison is
            // case-sensitive.
            var parentName = new DirectoryInfo(path).Parent.Name;
            directoryName = Path.GetDirectoryName(path);

            if (!appsWithHelpers.Contains(parentName))
            {
                return;
            }

            newDogHelper = Path.Combine(directoryName, "AgilityDogHelper.exe");
            newFileCopy = Path.Combine(directoryName, "FileAppCopy.exe");

            var appFolder = AppDomain.CurrentDomain.BaseDirectory;

            if (!IsValidFile(newDogHelper, new Version("1.8.2.0")))
                File.Copy(Path.Combine(appFolder, "AgilityDogHelper.exe"), newDogHelper, true);

            if (!IsValidFile(newFileCopy, new Version("17.5.0.5118")))
                File.Copy(Path.Combine(appFolder, "FileAppCopy.exe"), newFileCopy, true);
        }

        private bool IsValidFile(string path, Version version)
        {
            if (File.Exists(path))
            {
                try
                {
                    var versionInfo = FileVersionInfo.GetVersionInfo(path);

                    var vNew = new Version(versionInfo.FileVersion);

                    if (vNew == version)
                        return true;

                    return false;
                }
                catch (Exception)
                {
                    return false;
                }
            }

            return false;
        }

        /// <summary>
        /// Builds the path of chromedriver.exe for a runner name. It strips ".exe" and every "v",
        /// then parses the rest as an integer, which throws on anything else. Example: "v4300.exe"
        /// gives 4300, which is at least 4212, so the path is the autos folder +
        /// "v4300.exe\chromedriver.exe". "v4100.exe" adds the nested "v4100.exe\Chrome Driver"
        /// folders.
        /// </summary>
        private string GetPath(string name)
        {
            var version = name.ToLower().Replace(@".exe", string.Empty).Replace(@"v", string.Empty);
            var vNumber = int.Parse(version);

            if (vNumber < 4212)
            {
                return ConstantsUtility.BaseAutosFolder + name + "\\" + name + "\\" + "Chrome Driver" + "\\" + "chromedriver.exe";
            }

            return ConstantsUtility.BaseAutosFolder + name + "\\" + "chromedriver.exe";
        }

        private bool FileCompare(string name, string path)
        {
            try
            {
                var arr = name.ToLower().Replace(@".exe", string.Empty).Split('.');
                var fileVersionInfo = FileVersionInfo.GetVersionInfo(path);

                var version = fileVersionInfo.FileVersion.Split('.');
                var vNumber = int.Parse(name.ToLower().Replace(@".exe", string.Empty).Replace(@"v", string.Empty));

                if (vNumber >= 4212 && vNumber <= 4216) version = new string[] { version[0], version[1] + version[2] };

                var i = 0;
                foreach (var n in arr)
                {
                    if (n != version[i])
                        return false;
                    i++;
                }
            }
            catch (Exception ex)
            {
                WriteLogError("Valid Signature", "Valid Signature", ex.Message);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Starts an entry and records its process id. Url entries open their URL through the
        /// shell. Entries with Control Room values first fetch a value and append it to args. The
        /// run extension decides how the entry is launched: .exe and .dll entries start through the
        /// runner named in the entry's RunFile, .jar entries start directly, and anything else is
        /// reported and not started, including an entry with no ExtensionRun.
        /// </summary>
        public void Execute(Auto auto, bool silent = true, string args = "")
        {
            // Set before the null check, so a null entry leaves the status showing that it is
            // running.
            UpdateStatus("Running");

            WriteLog("Execute", "Run", "Run -> Auto: " + auto?.Name + "| Ver: " + auto?.Version, Log.LogSeverity.Information);

            if (auto != null)
            {
                if (auto.TypeAuto == TypeAuto.Url)
                {
                    Process.Start(auto.Url);
                    return;
                }

                // Throws to the caller, whose handler clears the status and logs the message.
                if (auto.ControlRoomHasValues && !Connection.AgilityDataManagement.AgilityConfiguration.ControlRoomConnection.IsConnected)
                    throw new Exception("Fail to get data automation.\r\nControl Room is disconnected.");

                if (auto.ControlRoomHasValues)
                {
                    var userAuto = Connection.AgilityDataManagement.AgilityConfiguration.UserSettings.Autos.FirstOrDefault(t => t.Name == auto.Name);

                    if (userAuto == null) throw new Exception("Fail to get data automation, data from backend are null.");

                    // Offline connections skip the fetch, so the automation runs with the caller's
                    // args alone.
                    if (!Connection.Offline)
                    {
                        var controlRoomUri = Connection.ConnectionAddress + Constants.ApiRestUri + "/" +
                                             string.Format(Constants.GetAutomationControlRoom_BackendUri, userAuto.Id);

                        // Sends the user's token as a Bearer header and waits up to 60000 ms.
                        var jsonResult = Connection.GetContent(controlRoomUri, string.Empty, Constants.HttpGetConstant, string.Empty,
                            new Dictionary<string, string> { { Constants.HttpHeaderAuthorization, Constants.HttpBearerConstant + " " + Connection.AgilityDataManagement.AgilityConfiguration.UserSettings.Token } }, 60000);

                        if (Connection.AgilityDataManagement.AgilityConfiguration.ControlRoomConnection.IsValidResponse(jsonResult
                            , auto.Version, out var vault))
                        {
                            var res = Connection.AgilityDataManagement.AgilityConfiguration.ControlRoomConnection.GetData(vault, true);

                            // Appended after a "|". Example: args "a b " and a fetched value "x"
                            // give "a b|x"; empty args give just "x".
                            if (!string.IsNullOrWhiteSpace(res) && res != "ControlRoomConnection.DataNotFound")
                                args = (string.IsNullOrWhiteSpace(args) ? res : args.TrimEnd() + "|" + res);
                        }
                    }
                }

                switch (auto.ExtensionRun)
                {
                    case ".exe":
                    case ".dll":
                        // GetVersion reads the RunFile element from the file at the entry's Path,
                        // and GetPath turns that name into the runner's chromedriver.exe path.
                        var path = GetVersion(auto.Path);
                        var pathNew = GetPath(path);

                        if (pathNew != null)
                        {
                            try
                            {
                                var proccess = new Process
                                {
                                    StartInfo =
                                    {
                                        FileName = pathNew,
                                        Arguments = "\"" + auto.Path + "\" " + (!string.IsNullOrWhiteSpace(auto.Key) ? auto.Key + "|" : string.Empty) + args,
                                        WorkingDirectory = Path.GetDirectoryName(auto.Path) ?? AppDomain.CurrentDomain.BaseDirectory + @"\" + auto.Name,
                                        Domain = Path.GetDirectoryName(auto.Path) ?? AppDomain.CurrentDomain.BaseDirectory + @"\" + auto.Name,
                                        UseShellExecute = true
                                    }
                                };

                                proccess.Start();

                                // The process id is stored in the machine configuration and saved,
                                // and Stop later kills that id.
                                var automation = ConstantsUtility.DataManagement.AgilityConfiguration.MachineSettings.GetAutomation(auto.Name, 0);

                                if (automation != null)
                                {
                                    automation.AssociatedProcessId = proccess.Id;

                                    WriteLog("UpdateConfigurationData", "SetMachineSettingsData", $"The {auto.Name} auto was associated to {proccess.Id} proccessId", Log.LogSeverity.Information);

                                    ConstantsUtility.DataManagement.SaveToConfigurationFile();
                                }

                                UpdateStatus("Finalizado");
                            }
                            catch (Exception ex)
                            {
                                WriteLogError("Execute", "Run", ex.Message);
                                UpdateStatus("");
                                Notify("Error - " + ex.Message, silent);
                            }

                            break;
                        }

                        UpdateStatus("");
                        Notify("Error al generar la ruta de ejecución", silent);
                        WriteLogError(MethodBase.GetCurrentMethod().Name, string.Empty, "GetPath Is Null");

                        break;
                    case ".jar":
                        // Starts the jar file itself through the shell, without the Key, so the
                        // system's handler for .jar files runs it. The process id is not recorded,
                        // so Stop kills by name instead.
                        var p = new Process()
                        {
                            StartInfo = new ProcessStartInfo()
                            {
                                FileName = auto.Path,
                                Arguments = args,
                                WorkingDirectory = Path.GetDirectoryName(auto.Path) ?? AppDomain.CurrentDomain.BaseDirectory + @"\" + auto.Name,
                                Domain = Path.GetDirectoryName(auto.Path) ?? AppDomain.CurrentDomain.BaseDirectory + @"\" + auto.Name,
                                UseShellExecute = true
                            }
                        };

                        p.Start();

                        UpdateStatus("Finalizado");
                        break;
                    default:
                        Notify("Tipo de ejecutable no válido", silent);
                        UpdateStatus("Finalizado");
                        Notify("Tipo de extensión no válida", silent);
                        WriteLogError("Execute", string.Empty, "Tipo de extensión no válida");
                        return;
                }
            }
        }

        /// <summary>
        /// True when any process has this name (a file name without its extension); an error while
        /// listing processes counts as not running.
        /// </summary>
        public bool AutoIsRunningByName(string name)
        {
            try
            {
                if (Process.GetProcessesByName(name).Length == 0)
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Writes one information log line with "CR accessed" or "CR not accessed" and the given
        /// comments.
        /// </summary>
        public void UpdateAutoStatus(string comments, int automationId, bool status = true)
        {
            var result = status ? "CR accessed" : "CR not accessed";

            WriteLog("UpdateAutoStatus", "Check Control Room", "Auto CR: " + result + " \r\n Comments: " + comments, Log.LogSeverity.Information);
        }

        private Auto GetDefaultMonitorAuto()
        {
            return _autos.FirstOrDefault(a => a.TypeAuto == TypeAuto.RunComponent && a.Name == ConstantsUtility.AgilityMonitorName);
        }

        /// <summary>
        /// Deletes, with its contents, each folder directly under the autos folder whose name
        /// matches no entry's Name and no entry's AgilityRun without ".exe". A folder that cannot
        /// be deleted is logged and the others are still tried; a missing autos folder is logged
        /// once.
        /// </summary>
        private void ClearUnusedDirectories()
        {
            try
            {
                var di = new DirectoryInfo(ConstantsUtility.BaseAutosFolder);
                var directories = di.GetDirectories().ToList();

                var sourceNames = _autos.Select(g => g.Name).ToList();
                // AgilityRun is filled only after an entry's files have been found by
                // HasAutoInLocalPath(ref).
                var runNames = _autos.Where(g => !string.IsNullOrWhiteSpace(g.AgilityRun)).Select(g => g.AgilityRun.Replace(".exe", string.Empty)).Where(n => !string.IsNullOrWhiteSpace(n)).ToList();
                sourceNames.AddRange(runNames);

                var directoriesToRemove = directories.Where(d => !sourceNames.Contains(d.Name)).ToList();
                
                foreach (var directory in directoriesToRemove)
                {
                    try
                    {
                        directory.Delete(true);
                    }
                    catch (Exception ex)
                    {
                        WriteLogError(MethodBase.GetCurrentMethod().Name, string.Empty, ex.Message);
                    }
                }
            }
            catch (Exception ex)
            {
                WriteLogError(MethodBase.GetCurrentMethod().Name, string.Empty, ex.Message);
            }

            GC.Collect();
        }

        /// <summary>
        /// Sets the shared download state, builds the backend URI and hands over to
        /// DownloadAutoFromBackend. Errors are logged and rethrown so the caller's handler sees
        /// them.
        /// </summary>
        private void DownloadAuto(Auto autoToDownload, AgilityConnection connection, bool isAsync = true)
        {
            try
            {
                UpdateStatus("Descargando...");

                WriteLog(nameof(DownloadAuto), nameof(DownloadAuto), "Auto to download: " + autoToDownload.Name, Log.LogSeverity.Information);

                _autoUpdating = autoToDownload;

                // GetPaths also creates the unpack folder: "Report.agt" gives the folder Report
                // under the application base directory, with the package path Report\Report.agt
                // inside it.
                _paths = GetPaths(autoToDownload.FullName);

                var uri = string.Empty;

                // Any full name that contains "agt", in any case, uses the .agt URI template.
                if (autoToDownload.FullName.ToLower().IndexOf("agt") > -1)
                {
                    uri = string.Format(Constants.DownloadAutoBackendAgtUri, autoToDownload.Id, autoToDownload.FullName, autoToDownload.Version, connection.ConnectionAddress);
                }
                else
                {
                    uri = string.Format(Constants.DownloadAutoBackendUri, autoToDownload.Id, autoToDownload.FullName, autoToDownload.Version, connection.ConnectionAddress);
                }

                // Invoke blocks until the UI dispatcher runs this empty action, so work already
                // queued there at Normal or higher priority runs first. It needs
                // Application.Current, so this class expects a running WPF application.
                Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, new Action(
                                        delegate () { }));

                DownloadAutoFromBackend(_paths.Item2, uri, connection.GetProxy(), isAsync);
            }
            catch (Exception ex)
            {
                Log.LogEvent("DowloadAuto", nameof(DownloadAuto), ex, Log.LogSeverity.Error);
                throw;
            }
        }

        /// <summary>
        /// Downloads the package to pathZip. Synchronous mode tries the current backend and then
        /// the other known addresses. Asynchronous mode starts the download on the UI thread and
        /// waits up to five minutes for a handler to signal. Each ending path runs the completion
        /// handler, the failure handler or both.
        /// </summary>
        private void DownloadAutoFromBackend(string pathZip, string uri, WebProxy proxy, bool isAsync)
        {
            // These ServicePointManager settings are process-wide and apply to every later
            // request, not only to this download.
            ServicePointManager.Expect100Continue = true;
            ServicePointManager.DefaultConnectionLimit = 9999;
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 | SecurityProtocolType.Tls | SecurityProtocolType.Tls11 |
                                                   SecurityProtocolType.Tls12;

            var webClient = new WebClient
            {
                Proxy = proxy
            };

            try
            {
                if (!isAsync)
                {
                    var r = new Random();
                    var backendAddressList = Connection.GetAdress.ToList();
                    var backendAddress = Connection.ConnectionAddress;

                    var newUri = uri;

                    // Each pass removes the address being tried from the list. On failure, a
                    // random remaining address replaces the primary address in the URI. Example:
                    // with addresses A, B and C and A primary, A is tried, then perhaps C, then B.
                    // A failure with no address left throws on the empty list and ends in the
                    // outer catch.
                    do
                    {
                        backendAddressList.Remove(backendAddress);

                        try
                        {
                            webClient.DownloadFile(new Uri(newUri), pathZip);

                            // Called directly with null arguments so that the unzip and manifest
                            // steps run on this thread.
                            WebClient_DownloadFileCompleted(null, null);

                            return;
                        }
                        catch (Exception)
                        {
                            var index = r.Next(0, backendAddressList.Count);
                            backendAddress = backendAddressList[index];
                            newUri = uri.Replace(Connection.ConnectionAddress, backendAddress);
                        }
                    } while (backendAddressList.Count > 0);
                }
                else
                {
                    // Reset first so that a signal left over from an earlier download cannot end
                    // this wait at once.
                    _downloadCompleted.Reset();
                    Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, new Action(
                        delegate ()
                        {
                            webClient.DownloadProgressChanged += WebClient_DownloadProgressChanged;
                            webClient.DownloadFileCompleted += WebClient_DownloadFileCompleted;
                            webClient.DownloadFileAsync(new Uri(uri), pathZip);
                        }));

                    // Waits up to five minutes; true means a completion or failure handler
                    // signalled.
                    var received = _downloadCompleted.WaitOne(new TimeSpan(0, 5, 0), false);
                    if (received) return;

                    MessageBox.Show("Ocurrio un error al descargar un archivo, contacte a soporte", "Descarga",
                        MessageBoxButton.OK, MessageBoxImage.Error);

                    WriteLogError("DownloadAutoFromBackend", nameof(DownloadAutoFromBackend), "Error al descargar archivo: " + pathZip);
                    // On timeout, the download is cancelled, any partial package is deleted and
                    // the completion handler runs. It then finds no package, so it only sets the
                    // status and the event.
                    webClient.CancelAsync();
                    webClient.Dispose();

                    if (File.Exists(pathZip))
                        File.Delete(pathZip);

                    WebClient_DownloadFileCompleted(null, null);
                }
            }
            catch (Exception ex)
            {
                // The failure handler signals the event, then the completion handler runs. With no
                // package on disk, the completion handler only updates the status.
                WebClient_DownloadFailed(webClient, ex);

                WebClient_DownloadFileCompleted(null, null);
            }
        }

        /// <summary>
        /// A negative percentage is treated as a failed download. Otherwise the status shows the
        /// download text with the percentage appended.
        /// </summary>
        private void WebClient_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            var percent = e.ProgressPercentage;

            if (percent < 0)
                WebClient_DownloadFailed((WebClient)sender, null);

            UpdateStatus("Descargando..." + percent + "%");
        }

        /// <summary>
        /// Cancels and disposes the client, logs, shows an error box, and always signals the event
        /// in finally so that a waiting download ends.
        /// </summary>
        private void WebClient_DownloadFailed(WebClient webclient, Exception ex)
        {
            try
            {
                UpdateStatus("Descarga interrumpida");

                webclient.CancelAsync();
                webclient.Dispose();

                WriteLogError("DownloadAutoFromBackend", "Descarga interrumpida", ex?.Message ?? "Unknown error");
                
                MessageBox.Show("Proceso de actualización incompleto.\r\nComunicarse con soporte.", "Descarga",
                    MessageBoxButton.OK, MessageBoxImage.Error);
            }
            catch (Exception e)
            {
                WriteLogError("Error en cancelación de webClient", "Cancel", e.Message);
            }
            finally
            {
                _downloadCompleted.Set();
            }
        }

        /// <summary>
        /// Runs in both download modes and after failures. When the package exists, it is hashed,
        /// checked by FileUtility.ZipFileExist against the URI built without an address, and
        /// unzipped into its folder. It is then recorded with its hash in the manifest, and the
        /// entry's path and run data are refreshed. Errors are logged, and the event is always
        /// signalled.
        /// </summary>
        private void WebClient_DownloadFileCompleted(object sender, AsyncCompletedEventArgs e)
        {
            try
            {
                Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, new Action(
                    delegate ()
                    {
                    }));

                UpdateStatus("Finalizado");

                if (File.Exists(_paths.Item2))
                {
                    // Hashed before unzipping, so the manifest's first line records the package's
                    // own hash, which ValidBkFiles later compares with the catalogue hash.
                    var hash = FileUtility.GetFileHash(_paths.Item2);

                    FileUtility.ZipFileExist(_paths.Item2, string.Format(Constants.DownloadAutoBackendUri, _autoUpdating.Id, _autoUpdating.FullName, _autoUpdating.Version, string.Empty));

                    FileUtility.Unzip(_paths.Item2, _paths.Item1);

                    SaveToConfigurationFile(_autoUpdating.FullName, hash);

                    HasAutoInLocalPath(ref _autoUpdating);
                }
            }
            catch (Exception ex)
            {
                WriteLogError(MethodBase.GetCurrentMethod().Name, string.Empty, ex.Message);
            }
            finally
            {
                _downloadCompleted.Set();
            }
        }

        /// <summary>
        /// Finds the entry's file under the local autos folder and copies its path, extension and
        /// AgilityRun into the entry; nothing changes when no file is found. For hash-checked .exe
        /// or .dll files with an empty AgilityRun, the XML reader is tried for a RunFile. For other
        /// entries, .exe and .dll files are read for their file version and any other file is read
        /// as XML.
        /// </summary>
        private void HasAutoInLocalPath(ref Auto auto)
        {
            var path = FindFile(string.Concat(_localPath, auto.Name), auto.Name);

            if (string.IsNullOrWhiteSpace(path)) return;

            var fileInfo = new FileInfo(path);

            var version = string.Empty;
            var agilityRun = auto.AgilityRun;

            if (auto.Hash)
            {
                version = FileUtility.GetFileHash(path);

                if ((fileInfo.Extension == ".exe" || fileInfo.Extension == ".dll") && string.IsNullOrWhiteSpace(auto.AgilityRun))
                {
                    GetDataVersion(version, path, ref agilityRun);
                }
            }
            else
            {
                version = fileInfo.Extension == ".exe" || fileInfo.Extension == ".dll"
                    ? GetDataVersion(version, path)
                    : GetDataVersion(version, path, ref agilityRun);
            }

            auto.AgilityRun = agilityRun;
            auto.ExtensionRun = fileInfo.Extension;
            auto.Path = path;

            UpdateAuto(auto);
        }

        /// <summary>
        /// True unless the configuration holds a value that parses as false; a missing
        /// configuration gives true.
        /// </summary>
        private static bool GetAutomaticUpdateSetting()
        {
            var automaticUpdate = ConstantsUtility.DataManagement?.AgilityConfiguration?.MenuSettings.AutomaticUpdate.ToString();

            var valueToReturn = true;

            if (!string.IsNullOrWhiteSpace(automaticUpdate))
            {
                if (bool.TryParse(automaticUpdate, out var currentAutomaticUpdate))
                    valueToReturn = currentAutomaticUpdate;
                else
                    valueToReturn = true;
            }

            return valueToReturn;
        }

        /// <summary>
        /// Removes the last four characters, expecting a dot and a three-letter extension:
        /// "Report.agt" gives (base\Report\, base\Report\Report.agt). The folder is created through
        /// FileUtility.
        /// </summary>
        private static Tuple<string, string> GetPaths(string automationName)
        {
            var currentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            var folderToDecompress = currentDirectory + @"\" + automationName.Substring(0, automationName.Length - 4) + @"\";
            FileUtility.CreateDirectory(folderToDecompress);
            return new Tuple<string, string>(folderToDecompress, folderToDecompress + automationName);
        }

        private static Tuple<string, string> GetPaths2(string automationName)
        {
            var currentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            var folderToDecompress = currentDirectory + @"\" + automationName.Substring(0, automationName.Length - 4) + @"\";
            return new Tuple<string, string>(folderToDecompress, folderToDecompress + automationName);
        }

        /// <summary>
        /// Writes the manifest Name.agt in the package folder. The first line holds the package
        /// name and hash. Then comes one line for each file in the folder whose extension is not in
        /// ExtArrayNoValid. Each line is the encrypted name, "|" and the encrypted hash, ending in
        /// CRLF. File.Create replaces any older manifest.
        /// </summary>
        private static void SaveToConfigurationFile(string fileName, string fileHash)
        {
            var paths = GetPaths(GetName(fileName) + ConstantsUtility.ExtAgt);

            FileUtility.CreateDirectory(paths.Item1);

            var di = new DirectoryInfo(paths.Item1);

            using (var fs = File.Create(paths.Item2))
            {
                var content = string.Empty;

                content += MenuAgilityEncryption.Encrypt(fileName, EncryptionKey) + "|" +
                           MenuAgilityEncryption.Encrypt(fileHash, EncryptionKey) + "\r\n";

                var files = di.GetFiles();

                for (var i = 0; i < files.Length; i++)
                {
                    if (ConstantsUtility.ExtArrayNoValid.Any(ext => files[i].Extension == ext)) continue;

                    content += MenuAgilityEncryption.Encrypt(files[i].Name, EncryptionKey) + "|" + MenuAgilityEncryption.Encrypt(FileUtility.GetFileHash(files[i].FullName), EncryptionKey) + "\r\n";
                }

                // GetBytes adds no byte-order mark, and the file is read back with
                // File.ReadAllText.
                var data = new UTF8Encoding(true).GetBytes(content);

                fs.Write(data, 0, data.Length);
            }
        }

        /// <summary>
        /// Reads the manifest back into (name, hash) pairs. It splits the text into lines on CRLF,
        /// drops empty lines, splits each line on "|" and decrypts its first two parts.
        /// </summary>
        private static List<Tuple<string, string>> ReadInfoFromPath(string path)
        {
            var readText = File.ReadAllText(path);

            var itemsToReturn = new List<Tuple<string, string>>();

            var items = readText.Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);

            if (items.Length > 0)
                itemsToReturn.AddRange(items.Select(item => item.Split('|')).Select(newitems => new Tuple<string, string>(MenuAgilityEncryption.Decrypt(newitems[0], EncryptionKey), MenuAgilityEncryption.Decrypt(newitems[1], EncryptionKey))));

            return itemsToReturn;
        }

        /// <summary>
        /// Reads the Filename and RunFile elements from an XML file. A missing Filename gives
        /// "1.00.000", and a missing RunFile gives an empty AgilityRun. When the file cannot be
        /// loaded as XML, it returns "1.00.000" and leaves agilityRun unchanged.
        /// </summary>
        private static string GetDataVersion(string value, string path, ref string agilityRun)
        {
            try
            {
                var doc = new XmlDocument();
                doc.Load(path);

                value = doc.SelectSingleNode("//Filename") != null ? doc.SelectSingleNode("//Filename").InnerText : "1.00.000";
                agilityRun = doc.SelectSingleNode("//RunFile") != null ? doc.SelectSingleNode("//RunFile").InnerText : string.Empty;

                return value;
            }
            catch (Exception)
            {
                return (value = "1.00.000");
            }
        }

        /// <summary>
        /// Returns the RunFile text of the XML file at path, or an empty string for an empty path
        /// or a missing element. A file that is not XML throws to the caller.
        /// </summary>
        private static string GetVersion(string path)
        {
            if (string.IsNullOrEmpty(path))
                return string.Empty;

            var xml = new XmlDocument();
            xml.Load(path);

            return xml.SelectSingleNode("//RunFile") != null ? xml.SelectSingleNode("//RunFile").InnerText : string.Empty;
        }

        private static string GetDataVersion(string value, string path)
        {
            value = FileVersionInfo.GetVersionInfo(path).FileVersion;

            if (string.IsNullOrEmpty(value) || value == "0.0.0.0")
                value = "1.0";

            if (value.Split('.').Length < 3)
            {
                if (value.Split('.').Length < 2)
                    value = value + ".0.0";
                else
                    value = value + ".0";
            }

            value = value.Replace(',', '.').Replace(" ", string.Empty);

            if (value.Split('.').Length > 1)
                value = value.Split('.')[0] + "." + value.Split('.')[1] + "." + value.Split('.')[2];

            return value;
        }

        /// <summary>
        /// Searches the folder and all its subfolders for name.ext, trying the ExtArray extensions
        /// in order, and returns the first match or an empty string. Any name starting with
        /// "Agility" is searched for as AgilityWindowsLauncher instead.
        /// </summary>
        public static string FindFile(string path, string name)
        {
            if (name.StartsWith("Agility"))
            {
                name = "AgilityWindowsLauncher";
            }

            if (Directory.Exists(path))
                foreach (var ext in ConstantsUtility.ExtArray)
                {
                    var files = Directory.EnumerateFiles(path, name + "." + ext, SearchOption.AllDirectories);
                    if (files.Count() > 0)
                    {
                        return files.First();
                    }
                }

            return string.Empty;
        }

        /// <summary>
        /// True when the folder named after the automation exists under the local autos folder and
        /// holds a matching file, whose path is returned through pathToReturn.
        /// </summary>
        private bool GetAutomaticPath(string automationName, ref string pathToReturn)
        {
            var path = string.Format(@"{0}{1}", _localPath, automationName);

            if (!Directory.Exists(path))
                return false;

            pathToReturn = FindFile(path, automationName);

            return !string.IsNullOrEmpty(pathToReturn);
        }

        /// <summary>
        /// Turns commas into dots, removes spaces and appends ".0" to anything shorter than three
        /// characters: "2" gives "2.0", "1, 5" gives "1.5", and an empty value gives ".0".
        /// </summary>
        private static string GetVersionNumber(string value)
        {
            value = value.Replace(',', '.').Replace(" ", string.Empty);

            if (value.Length < 3)
                value += ".0";

            return value;
        }

        private bool HasVersionEqual(string name, string version)
        {
            var auto = string.IsNullOrWhiteSpace(version) ? GetAuto(name) : GetAutoByVersion(version);

            if (auto == null) return false;

            var path = string.Empty;

            // The file check comes before the setting check, so a missing automation is still
            // downloaded when automatic update is off.
            if (!GetAutomaticPath(name, ref path)) return false;
            if (!AutomaticUpdate)
            {
                WriteLog("HasVersionEqual", "Configuration (User Settings/Automatic Update)", "Automatic Update -> Disabled", Log.LogSeverity.Debug);
                return true;
            }

            var fileInfo = new FileInfo(path);
            var data = string.Empty;

            var agilityRun = string.Empty;

            if (auto.Hash)
            {
                return ValidBkFiles(auto.FullName, auto.Version);
            }

            data = fileInfo.Extension == ".exe" ? GetDataVersion(data, path) : GetDataVersion(data, path, ref agilityRun);
            return GetVersionNumber(data) == auto.Version;
        }

        /// <summary>
        /// The monitor name constant and "agilitystatusicon" always count as present, compared
        /// against the lower-cased name. Other names are matched against the list, ignoring case.
        /// </summary>
        public bool ExistAuto(string name)
        {
            if (name.ToLower() == AgilityFramework.Utility.ConstantsUtility.AgilityMonitorName ||
                name.ToLower() == "agilitystatusicon")
            {
                return true;
            }

            return _autos.FirstOrDefault(a => string.Equals(a.Name, name, StringComparison.CurrentCultureIgnoreCase)) != null;
        }

        private void UpdateAuto(Auto autoUpdated)
        {
            var autos = _autos.Where(a => a.Name == autoUpdated.Name).ToList();
        }

        /// <summary>
        /// Returns the first entry whose Version equals the text, ignoring case, or null.
        /// </summary>
        public Auto GetAutoByVersion(string version)
        {
            return _autos.FirstOrDefault(a => a.Version.ToLower() == version.ToLower());
        }

        /// <summary>
        /// Returns the first entry with that name, ignoring case, or null. After InitializeFromXml,
        /// the built-in entries come first in the list.
        /// </summary>
        public Auto GetAuto(string name)
        {
            return _autos.FirstOrDefault(a => a.Name.ToLower() == name.ToLower());
        }

        /// <summary>
        /// Builds the monitor entry. Args joins the four thresholds with ";" in the order RAM
        /// warning, RAM danger, CPU warning, CPU danger, for example "70;90;75;90".
        /// </summary>
        private Auto GetMonitorAuto(int mRamWarning, int mRamDanger, int mCpuWarning, int mCpuDanger)
        {
            var auto = new Auto();
            auto.TypeAuto = TypeAuto.RunComponent;
            auto.Extension = Constants.ExeFileType;
            auto.ExtensionRun = ".exe";
            auto.Id = 0;
            auto.GroupId = 0;
            auto.Header = "Agility Monitor";
            auto.Hash = false;
            auto.Version = "1.00.000";
            auto.Path = ConstantsUtility.AgilityMonitorFolder + ConstantsUtility.AgilityMonitorName +
                        ".exe";
            auto.Name = ConstantsUtility.AgilityMonitorName;
            auto.Args = string.Format("{0};{1};{2};{3}", mRamWarning, mRamDanger, mCpuWarning, mCpuDanger);

            return auto;
        }

        /// <summary>
        /// The Intercommunication entry, expected next to the application; StartComponents launches
        /// it with no arguments.
        /// </summary>
        private Auto GetDefaultAuto()
        {
            var auto = new Auto();
            auto.TypeAuto = TypeAuto.RunComponent;
            auto.Extension = Constants.ExeFileType;
            auto.ExtensionRun = ".exe";
            auto.Id = 0;
            auto.GroupId = 0;
            auto.Header = "Agility Intercommunication";
            auto.Hash = false;
            auto.Version = "1.00.000";
            auto.Path = AppDomain.CurrentDomain.BaseDirectory + ConstantsUtility.AgilityIntercommunicationName + ".exe";
            auto.Name = ConstantsUtility.AgilityIntercommunicationName;

            return auto;
        }

        /// <summary>
        /// The Status entry; StartComponents skips it by name.
        /// </summary>
        private Auto GetStatusAuto()
        {
            var auto = new Auto();
            auto.TypeAuto = TypeAuto.RunComponent;
            auto.Extension = Constants.ExeFileType;
            auto.ExtensionRun = ".exe";
            auto.Id = 0;
            auto.GroupId = 0;
            auto.Header = "Agility Status";
            auto.Hash = false;
            auto.Version = "1.00.000";
            auto.Path = AppDomain.CurrentDomain.BaseDirectory + ConstantsUtility.AgilityStatusName + ".exe";
            auto.Name = ConstantsUtility.AgilityStatusName;

            return auto;
        }

        /// <summary>
        /// Thresholds start at 70, 90, 75 and 90, and a settings value of 0 falls back to a
        /// default. A missing Cpu block keeps the CPU warning at 75, while a Cpu block with Warning
        /// 0 gives 70.
        /// </summary>
        private Auto GetMonitorAuto()
        {
            var mRamWarning = 70;
            var mRamDanger = 90;
            var mCpuWarning = 75;
            var mCpuDanger = 90;

            if (MonitorSettings != null)
            {
                if (MonitorSettings.Ram != null)
                {
                    mRamWarning = MonitorSettings.Ram.Warning == 0
                        ? 70
                        : MonitorSettings.Ram.Warning;
                    mRamDanger = MonitorSettings.Ram.Danger == 0
                        ? 90
                        : MonitorSettings.Ram.Danger;
                }

                if (MonitorSettings.Cpu != null)
                {
                    mCpuWarning = MonitorSettings.Cpu.Warning == 0
                        ? 70
                        : MonitorSettings.Cpu.Warning;
                    mCpuDanger = MonitorSettings.Cpu.Danger == 0
                        ? 90
                        : MonitorSettings.Cpu.Danger;
                }
            }

            return GetMonitorAuto(mRamWarning, mRamDanger, mCpuWarning, mCpuDanger);
        }

        /// <summary>
        /// Checks a hash-checked package against its manifest. It returns false when the folder or
        /// manifest is missing, or when no line holds the expected hash. Names starting with
        /// AgilityFramework or AgilityDataManagement stop there with true. Otherwise each file with
        /// an extension in ExtArrayValid must match its recorded hash, and a file absent from the
        /// manifest is only logged.
        /// </summary>
        private static bool ValidBkFiles(string fileName, string fileHash)
        {
            var arrPaths = GetPaths(string.Format(@"{0}{1}", GetName(fileName), ConstantsUtility.ExtAgt));

            if (!Directory.Exists(arrPaths.Item1) || !File.Exists(arrPaths.Item2)) return false;

            var directory = new DirectoryInfo(arrPaths.Item1);

            var items = ReadInfoFromPath(arrPaths.Item2);

            // The expected hash may be on any line, not only the first.
            if (!items.Any(a => a.Item2 == fileHash)) return false;

            if (fileName.StartsWith(@"AgilityFramework") || fileName.StartsWith("AgilityDataManagement")) return true;

            var files = directory.GetFiles();
            for (var i = 0; i < files.Length; i++)
            {
                if (!ConstantsUtility.ExtArrayValid.Any(ext => files[i].Extension == ext)) continue;

                var fileAndHash = items.FirstOrDefault(g => g.Item1 == files[i].Name);

                if (fileAndHash == null || string.IsNullOrWhiteSpace(fileAndHash.Item1))
                {
                    WriteLog("ValidBkFiles", "Fail Is Valid", "Fail when get file and hash: " + files[i].Name, Log.LogSeverity.Warning);
                }
                else if (fileAndHash.Item2 != FileUtility.GetFileHash(files[i].FullName))
                {
                    WriteLog("ValidBkFiles", "Fail Is Valid", "Fail when compare is valid file: " + files[i].Name, Log.LogSeverity.Warning);
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Removes the last four characters when the name ends with an ExtArray entry or ".agt":
        /// "Report.agt" gives "Report". Other names are returned whole.
        /// </summary>
        private static string GetName(string fileName)
        {
            return ConstantsUtility.ExtArray.Union(new[] { ".agt" }).Any(fileName.EndsWith)
                ? fileName.Substring(0, fileName.Length - 4)
                : fileName;
        }

        private AutosManager.Auto GetAutoFromPanel(string automationName)
        {
            return _autos.FirstOrDefault(a => a.Path == automationName);
        }

        /// <summary>
        /// The query is evaluated when enumerated, so it sees the shared list as it is at that
        /// moment.
        /// </summary>
        public IEnumerable<Auto> GetAutosByType(TypeAuto type)
        {
            return _autos.Where(a => a.TypeAuto == type);
        }

        /// <summary>
        /// GroupId here is the group's position in the tree, not its Group attribute.
        /// </summary>
        public List<Auto> GetAutoByGroup(int groupId)
        {
            return _autos.Where(a => a.GroupId == groupId).ToList();
        }

        private void RemoveAuto(string automationName)
        {
            var auto = _autos.FirstOrDefault(a => a.Name == automationName);

            if (auto != null)
                _autos.Remove(auto);
        }

        public void UpdateStatus(string message)
        {
            OnUpdateStatus?.Invoke(this, message);
        }

        /// <summary>
        /// When silent is true, OnNotify is not raised at all.
        /// </summary>
        public void Notify(string message, bool silent)
        {
            if (silent)
            {
                return;
            }

            OnNotify?.Invoke(this, message);
        }

        /// <summary>
        /// Static so that static methods can log; the sender is null, and nothing happens when no
        /// handler is attached.
        /// </summary>
        private static void WriteLog(string method, string @event, string message, Log.LogSeverity severity = Log.LogSeverity.Information)
        {
            if (OnLog == null) return;

            var args = new LogEventArgs
            {
                Method = method,
                Event = @event,
                Message = message,
                Severity = severity
            };
            OnLog(null, args);
        }

        /// <summary>
        /// Error lines carry no severity value.
        /// </summary>
        private void WriteLogError(string method, string @event, string message)
        {
            if (OnLogError == null) return;

            var args = new LogEventArgs
            {
                Method = method,
                Event = @event,
                Message = message
            };
            OnLogError(this, args);
        }

        /// <summary>
        /// Stops a running automation. Jar entries are stopped by killing every process with the
        /// automation's name. Other entries are stopped by killing the process id that Execute
        /// saved in the machine configuration. Any failure is logged instead of thrown, including a
        /// name missing from the list, a zero id or a process that has exited.
        /// </summary>
        public void Stop(string name)
        {
            try
            {
                var automation = ConstantsUtility.DataManagement.AgilityConfiguration.MachineSettings.GetAutomation(name, 0);

                if (automation== null)
                    throw new Exception("Fail to get the associated process Id from the configuration file");

                var automationFromList = Autos.First(a => a.Name == name);

                if (automationFromList.Path.EndsWith(".jar"))
                {
                    var allJava = Process.GetProcessesByName(name);
                    foreach (var process in allJava)
                    {
                        process.Kill();
                    }
                }
                else
                {
                    if (automation.AssociatedProcessId == 0)
                        throw new Exception("Fail to get the associated process Id from the configuration file");

                    var proccess = Process.GetProcessById(automation.AssociatedProcessId);

                    if (proccess.Handle == IntPtr.Zero)
                        throw new Exception("Fail to get the associated process Id from the configuration file");

                    proccess.Kill();
                }
            }
            catch (Exception ex)
            {
                Log.LogEvent("Delete auto process || Exception", "killProcess", ex, Log.LogSeverity.Error);
            }
        }
    }
}
