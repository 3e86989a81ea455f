// Stand-in for the office process that uno.util.Bootstrap connects to: a desktop holding the
// loaded documents in memory. Loading reads no file; storing writes the document's content as text.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using unoidl.com.sun.star.beans;
using unoidl.com.sun.star.container;
using unoidl.com.sun.star.frame;
using unoidl.com.sun.star.lang;
using unoidl.com.sun.star.util;

namespace uno.office
{
    public sealed class Office : unoidl.com.sun.star.uno.XComponentContext, XMultiServiceFactory, XDesktop, XComponentLoader
    {
        private static Office running;
        private readonly List<Document> documents = new List<Document>();
        private bool terminated;

        internal static Office Connect()
        {
            if (running == null || running.terminated)
            {
                running = new Office();
            }
            return running;
        }

        public XMultiServiceFactory getServiceManager() => this;

        public object createInstance(string aServiceSpecifier)
        {
            if (aServiceSpecifier == "com.sun.star.frame.Desktop")
            {
                return this;
            }
            throw new unoidl.com.sun.star.uno.Exception("Unknown service " + aServiceSpecifier);
        }

        public XEnumerationAccess getComponents() => new IndexAccess(documents.Cast<object>().ToList(), typeof(XComponent));

        public bool terminate()
        {
            foreach (Document document in documents.ToList())
            {
                document.close(true);
            }
            terminated = true;
            return true;
        }

        /// <summary>
        /// Factory URLs make an empty document without URL; a file URL makes an empty document of
        /// the kind its extension names (spreadsheet or text) that carries the URL.
        /// </summary>
        public XComponent loadComponentFromURL(string url, string targetFrameName, int searchFlags, PropertyValue[] arguments)
        {
            if (terminated)
            {
                throw new unoidl.com.sun.star.uno.Exception("The office has been terminated.");
            }
            string kind = url.StartsWith("private:factory/") ? url.Substring(16) : SpreadsheetExtensions.Contains(Path.GetExtension(url).ToLower()) ? "scalc" : "swriter";
            Document document = kind == "scalc" ? (Document)new SpreadsheetDocument() : kind == "swriter" ? new TextDocument() : null;
            if (document == null)
            {
                throw new unoidl.com.sun.star.uno.Exception("Unknown factory " + url);
            }
            document.Office = this;
            document.Url = url.StartsWith("private:") ? string.Empty : Uri.EscapeUriString(url);
            documents.Add(document);
            return document;
        }

        private static readonly string[] SpreadsheetExtensions = { ".ods", ".xls", ".xlsx", ".xlsm", ".csv" };

        internal void Remove(Document document) => documents.Remove(document);
    }

    /// <summary>
    /// What a loaded document shares, whatever its kind: its URL, storing and closing.
    /// </summary>
    public abstract class Document : XComponent, XModel, XStorable, XCloseable
    {
        internal Office Office;
        internal string Url;

        public string getURL() => Url;

        public void storeAsURL(string url, PropertyValue[] arguments)
        {
            storeToURL(url, arguments);
            Url = url;
        }

        /// <summary>
        /// Writes the filter name on the first line, then the document's content.
        /// </summary>
        public void storeToURL(string url, PropertyValue[] arguments)
        {
            if (!url.StartsWith("file://"))
            {
                throw new unoidl.com.sun.star.uno.Exception("Cannot store to " + url);
            }
            string path = Uri.UnescapeDataString(url.Substring(7));
            path = path.Length > 2 && path[2] == ':' ? path.Substring(1) : path;
            PropertyValue filter = (arguments ?? new PropertyValue[0]).FirstOrDefault(argument => argument.Name == "FilterName");
            File.WriteAllText(path, (filter == null ? string.Empty : filter.Value.Value) + Environment.NewLine + Content());
        }

        protected abstract string Content();

        public void close(bool deliverOwnership)
        {
            Office.Remove(this);
        }
    }

    /// <summary>
    /// A list read by index, by name or one element after the other.
    /// </summary>
    internal sealed class IndexAccess : XIndexAccess, XEnumerationAccess, XEnumeration, XNameAccess, unoidl.com.sun.star.table.XTableRows, unoidl.com.sun.star.sheet.XSpreadsheets
    {
        private readonly List<object> items;
        private readonly Type type;
        private int next;

        internal IndexAccess(List<object> items, Type type)
        {
            this.items = items;
            this.type = type;
        }

        public int getCount() => items.Count;

        public Any getByIndex(int index)
        {
            if (index < 0 || index >= items.Count)
            {
                throw new unoidl.com.sun.star.uno.Exception("Index out of bounds: " + index);
            }
            return new Any(type, items[index]);
        }

        public XEnumeration createEnumeration() => new IndexAccess(items, type);

        public bool hasMoreElements() => next < items.Count;

        public Any nextElement() => getByIndex(next++);

        public string[] getElementNames() => items.Select(item => ((XNamed)item).getName()).ToArray();

        public Any getByName(string name)
        {
            object item = items.FirstOrDefault(element => ((XNamed)element).getName() == name);
            if (item == null)
            {
                throw new unoidl.com.sun.star.uno.Exception("No element named " + name);
            }
            return new Any(type, item);
        }
    }

    /// <summary>
    /// Named properties kept as they are set.
    /// </summary>
    internal class PropertySet : XPropertySet
    {
        internal readonly Dictionary<string, Any> Properties = new Dictionary<string, Any>();

        public virtual Any getPropertyValue(string propertyName)
        {
            Any value;
            if (!Properties.TryGetValue(propertyName, out value))
            {
                throw new unoidl.com.sun.star.uno.Exception("Unknown property " + propertyName);
            }
            return value;
        }

        public virtual void setPropertyValue(string propertyName, Any value) => Properties[propertyName] = value;
    }
}
