/// <summary>
/// Keys of the updater's texts in the AgilityUpdater language dictionary (read through LanguageManager.GetString).
/// </summary>
public static class StringRes
{
    public const string Message_Update_Done = nameof(Message_Update_Done);
    public const string Message_Update_Files_Download_Start_Ask = nameof(Message_Update_Files_Download_Start_Ask);
    public const string Message_Update_Connection_Problem = nameof(Message_Update_Connection_Problem);
}
