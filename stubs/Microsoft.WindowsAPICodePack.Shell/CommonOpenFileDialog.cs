// Stands in for Microsoft-WindowsAPICodePack-Shell's CommonOpenFileDialog (not served by the package feed):
// the members its callers use, shown through the Windows Forms file and folder dialogs.
using System.Windows.Forms;

namespace Microsoft.WindowsAPICodePack.Dialogs
{
    public enum CommonFileDialogResult
    {
        None,
        Ok,
        Cancel
    }

    public class CommonOpenFileDialog
    {
        public bool IsFolderPicker { get; set; }
        public bool EnsurePathExists { get; set; }
        public bool EnsureFileExists { get; set; }
        public bool EnsureValidNames { get; set; }
        public string InitialDirectory { get; set; }
        public string FileName { get; private set; }

        public CommonFileDialogResult ShowDialog()
        {
            if (IsFolderPicker)
            {
                using (var folderDialog = new FolderBrowserDialog { SelectedPath = InitialDirectory })
                {
                    if (folderDialog.ShowDialog() != DialogResult.OK)
                        return CommonFileDialogResult.Cancel;
                    FileName = folderDialog.SelectedPath;
                    return CommonFileDialogResult.Ok;
                }
            }

            using (var fileDialog = new OpenFileDialog
            {
                InitialDirectory = InitialDirectory,
                CheckPathExists = EnsurePathExists,
                CheckFileExists = EnsureFileExists,
                ValidateNames = EnsureValidNames
            })
            {
                if (fileDialog.ShowDialog() != DialogResult.OK)
                    return CommonFileDialogResult.Cancel;
                FileName = fileDialog.FileName;
                return CommonFileDialogResult.Ok;
            }
        }
    }
}
