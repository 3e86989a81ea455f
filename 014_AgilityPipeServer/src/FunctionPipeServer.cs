/*
 * Serves a pipe client's questions about whether an automation exists and whether the machine is
 * licensed; the first goes to the automation manager, the second to machine settings cached on the
 * connection.
 */
using FuntionsPipeInterface;
using System;

namespace AgilityPipeServer
{
    public class FunctionPipeServer : IFunctionPipeServer
    {
        private readonly AgilityLog.Log Log;
        private readonly AgilityFramework.AgilityConnection Connection;
        public AgilityFramework.Automation.AutosManager Autos;

        public FunctionPipeServer(AgilityLog.Log log, AgilityFramework.AgilityConnection connection, AgilityFramework.Automation.AutosManager autos)
        {
            Log = log;
            Connection = connection;
            Autos = autos;
        }
        public bool GetAutoExist(string nameAuto)
        {
            Log.LogTrace("GetAutoExist",$"se busca auto: {nameAuto}","");
            return Autos.ExistAuto(nameAuto);
        }

        public bool GetLicense()
        {
            Log.LogTrace("GetLicense", $"se ejecuto metodo", "");
            // Settings last saved more than two whole days ago are refreshed first: 2 days 23
            // hours gives Days == 2 and no refresh, while 3 days triggers one. A failed refresh
            // reports no license.
            if ((DateTime.Now - Connection.AgilityDataManagement.AgilityConfiguration.MachineSettings.LastSavedDay).Days > 2)
            {
                if (!Connection.GetMachineConfiguration())
                {
                    return false;
                }
            }
            return Connection.AgilityDataManagement.AgilityConfiguration.MachineSettings.HasLicense.ToString() == "True" ? true:false;
        }
 
        
    }
}
