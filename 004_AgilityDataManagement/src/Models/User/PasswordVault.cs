/*
 * Carries a vault response's status fields and data string, plus the automation hash that
 * ControlRoomConnection attaches after parsing.
 */
using AgilityDataManagement.Interfaces;
using Newtonsoft.Json;

namespace AgilityDataManagement.Models.User
{
    public class PasswordVault
    {
        public string AutomationHash { get; set; }

        public bool Success { get; set; }

        public string Error { get; set; }

        public string Code { get; set; }

        public string data { get; set; }
    }
}
