using System.Windows;

namespace AgilityScheduleLogin
{
    /// <summary>
    /// App
    /// </summary>
    public partial class App : Application
    {
    }
}
