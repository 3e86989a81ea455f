// Stand-in for the office suite's spreadsheet documents: sheets of cells holding formula or value
// text, with cell and row properties, search, filters, number formats and recorded macro calls.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using unoidl.com.sun.star.beans;
using unoidl.com.sun.star.container;
using unoidl.com.sun.star.lang;
using unoidl.com.sun.star.script.provider;
using unoidl.com.sun.star.sheet;
using unoidl.com.sun.star.table;
using unoidl.com.sun.star.util;

namespace uno.office
{
    public sealed class SpreadsheetDocument : Document, XSpreadsheetDocument, XNumberFormatsSupplier, XNumberFormats, XNumberFormatTypes, XScriptProviderSupplier, XScriptProvider
    {
        internal readonly List<Sheet> Sheets = new List<Sheet>();
        private readonly List<KeyValuePair<string, short>> formats = new List<KeyValuePair<string, short>>();

        /// <summary>
        /// Each macro run, as its script URI followed by its arguments in brackets.
        /// </summary>
        public readonly List<string> ScriptCalls = new List<string>();

        public SpreadsheetDocument()
        {
            Sheets.Add(new Sheet("Sheet1"));
        }

        public XSpreadsheets getSheets() => new IndexAccess(Sheets.Cast<object>().ToList(), typeof(XSpreadsheet));

        public XNumberFormats getNumberFormats() => this;

        public int addNew(string formatCode, Locale locale)
        {
            if (formats.Any(format => format.Key == formatCode))
            {
                throw new unoidl.com.sun.star.uno.Exception("Format code exists: " + formatCode);
            }
            formats.Add(new KeyValuePair<string, short>(formatCode, 1));
            return formats.Count - 1;
        }

        /// <summary>
        /// The key of the format code, or -1 when the document does not hold it.
        /// </summary>
        public int queryKey(string formatCode, Locale locale, bool scan) => formats.FindIndex(format => format.Key == formatCode);

        public int getStandardFormat(short type, Locale locale)
        {
            int key = formats.FindIndex(format => format.Value == type);
            if (key < 0)
            {
                formats.Add(new KeyValuePair<string, short>("Standard", type));
                key = formats.Count - 1;
            }
            return key;
        }

        public XScriptProvider getScriptProvider() => this;

        public XScript getScript(string scriptURI) => new Script(this, scriptURI);

        protected override string Content()
        {
            StringBuilder text = new StringBuilder();
            foreach (Sheet sheet in Sheets)
            {
                text.AppendLine("[" + sheet.getName() + "]");
                int[] end = sheet.UsedEnd();
                for (int row = 0; row <= end[1]; row++)
                {
                    text.AppendLine(string.Join("\t", Enumerable.Range(0, end[0] + 1).Select(column => sheet.Content(column, row))));
                }
            }
            return text.ToString();
        }

        private sealed class Script : XScript
        {
            private readonly SpreadsheetDocument document;
            private readonly string uri;

            internal Script(SpreadsheetDocument document, string uri)
            {
                this.document = document;
                this.uri = uri;
            }

            public Any invoke(Any[] parameters, out short[] outParamIndex, out Any[] outParam)
            {
                Func<object, string> text = value => value is Any[] list ? "[" + string.Join(",", list.Select(item => item.Value)) + "]" : Convert.ToString(value, CultureInfo.InvariantCulture);
                document.ScriptCalls.Add(uri + "(" + string.Join(",", (parameters ?? new Any[0]).Select(parameter => text(parameter.Value))) + ")");
                outParamIndex = new short[0];
                outParam = new Any[0];
                return new Any();
            }
        }
    }

    /// <summary>
    /// A rectangle of one sheet, in absolute sheet positions.
    /// </summary>
    internal class CellRange : XSheetCellRange, XCellRangeAddressable, XCellRangeData, XArrayFormulaRange, XColumnRowRange, XPropertySet, XSearchable, XSheetFilterable
    {
        internal readonly Sheet Sheet;
        internal int Left, Top, Right, Bottom;

