using AgilityDataManagement;
using AgilityFramework.Utility;

namespace Menu_Agility
{
    /// <summary>
    /// Settings holder of the menu: the configuration file in its folder, the one its AgilityConnection reads.
    /// </summary>
    public static class MenuConstants
    {
        public static DataManagement DataManagement => ConstantsUtility.DataManagement;
    }
}
