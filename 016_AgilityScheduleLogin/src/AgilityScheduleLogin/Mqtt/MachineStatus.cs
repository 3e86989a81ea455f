namespace AgilityScheduleLogin.Mqtt
{
    /// <summary>
    /// State of the machine's session, as written (one line) in SessionStatus.agt.
    /// </summary>
    public enum MachineStatus
    {
        Logon,
        Logoff,
        Lock,
        Unlock,
        RemoteControl
    }
}
