/*
 * Exposes a settable last-saved timestamp, which User implements.
 */
using System;

namespace AgilityDataManagement.Interfaces
{
    public interface IExpirable
    {
        DateTime LastSavedDay { get; set; }
    }
}