        internal CellRange(Sheet sheet, int left, int top, int right, int bottom)
        {
            Sheet = sheet ?? (Sheet)this;
            Left = left;
            Top = top;
            Right = right;
            Bottom = bottom;
        }

        public XCell getCellByPosition(int column, int row)
        {
            CellRange range = (CellRange)getCellRangeByPosition(column, row, column, row);
            return new Cell(Sheet, range.Left, range.Top);
        }

        public XCellRange getCellRangeByPosition(int left, int top, int right, int bottom)
        {
            if (left < 0 || top < 0 || left > right || top > bottom || Left + right > Right || Top + bottom > Bottom)
            {
                throw new unoidl.com.sun.star.uno.Exception("Position out of range");
            }
            return new CellRange(Sheet, Left + left, Top + top, Left + right, Top + bottom);
        }

        /// <summary>
        /// Reads "A1", "A1:C3" or whole columns ("B:D"); a column alone joined to a cell ("B:B5") is
        /// no range, as in the office.
        /// </summary>
        public XCellRange getCellRangeByName(string range)
        {
            string[] parts = range.Split(':');
            int[] start = ParseCell(parts[0], 0);
            int[] end = parts.Length == 2 ? ParseCell(parts[1], Sheet.MaxRow) : parts.Length == 1 && Regex.IsMatch(range, "[0-9]") ? start : null;
            if (start == null || end == null || parts.Length == 2 && Regex.IsMatch(parts[0], "[0-9]") != Regex.IsMatch(parts[1], "[0-9]"))
            {
                throw new unoidl.com.sun.star.uno.Exception("Invalid range name: " + range);
            }
            return new CellRange(Sheet, Math.Min(start[0], end[0]), Math.Min(start[1], end[1]), Math.Max(start[0], end[0]), Math.Max(start[1], end[1]));
        }

        private static int[] ParseCell(string name, int rowWhenMissing)
        {
            Match match = Regex.Match(name.Trim(), @"^\$?([A-Za-z]{1,3})\$?([0-9]{0,7})$");
            if (!match.Success)
            {
                return null;
            }
            int column = match.Groups[1].Value.ToUpper().Aggregate(0, (sum, letter) => sum * 26 + letter - 'A' + 1) - 1;
            int row = match.Groups[2].Value.Length == 0 ? rowWhenMissing : int.Parse(match.Groups[2].Value) - 1;
            return row < 0 || row > Sheet.MaxRow || column > Sheet.MaxColumn ? null : new[] { column, row };
        }

        public XSpreadsheet getSpreadsheet() => Sheet;

        public CellRangeAddress getRangeAddress() => new CellRangeAddress { StartColumn = Left, StartRow = Top, EndColumn = Right, EndRow = Bottom };

        /// <summary>
        /// Numbers come as double, anything else (empty cells too) as text.
        /// </summary>
        public Any[][] getDataArray()
        {
            return Enumerable.Range(Top, Bottom - Top + 1).Select(row => Enumerable.Range(Left, Right - Left + 1).Select(column =>
            {
                string content = Sheet.Content(column, row);
                double number;
                return double.TryParse(content, NumberStyles.Float, CultureInfo.InvariantCulture, out number) ? new Any(number) : new Any(content);
            }).ToArray()).ToArray();
        }

        /// <summary>
        /// An element without value empties its cell.
        /// </summary>
        public void setDataArray(Any[][] array)
        {
            if (array.Length != Bottom - Top + 1 || array.Any(row => row.Length != Right - Left + 1))
            {
                throw new unoidl.com.sun.star.uno.Exception("Array size does not match the range");
            }
            for (int row = Top; row <= Bottom; row++)
            {
                for (int column = Left; column <= Right; column++)
                {
                    Sheet.SetContent(column, row, Convert.ToString(array[row - Top][column - Left].Value, CultureInfo.InvariantCulture));
                }
            }
        }

