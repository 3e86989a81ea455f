/*
 * Decides how a broadcast automation request runs, based on the current session state. When the
 * session is logged off or locked, any Menu_Agility processes are killed and the auto-login path
 * takes over, ending in a restart. Otherwise the automation is queued for the running
 * Menu_Agility, and a missing process is treated as an error.
 */
using System;
using System.Diagnostics;
using AgilityLog;

namespace AgilityScheduleLogin.Schedule
{
    public class ScheduleValidation
    {
        public static void ExecuteAuto(string automationName, Mqtt.MachineStatus machineStatus,string lastActionLocation)
        {
            try
            {
                Log.LogEvent("Execute Auto", "Get MachineStatus",
                    $"Current machine status is {machineStatus}");

                //Validate MachineStatus
                if (machineStatus == Mqtt.MachineStatus.Logoff || machineStatus == Mqtt.MachineStatus.Lock)
                {
                    //Clear Process
                   
                    foreach (var process in Process.GetProcessesByName("Menu_Agility"))
                    {
                        process.Kill();
                    }

                    AutoLogin.AutoLoginProcess.ExecuteLogin(automationName, lastActionLocation);
                    
                }
                else
                {
                    //if Menu_Agility is running
                    if (Process.GetProcessesByName("Menu_Agility").Length < 1)
                        throw new Exception("Menu Agility is not running");

                    // No restart on this branch; the running Menu_Agility is expected to pick up
                    // the queued record.
                    MenuAgilityConnection.AddAutomationStartup(automationName);
                }
            }
            catch (Exception ex)
            {
                // Errors are only logged, so a failed request is not retried and nothing is sent
                // back to the sender.
                Log.StaticError(nameof(ExecuteAuto), "Executing Auto", ex.Message);
                Log.StaticError(nameof(ExecuteAuto), "Source", ex.Source);
            }
        }
    }
}
