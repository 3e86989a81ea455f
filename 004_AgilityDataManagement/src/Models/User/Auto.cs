/*
 * Holds an automation entry with an id, name, automation file name and a secure flag stored as an
 * int. The parameterless constructor leaves the strings null and the numbers at 0, while the other
 * constructor sets all four.
 */
namespace AgilityDataManagement.Models.User
{
    public class Auto
    {
        private int _id, _secure;
        private string _name, _automation_file;

        public Auto()
        {
        }

        public Auto(int id, string name, string automation_file, int secure)
        {
            Id = id;
            Name = name;
            Automation_file = automation_file;
            Secure = secure;
        }

        public int Id
        {
            get => _id;
            set => _id = value;
        }

        public string Name
        {
            get => _name;
            set => _name = value;
        }

        public string Automation_file
        {
            get => _automation_file;
            set => _automation_file = value;
        }

        /// <summary>
        /// This flag is an int here, unlike the bool IsSecure in Machine.Automation, so callers
        /// compare it as a number.
        /// </summary>
        public int Secure
        {
            get => _secure;
            set => _secure = value;
        }
    }
}
