/*
 * Declares no members, so serializing it yields an empty JSON object.
 */
using Newtonsoft.Json;

namespace AgilityDataManagement.Models.Machine
{
    public class CompanySettings
    {


    }
}
