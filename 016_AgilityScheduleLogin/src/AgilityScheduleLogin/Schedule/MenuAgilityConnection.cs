/*
 * Queues an automation for Menu_Agility by adding an encrypted "START_AUTO;name" record to the
 * .startup file in the application folder, one record per line. The first record creates the file.
 * Later records are appended after a newline, so the file never ends with a blank line.
 */
using System;
using System.IO;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;

namespace AgilityScheduleLogin.Schedule
{
    public static class MenuAgilityConnection
    {
        private static readonly string StartupFileLocation =
            $"{AppDomain.CurrentDomain.BaseDirectory}.startup";

        public static void AddAutomationStartup(string automationName)
        {
            if (File.Exists(StartupFileLocation))
                File.AppendAllText(StartupFileLocation,
                    Environment.NewLine + InternalEncryption.Encrypt($"START_AUTO;{automationName}"));
            else
                File.WriteAllText(StartupFileLocation,
                    InternalEncryption.Encrypt($"START_AUTO;{automationName}"));
        }
    }
}
