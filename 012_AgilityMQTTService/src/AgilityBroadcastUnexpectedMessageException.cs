/*
 * Exception that always carries the same fixed message and takes no arguments or inner exception.
 */
using System;

namespace AgilityMQTTService
{
    public class AgilityBroadcastUnexpectedMessageException : Exception
    {
        public AgilityBroadcastUnexpectedMessageException() : base("El mensaje de distribución subió sin asunto")
        {
        }
    }
}
