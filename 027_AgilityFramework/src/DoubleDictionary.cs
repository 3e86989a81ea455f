/*
 * Keeps a one-to-one mapping between AliasId values and names that can be used as a dictionary
 * keyed from either side, and stores it as XML. Calls made in the name-first direction flip their
 * arguments into the alias-first Add, so both inner dictionaries are always written together in
 * one place. Lookups read whichever inner dictionary matches the key type directly. ReadXml
 * rebuilds entries through that same Add, so XML input follows the same blank-name and duplicate
 * rules as calls from code.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace AgilityFramework
{
    /// <summary>
    /// Two-way map between AliasId and text name. aliasToName and nameToAlias always hold the same
    /// pairs in opposite directions, so each name belongs to one alias and each alias to one name.
    /// Every change goes through Add, Remove or Clear so both stay in step and listeners are told.
    /// </summary>
    public class DoubleDictionary : IDictionary<AliasId, string>,
        IDictionary<string, AliasId>, IXmlSerializable, INotifyCollectionChanged
    {
        private Dictionary<AliasId, string> aliasToName;
        private Dictionary<string, AliasId> nameToAlias;

        public DoubleDictionary()
        {
            this.aliasToName = new Dictionary<AliasId, string>();
            this.nameToAlias = new Dictionary<string, AliasId>();
        }

        /// <summary>
        /// Alias-first list view of the contents, useful for binding or serializers that want a
        /// plain list.
        /// </summary>
        public List<KeyValuePair<AliasId, string>> DictionaryList
        {
            get
            {
                // ToList copies the pairs, so editing the returned list does not change this
                // dictionary.
                return aliasToName.ToList();
            }
            // Replaces the whole contents: Clear raises a Reset event, then each pair raises its
            // own Add event.
            set
            {
                ((ICollection<KeyValuePair<AliasId, string>>)this).Clear();
                // A null list leaves the dictionary empty instead of throwing.
                if (value is null) return;
                foreach (KeyValuePair<AliasId, string> pair in value)
                {
                    // A repeated alias or name in the list makes Add throw partway through,
                    // leaving the pairs added before it in place.
                    Add(pair);
                }
            }
        }

        IEnumerator<KeyValuePair<string, AliasId>> IEnumerable<KeyValuePair<string, AliasId>>.GetEnumerator()
        {
            return nameToAlias.GetEnumerator();
        }

        IEnumerator<KeyValuePair<AliasId, string>> IEnumerable<KeyValuePair<AliasId, string>>.GetEnumerator()
        {
            return aliasToName.GetEnumerator();
        }

        /// <summary>
        /// The non-generic enumerator yields alias-first pairs, the same as the AliasId-keyed view.
        /// </summary>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return aliasToName.GetEnumerator();
        }
        public void Add(KeyValuePair<AliasId, string> item)
        {
            // Pairs with a blank name or a null alias are dropped silently instead of raising an
            // error or an event.
            if (string.IsNullOrWhiteSpace(item.Value) || item.Key == null) return;
            // Both sides are checked before either dictionary is written, so a duplicate alias or
            // name throws with both dictionaries unchanged.
            if (aliasToName.ContainsKey(item.Key) || nameToAlias.ContainsKey(item.Value)) throw new ArgumentException($"The dictionary already contains an entry with the key '{item.Key}' or '{item.Value}'.");
                aliasToName.Add(item.Key, item.Value);
                nameToAlias.Add(item.Value, item.Key);


            // The event fires only after both dictionaries hold the new pair, so handlers see a
            // consistent map.
            if (CollectionChanged != null)
                CollectionChanged(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, item));
        }
        public void Add(KeyValuePair<string, AliasId> item)
        {
            // Swaps the pair so the alias-first Add does all the checks and raises the event.
            Add(new KeyValuePair<AliasId, string>(item.Value, item.Key));
        }
        /// <summary>
        /// The public Clear forwards to the explicit interface version, so the Reset event is
        /// raised on both paths.
        /// </summary>
        public void Clear()
        {
            (this as ICollection<KeyValuePair<AliasId, string>>).Clear();
        }
        void ICollection<KeyValuePair<AliasId, string>>.Clear()
        {

            this.aliasToName.Clear();
            this.nameToAlias.Clear();

            // Reset carries no items; listeners have to reread the whole collection.
            if (CollectionChanged != null)
                CollectionChanged(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }
        public bool Contains(KeyValuePair<string, AliasId> item)
        {
            if (string.IsNullOrWhiteSpace(item.Key) || item.Value == null) { return false; }
            if (aliasToName.ContainsKey(item.Value) || nameToAlias.ContainsKey(item.Key))
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        public bool Contains(KeyValuePair<AliasId, string> item)
        {
            if (string.IsNullOrWhiteSpace(item.Value) || item.Key == null) return false;
            return Contains(new KeyValuePair<string, AliasId>(item.Value, item.Key));
        }
        /// <summary>
        /// Copies straight from the inner dictionary, so the array needs room for Count pairs from
        /// arrayIndex.
        /// </summary>
        public void CopyTo(KeyValuePair<string, AliasId>[] array, int arrayIndex)
        {
            ((ICollection<KeyValuePair<string, AliasId>>)this.nameToAlias).CopyTo(array, arrayIndex);
        }
        public void CopyTo(KeyValuePair<AliasId, string>[] array, int arrayIndex)
        {
            ((ICollection<KeyValuePair<AliasId, string>>)this.aliasToName).CopyTo(array, arrayIndex);
        }
        /// <summary>
        /// Both Count properties report the same number while the two dictionaries hold the same
        /// pairs.
        /// </summary>
        int ICollection<KeyValuePair<string, AliasId>>.Count
        {
            get { return this.nameToAlias.Count; }
        }
        int ICollection<KeyValuePair<AliasId, string>>.Count
        {
            get { return this.aliasToName.Count; }
        }
        bool ICollection<KeyValuePair<string, AliasId>>.IsReadOnly
        {
            get { return false; }
        }
        bool ICollection<KeyValuePair<AliasId, string>>.IsReadOnly
        {
            get { return false; }
        }
        /// <summary>
        /// Only the first element of the pair is used; the second is not compared before removing.
        /// </summary>
        public bool Remove(KeyValuePair<string, AliasId> item)
        {
            return Remove(item.Key);
        }

        public bool Remove(KeyValuePair<AliasId, string> item)
        {
            return Remove(item.Key);
        }

        public bool ContainsKey(AliasId key)
        {
            return this.aliasToName.ContainsKey(key) || this.nameToAlias.ContainsValue(key);
        }

        public bool ContainsKey(string key)
        {
            return this.nameToAlias.ContainsKey(key) || this.aliasToName.ContainsValue(key);
        }
        public void Add(AliasId key, string value)
        {
            Add(new KeyValuePair<AliasId, string>(key, value));
        }
        public void Add(string key, AliasId value)
        {
            Add(new KeyValuePair<AliasId, string>(value, key));
        }
        /// <summary>
        /// Finds the name for the alias first, because the name is the key needed to remove the
        /// reverse entry.
        /// </summary>
        public bool Remove(AliasId key)
        {
            string value;
            // An alias that is not present returns false and raises no event.
            if (!this.aliasToName.TryGetValue(key, out value) || string.IsNullOrWhiteSpace(value)) return false;

            this.aliasToName.Remove(key);
            this.nameToAlias.Remove(value);

            // The Remove event carries the alias-first pair, matching the shape used by Add
            // events.
            if (CollectionChanged != null)
                CollectionChanged(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, new KeyValuePair<AliasId, string>(key, value)));
            return true;
        }

        /// <summary>
        /// Mirror of Remove(AliasId): the alias found under the name is used to remove the forward
        /// entry.
        /// </summary>
        public bool Remove(string key)
        {
            AliasId alias;
            if (!this.nameToAlias.TryGetValue(key, out alias) || string.IsNullOrWhiteSpace(key)) return false;

            this.nameToAlias.Remove(key);
            this.aliasToName.Remove(alias);

            if (CollectionChanged != null)
                CollectionChanged(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, new KeyValuePair<AliasId, string>(alias, key)));

            return true;
        }
        /// <summary>
        /// Lookups go straight to one inner dictionary, so they cost one hash lookup.
        /// </summary>
        public bool TryGetValue(AliasId key, out string value)
        {
            return this.aliasToName.TryGetValue(key, out value);
        }

        public bool TryGetValue(string key, out AliasId value)
        {
            return this.nameToAlias.TryGetValue(key, out value);
        }
        /// <summary>
        /// The getter throws KeyNotFoundException for an unknown alias, as Dictionary does.
        /// </summary>
        string IDictionary<AliasId, string>.this[AliasId key]
        {
            get
            {
                return this.aliasToName[key];
            }
            set
            {
                // Setting replaces by removing and then adding, so listeners get a Remove event
                // followed by an Add event; a blank name is skipped by Add, which leaves the alias
                // removed.
                Remove(key);
                Add(key, value);
            }
        }
        AliasId IDictionary<string, AliasId>.this[string key]
        {
            get
            {
                return this.nameToAlias[key];
            }
            set
            {
                Remove(key);
                Add(key, value);
            }
        }

        /// <summary>
        /// The returned collection is the inner dictionary's live, read-only key view, so it
        /// reflects later changes.
        /// </summary>
        ICollection<AliasId> IDictionary<AliasId, string>.Keys
        {
            get
            {
                return this.aliasToName.Keys;
            }
        }


        ICollection<string> IDictionary<AliasId, string>.Values
        {
            get
            {
                return this.aliasToName.Values;
            }
        }

        ICollection<string> IDictionary<string, AliasId>.Keys
        {
            get
            {
                return this.nameToAlias.Keys;
            }
        }

        ICollection<AliasId> IDictionary<string, AliasId>.Values
        {
            get
            {
                return this.nameToAlias.Values;
            }
        }


        // XML serialization and deserialization methods
        protected virtual string ItemTagName { get { return "item"; } }
        /// <summary>
        /// Virtual so a subclass can rename the elements; ReadXml and WriteXml both use these
        /// properties, so the names stay matched.
        /// </summary>
        protected virtual string KeyTagName { get { return "key"; } }
        protected virtual string ValueTagName { get { return "value"; } }

        /// <summary>
        /// Null is the usual return for IXmlSerializable when no schema is supplied.
        /// </summary>
        public System.Xml.Schema.XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader reader)
        {
            XmlSerializer keySerializer = new XmlSerializer(typeof(AliasId));
            XmlSerializer valueSerializer = new XmlSerializer(typeof(string));

            // For an empty wrapper such as <items/>, Read moves past it and there is no end tag
            // left to consume, so the method returns early.
            bool wasEmpty = reader.IsEmptyElement;
            reader.Read();
            if (wasEmpty)
                return;

            // Reads one item element per pass until the wrapper's closing tag is reached.
            while (reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                reader.ReadStartElement(ItemTagName);
                reader.ReadStartElement(KeyTagName);
                AliasId key = (AliasId)keySerializer.Deserialize(reader);
                reader.ReadEndElement();
                reader.ReadStartElement(ValueTagName);
                // The string serializer expects its value inside a <string> element within the
                // value tag.
                string value = (string)valueSerializer.Deserialize(reader);
                reader.ReadEndElement();
                // Entries are added to whatever the dictionary already holds; nothing is cleared
                // first, so a duplicate alias or name in the XML throws.
                Add(key, value);
                reader.ReadEndElement();
                // Skips whitespace and comments so the loop test sees either the next item or the
                // wrapper's end tag.
                reader.MoveToContent();
            }
            // Consumes the wrapper's closing tag, leaving the reader on the node that follows it.
            reader.ReadEndElement();
        }

        /// <summary>
        /// Writes only the items. The caller has already opened the wrapper element, and ReadXml
        /// consumes it again. Items come out in aliasToName key order.
        /// </summary>
        public void WriteXml(XmlWriter writer)
        {
            // New serializers are built on every call; the string serializer wraps each name in
            // its own <string> element.
            XmlSerializer keySerializer = new XmlSerializer(typeof(AliasId));
            XmlSerializer valueSerializer = new XmlSerializer(typeof(string));

            foreach (AliasId key in ((IDictionary<AliasId, string>)this).Keys)
            {
                writer.WriteStartElement(ItemTagName);
                writer.WriteStartElement(KeyTagName);
                keySerializer.Serialize(writer, key);
                writer.WriteEndElement();
                writer.WriteStartElement(ValueTagName);
                // The value is read through the indexer, so it comes from aliasToName for the
                // current key.
                string value = ((IDictionary<AliasId, string>)this)[key];
                valueSerializer.Serialize(writer, value);
                writer.WriteEndElement();
                writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Raised after each Add, Remove or Clear, with alias-first pairs no matter which overload
        /// was called.
        /// </summary>
        public event NotifyCollectionChangedEventHandler CollectionChanged;
    }
}