        /// <summary>
        /// An empty formula empties the range.
        /// </summary>
        public void setArrayFormula(string formula) => ForEachCell((column, row) => Sheet.SetContent(column, row, formula));

        public XTableRows getRows() => new IndexAccess(Enumerable.Range(Top, Bottom - Top + 1).Select(row => (object)new Row(Sheet, row)).ToList(), typeof(XPropertySet));

        /// <summary>
        /// The property of the first cell; a property never set has no value.
        /// </summary>
        public virtual Any getPropertyValue(string propertyName)
        {
            Dictionary<string, Any> properties;
            Any value;
            return Sheet.CellProperties.TryGetValue(Tuple.Create(Left, Top), out properties) && properties.TryGetValue(propertyName, out value) ? value : new Any();
        }

        public virtual void setPropertyValue(string propertyName, Any value)
        {
            ForEachCell((column, row) =>
            {
                Dictionary<string, Any> properties;
                if (!Sheet.CellProperties.TryGetValue(Tuple.Create(column, row), out properties))
                {
                    Sheet.CellProperties[Tuple.Create(column, row)] = properties = new Dictionary<string, Any>();
                }
                properties[propertyName] = value;
            });
        }

        private void ForEachCell(Action<int, int> action)
        {
            for (int row = Top; row <= Bottom; row++)
            {
                for (int column = Left; column <= Right; column++)
                {
                    action(column, row);
                }
            }
        }

        public XSearchDescriptor createSearchDescriptor() => new SearchDescriptor();

        public object findFirst(XSearchDescriptor descriptor) => Find(descriptor).FirstOrDefault();

        public XIndexAccess findAll(XSearchDescriptor descriptor) => new IndexAccess(Find(descriptor).Cast<object>().ToList(), typeof(XSheetCellRange));

        /// <summary>
        /// The cells whose text holds the search string, whatever its case, row by row.
        /// </summary>
        private IEnumerable<Cell> Find(XSearchDescriptor descriptor)
        {
            string searchString = ((SearchDescriptor)descriptor).SearchString ?? string.Empty;
            return Sheet.Contents.Keys
                .Where(key => key.Item1 >= Left && key.Item1 <= Right && key.Item2 >= Top && key.Item2 <= Bottom)
                .Where(key => Sheet.Contents[key].IndexOf(searchString, StringComparison.OrdinalIgnoreCase) >= 0)
                .OrderBy(key => key.Item2).ThenBy(key => key.Item1)
                .Select(key => new Cell(Sheet, key.Item1, key.Item2)).ToList();
        }

        public XSheetFilterDescriptor createFilterDescriptor(bool empty) => new FilterDescriptor();

        /// <summary>
        /// Shows the rows of the range whose first-column cell meets every field and hides the
        /// others; with no field every row is shown.
        /// </summary>
        public void filter(XSheetFilterDescriptor descriptor)
        {
            TableFilterField[] fields = ((FilterDescriptor)descriptor).Fields;
            int lastRow = Math.Min(Bottom, Sheet.UsedEnd()[1]);
            List<double> numbers = new List<double>();
            for (int row = Top; row <= lastRow; row++)
            {
                double number;
                if (double.TryParse(Sheet.Content(Left, row), NumberStyles.Float, CultureInfo.InvariantCulture, out number))
                {
                    numbers.Add(number);
                }
            }
            for (int row = Top; row <= Math.Min(Bottom, Math.Max(lastRow, Sheet.HiddenRows.DefaultIfEmpty(0).Max())); row++)
            {
                string text = Sheet.Content(Left, row);
                if (fields.All(field => Meets(field, text, numbers)))
                {
                    Sheet.HiddenRows.Remove(row);
                }
                else
                {
                    Sheet.HiddenRows.Add(row);
                }
            }
        }

