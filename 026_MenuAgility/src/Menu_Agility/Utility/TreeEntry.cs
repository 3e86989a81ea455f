/*
 * Holds one entry read from a list of string key/value pairs: the constructor copies the
 * recognized keys into fields, and callers read or set them through properties. Key, Hash and
 * CRValues are set only through their setters. FakeTuple is the pair type the constructor reads.
 */
using System.Collections.Generic;

namespace Menu_Agility.Utility
{
    public class TreeEntry
    {
        private readonly List<FakeTuple> properties;
        private string exe;
        private string header;
        private int id;
        private int type;
        private string key;
        private string version;
        private bool hash;
        private bool cRValues;


        public TreeEntry()
        {

        }
        /// <summary>
        /// Key matching is case-sensitive and unknown keys are skipped. When a key repeats, the
        /// later pair overwrites the earlier value. A null list throws when enumerated.
        /// </summary>
        public TreeEntry(List<FakeTuple> properties)
        {
            this.properties = properties;

            foreach (var property in properties)
            {
                var propertyKey = property.Item1;
                var value = property.Item2;
                switch (propertyKey)
                {
                    case "Type":
                        // On a failed parse TryParse writes 0, so "Type"="abc" leaves Type at 0,
                        // even after an earlier valid "Type".
                        int.TryParse(value, out type);
                        break;
                    case "Id":
                        int.TryParse(value, out id);
                        break;
                    case "Name":
                        // The "Name" key fills Header.
                        header = value;
                        break;
                    case "Exe":
                        exe = value;
                        break;
                    case "Ver":
                        version = value;
                        break;
                }
            }
        }

        public int Id
        {
            get => id;
            set => id = value;
        }

        public int Type
        {
            get => type;
            set => type = value;
        }

        public string Header { get => header; set => header = value; }
        public string Exe { get => exe; set => exe = value; }
        public string Version { get => version; set => version = value; }
        public bool Hash { get => hash; set => hash = value; }
        public string Key { get => key; set => key = value; }
        public bool CRValues { get => cRValues; set => cRValues = value; }

        public struct FakeTuple
        {
            public string Item1;
            public string Item2;
        }

        /// <summary>
        /// Pairs an integer with a WPF TreeViewItem.
        /// </summary>
        public struct FakeTupleTreeView
        {
            public int Item1;
            public System.Windows.Controls.TreeViewItem Item2;
        }
    }
}
