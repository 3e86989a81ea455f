using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using AgilityDataManagement.Models.AgilityProject;

namespace AgilityRecorderComponents.Playback
{
    /// <summary>
    /// Reads an automation file: an XML document whose <c>ProjectProperties</c> element holds the
    /// <see cref="AutomationProperties"/> of the automation.
    /// </summary>
    public static class SequenceFile
    {
        public static AutomationConfig Read(string path)
        {
            var projectProperties = XDocument.Load(path).Descendants("ProjectProperties").FirstOrDefault();
            return new AutomationConfig
            {
                ProjectProperties = projectProperties == null
                    ? null
                    : (AutomationProperties)new XmlSerializer(typeof(AutomationProperties)).Deserialize(projectProperties.CreateReader())
            };
        }
    }
}