        private static bool Meets(TableFilterField field, string text, List<double> numbers)
        {
            double number;
            bool isNumber = double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out number);
            switch (field.Operator)
            {
                case FilterOperator.EMPTY: return text.Length == 0;
                case FilterOperator.NOT_EMPTY: return text.Length > 0;
                case FilterOperator.TOP_VALUES:
                case FilterOperator.TOP_PERCENT:
                case FilterOperator.BOTTOM_VALUES:
                case FilterOperator.BOTTOM_PERCENT:
                    bool top = field.Operator == FilterOperator.TOP_VALUES || field.Operator == FilterOperator.TOP_PERCENT;
                    bool percent = field.Operator == FilterOperator.TOP_PERCENT || field.Operator == FilterOperator.BOTTOM_PERCENT;
                    int count = percent ? (int)Math.Ceiling(numbers.Count * field.NumericValue / 100) : (int)field.NumericValue;
                    return isNumber && (top ? numbers.OrderByDescending(value => value) : numbers.OrderBy(value => value)).Take(count).Contains(number);
            }
            int? order = field.IsNumeric ? (isNumber ? number.CompareTo(field.NumericValue) : (int?)null) : string.Compare(text, field.StringValue ?? string.Empty, StringComparison.OrdinalIgnoreCase);
            switch (field.Operator)
            {
                case FilterOperator.EQUAL: return order == 0;
                case FilterOperator.NOT_EQUAL: return order != 0;
                case FilterOperator.GREATER: return order > 0;
                case FilterOperator.GREATER_EQUAL: return order >= 0;
                case FilterOperator.LESS: return order < 0;
                default: return order <= 0;
            }
        }
    }

    internal sealed class Cell : CellRange, XCell
    {
        internal Cell(Sheet sheet, int column, int row) : base(sheet, column, row, column, row) { }

        public string getFormula() => Sheet.Content(Left, Top);

        public void setFormula(string formula) => Sheet.SetContent(Left, Top, formula);
    }

    internal sealed class Sheet : CellRange, XSpreadsheet, XNamed, XCellRangeMovement, XProtectable
    {
        internal const int MaxRow = 1048575, MaxColumn = 16383;
        internal readonly Dictionary<Tuple<int, int>, string> Contents = new Dictionary<Tuple<int, int>, string>();
        internal readonly Dictionary<Tuple<int, int>, Dictionary<string, Any>> CellProperties = new Dictionary<Tuple<int, int>, Dictionary<string, Any>>();
        internal readonly HashSet<int> HiddenRows = new HashSet<int>();
        private readonly PropertySet sheetProperties = new PropertySet();
        private string name;
        private string password;

        internal Sheet(string name) : base(null, 0, 0, MaxColumn, MaxRow)
        {
            this.name = name;
            sheetProperties.setPropertyValue("IsVisible", new Any(true));
        }

        internal string Content(int column, int row)
        {
            string content;
            return Contents.TryGetValue(Tuple.Create(column, row), out content) ? content : string.Empty;
        }

        internal void SetContent(int column, int row, string content)
        {
            if (string.IsNullOrEmpty(content))
            {
                Contents.Remove(Tuple.Create(column, row));
            }
            else
            {
                Contents[Tuple.Create(column, row)] = content;
            }
        }

        /// <summary>
        /// The last filled column and row (0, 0 on an empty sheet).
        /// </summary>
        internal int[] UsedEnd() => new[] { Contents.Keys.Select(key => key.Item1).DefaultIfEmpty(0).Max(), Contents.Keys.Select(key => key.Item2).DefaultIfEmpty(0).Max() };

        public string getName() => name;

        public void setName(string name) => this.name = name;

        public override Any getPropertyValue(string propertyName) => sheetProperties.getPropertyValue(propertyName);

        public override void setPropertyValue(string propertyName, Any value) => sheetProperties.setPropertyValue(propertyName, value);

        public XSheetCellCursor createCursor() => new Cursor(this);

        /// <summary>
        /// Removes the cells of the range and moves the cells after it up or left as the mode says.
        /// </summary>
        public void removeRange(CellRangeAddress range, CellDeleteMode mode)
        {
            int width = range.EndColumn - range.StartColumn + 1, height = range.EndRow - range.StartRow + 1;
            Func<Tuple<int, int>, Tuple<int, int>> move = key =>
            {
                bool inColumns = key.Item1 >= range.StartColumn && key.Item1 <= range.EndColumn, inRows = key.Item2 >= range.StartRow && key.Item2 <= range.EndRow;
                bool up = key.Item2 > range.EndRow && (mode == CellDeleteMode.ROWS || mode == CellDeleteMode.UP && inColumns);
                bool left = key.Item1 > range.EndColumn && (mode == CellDeleteMode.COLUMNS || mode == CellDeleteMode.LEFT && inRows);
                bool removed = mode == CellDeleteMode.ROWS ? inRows : mode == CellDeleteMode.COLUMNS ? inColumns : inRows && inColumns;
                return removed ? null : Tuple.Create(key.Item1 - (left ? width : 0), key.Item2 - (up ? height : 0));
            };
            Move(Contents, move);
            Move(CellProperties, move);
        }

        private static void Move<T>(Dictionary<Tuple<int, int>, T> cells, Func<Tuple<int, int>, Tuple<int, int>> move)
        {
            List<KeyValuePair<Tuple<int, int>, T>> moved = cells.Select(cell => new KeyValuePair<Tuple<int, int>, T>(move(cell.Key), cell.Value)).Where(cell => cell.Key != null).ToList();
            cells.Clear();
            moved.ForEach(cell => cells[cell.Key] = cell.Value);
        }

        public void protect(string password) => this.password = password;

        public void unprotect(string password)
        {
            if (this.password != null && this.password != password)
            {
                throw new unoidl.com.sun.star.uno.Exception("Wrong password");
            }
            this.password = null;
        }

        private sealed class Cursor : CellRange, XSheetCellCursor, XUsedAreaCursor
        {
            internal Cursor(Sheet sheet) : base(sheet, 0, 0, 0, 0) { }

            public void gotoEndOfUsedArea(bool expand)
            {
                int[] end = Sheet.UsedEnd();
                Left = expand ? Left : end[0];
                Top = expand ? Top : end[1];
                Right = end[0];
                Bottom = end[1];
            }
        }
    }

    /// <summary>
    /// A sheet row, whose IsVisible property hides or shows it.
    /// </summary>
    internal sealed class Row : XPropertySet
    {
        private readonly Sheet sheet;
        private readonly int row;

        internal Row(Sheet sheet, int row)
        {
            this.sheet = sheet;
            this.row = row;
        }

        public Any getPropertyValue(string propertyName)
        {
            if (propertyName != "IsVisible")
            {
                throw new unoidl.com.sun.star.uno.Exception("Unknown property " + propertyName);
            }
            return new Any(!sheet.HiddenRows.Contains(row));
        }

        public void setPropertyValue(string propertyName, Any value)
        {
            getPropertyValue(propertyName);
            if ((bool)value.Value)
            {
                sheet.HiddenRows.Remove(row);
            }
            else
            {
                sheet.HiddenRows.Add(row);
            }
        }
    }

    internal sealed class SearchDescriptor : XSearchDescriptor
    {
        internal string SearchString;

        public void setSearchString(string searchString) => SearchString = searchString;
    }

    internal sealed class FilterDescriptor : PropertySet, XSheetFilterDescriptor
    {
        internal TableFilterField[] Fields = new TableFilterField[0];

        public void setFilterFields(TableFilterField[] filterFields) => Fields = filterFields;
    }
}
