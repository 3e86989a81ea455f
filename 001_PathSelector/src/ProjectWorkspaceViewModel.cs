/*
 * Holds the workspace folder, project name and backup flag, and builds the project file path from
 * the folder and name. If Path is set to an empty or missing folder, the stored workspace becomes
 * a "QConverter" folder under the user's personal folder instead. That setting is saved and the
 * folder is created. FileName and OpenProject are worked out again on each read, so they always
 * follow Path and ProjectName.
 */
using static AgilityFramework.Utility.ConstantsUtility;
using Prism.Mvvm;
using System;
using System.IO;

public sealed class ProjectWorkspaceViewModel : BindableBase
{
    private string _filename;
    private string _path;
    private string _projectname;
    private bool _bkpRecovery;

    public string Path
    {
        get { return _path; }
        set
        {
            if (string.IsNullOrEmpty(value) || !Directory.Exists(value))
            {
                DataManagement.AgilityConfiguration.StudioSettings.PathWorkSpace = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "QConverter");
                DataManagement.SaveToConfigurationFile();
                value = DataManagement.AgilityConfiguration.StudioSettings.PathWorkSpace;

                if (!Directory.Exists(value))
                    Directory.CreateDirectory(value);

            }
            SetProperty(ref _path, value);
        }
    }

    public string ProjectName 
    {
        get { return _projectname; }
        set
        {
               // Leading backslashes and spaces are trimmed and every ".aes" is removed, so "\
               // demo.aes" becomes "demo".
               value = value.TrimStart('\\', ' ');
               value = value.Replace(".aes", string.Empty);
            
            SetProperty(ref _projectname, value);
        }
    }

    public string FileName
    {
        get
        {
            // Built again on each read, so a value stored by the setter gets replaced here; for
            // example, Path C:\Work and name demo give C:\Work\demo.aes.
            _filename = Path + "\\" + ProjectName + ".aes";
            return _filename;
        }
        set { SetProperty(ref _filename, value); }
    }
    /// <summary>
    /// True only when a file exists at the built FileName.
    /// </summary>
    public bool OpenProject {  get { return File.Exists(FileName); } }

    public bool BackupRecovery
    {
        get { return _bkpRecovery; }
        set { SetProperty(ref _bkpRecovery, value); }
    }
}
