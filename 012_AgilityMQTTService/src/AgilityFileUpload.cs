/*
 * Value type holding four string properties: id, file, type and username.
 */
namespace AgilityMQTTService
{
    public struct AgilityFileUpload
    {
        public string id { get; set; }
        public string file { get; set; }
        public string type { get; set; }
        public string username { get; set; }
    }
}
