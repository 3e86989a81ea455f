/*
 * Value type holding a file upload's id, file, type and username as strings; being a struct, it is
 * copied on assignment, so edits to a copy leave the original unchanged.
 */
namespace AgilityDataManagement.Models.Socket
{
    public struct AgilityFileUpload
    {
        private string _id, _file, _type, _userName;
        public string id
        {
            get => _id;
            set => _id = value;
        }

        public string file
        {
            get => _file;
            set => _file = value;
        }

        public string type
        {
            get => _type;
            set => _type = value;
        }

        public string username
        {
            get => _userName;
            set => _userName = value;
        }
    }
}
