/*
 * Stores one multipart form part in serializable form. Type says how BaseRequest reads Content
 * when it rebuilds the request: as plain text, or as Base64 text decoded to bytes. ParameterName
 * is the form field name, and FileName is used only for the byte-array case.
 */
namespace AgilityDataManagement.Models.Request
{
    public class MultiPartBackup
    {
        private string _content, _parameterName, _fileName;
        private MultiPartBackupType _type;

        public MultiPartBackup(MultiPartBackupType type, string content, string fileName, string parameterName)
        {
            Type = type;
            Content = content;
            FileName = fileName;
            ParameterName = parameterName;
        }

        public string Content
        {
            get => _content;
            set => _content = value;
        }

        public string ParameterName
        {
            get => _parameterName;
            set => _parameterName = value;
        }

        public MultiPartBackupType Type
        {
            get => _type;
            set => _type = value;
        }

        public string FileName
        {
            get => _fileName;
            set => _fileName = value;
        }
    }
}
