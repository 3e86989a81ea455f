using System;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;
using AgilityLog;

namespace AgilityFramework.Utility {
    /// <summary>
    /// File helpers of the automation catalogue: hashes, zip archives and folders.
    /// </summary>
    public static class FileUtility {
        /// <summary>
        /// MD5 of the file as upper-case hexadecimal text.
        /// </summary>
        public static string GetFileHash(string path) {
            using (var md5 = MD5.Create())
            using (var stream = File.OpenRead(path)) {
                return BitConverter.ToString(md5.ComputeHash(stream)).Replace("-", string.Empty);
            }
        }

        /// <summary>
        /// Tells whether the downloaded archive is there and opens as a zip; logs the source otherwise.
        /// </summary>
        public static bool ZipFileExist(string zipPath, string source) {
            try {
                using (ZipFile.OpenRead(zipPath)) {
                    return true;
                }
            }
            catch (Exception e) {
                Log.LogEvent(nameof(ZipFileExist), source, e.Message, Log.LogSeverity.Warning);
                return false;
            }
        }

        /// <summary>
        /// Extracts every entry of the archive into the folder, replacing files already there.
        /// </summary>
        public static void Unzip(string zipPath, string folder) {
            using (var archive = ZipFile.OpenRead(zipPath)) {
                foreach (var entry in archive.Entries) {
                    var target = Path.Combine(folder, entry.FullName);
                    CreateDirectory(Path.GetDirectoryName(target));
                    if (!string.IsNullOrEmpty(entry.Name)) entry.ExtractToFile(target, true);
                }
            }
        }

        public static void CreateDirectory(string path) {
            if (!Directory.Exists(path)) Directory.CreateDirectory(path);
        }
    }
}
