using System.Windows;
using AgilityFramework.Utility;

namespace AgilityRecorderComponents.Utility
{
    /// <summary>
    /// Access of an automation to the Control Room password vault.
    /// </summary>
    public static class PasswordVault
    {
        /// <summary>
        /// True when the Control Room connection holds a valid vault for the automation hash given (<c>-PASS</c>).
        /// </summary>
        public static bool CanGetPassWordVault(string automationHash, Window owner)
        {
            return ConstantsUtility.ControlRoomConnection?.IsValidResponse(string.Empty, automationHash, out _) == true;
        }
    }
}
