// Stand-in for the office suite's text documents: a body text and named tables whose cells hold text.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using unoidl.com.sun.star.container;
using unoidl.com.sun.star.lang;
using unoidl.com.sun.star.table;
using unoidl.com.sun.star.text;

namespace uno.office
{
    public sealed class TextDocument : Document, XTextDocument, XTextTablesSupplier, XMultiServiceFactory
    {
        private readonly Text text;
        internal readonly List<TextTable> Tables = new List<TextTable>();

        public TextDocument()
        {
            text = new Text(this);
        }

        public XText getText() => text;

        public XNameAccess getTextTables() => new IndexAccess(Tables.Cast<object>().ToList(), typeof(XTextTable));

        public object createInstance(string aServiceSpecifier)
        {
            if (aServiceSpecifier == "com.sun.star.text.TextTable")
            {
                return new TextTable(this);
            }
            throw new unoidl.com.sun.star.uno.Exception("Unknown service " + aServiceSpecifier);
        }

        /// <summary>
        /// The body text, then each table under its name with one line per row.
        /// </summary>
        protected override string Content()
        {
            StringBuilder content = new StringBuilder(text.getString()).AppendLine();
            foreach (TextTable table in Tables)
            {
                content.AppendLine("[" + table.getName() + "]");
                foreach (Text[] row in table.Cells)
                {
                    content.AppendLine(string.Join("\t", row.Select(cell => cell.getString())));
                }
            }
            return content.ToString();
        }
    }

    /// <summary>
    /// A text: the body of a document or the content of a table cell.
    /// </summary>
    internal sealed class Text : XText, XCell
    {
        private readonly TextDocument document;
        private string content = string.Empty;

        internal Text(TextDocument document = null)
        {
            this.document = document;
        }

        public XText getText() => this;

        public string getString() => content;

        public void setString(string text) => content = text ?? string.Empty;

        public XTextCursor createTextCursor() => new Cursor(this);

        public void insertTextContent(XTextRange range, XTextContent content, bool absorb)
        {
            TextTable table = content as TextTable;
            if (table == null || document == null || table.Document != document)
            {
                throw new unoidl.com.sun.star.uno.Exception("Only a table of this document can be inserted into its body text");
            }
            document.Tables.Add(table);
        }

        public string getFormula() => content;

        public void setFormula(string formula) => setString(formula);

        /// <summary>
        /// A cursor at the start of its text: what it sets goes in front of the text.
        /// </summary>
        private sealed class Cursor : XTextCursor
        {
            private readonly Text text;

            internal Cursor(Text text)
            {
                this.text = text;
            }

            public XText getText() => text;

            public string getString() => string.Empty;

            public void setString(string value) => text.setString(value + text.getString());
        }
    }

    internal sealed class TextTable : XTextTable, XNamed, XCellRange
    {
        internal readonly TextDocument Document;
        internal Text[][] Cells = new Text[0][];
        private string name;

        internal TextTable(TextDocument document)
        {
            Document = document;
        }

        public void initialize(int rows, int columns)
        {
            Cells = Enumerable.Range(0, rows).Select(row => Enumerable.Range(0, columns).Select(column => new Text()).ToArray()).ToArray();
        }

        public XIndexAccess getRows() => new IndexAccess(Cells.Cast<object>().ToList(), typeof(object));

        public XIndexAccess getColumns() => new IndexAccess(Enumerable.Range(0, Cells.Length == 0 ? 0 : Cells[0].Length).Cast<object>().ToList(), typeof(int));

        public string getName() => name;

        public void setName(string name) => this.name = name;

        public XCell getCellByPosition(int column, int row)
        {
            if (row < 0 || row >= Cells.Length || column < 0 || column >= Cells[row].Length)
            {
                throw new unoidl.com.sun.star.uno.Exception("Position out of range");
            }
            return Cells[row][column];
        }

        public XCellRange getCellRangeByPosition(int left, int top, int right, int bottom) => throw new NotSupportedException();

        public XCellRange getCellRangeByName(string range) => throw new NotSupportedException();
    }
}
