// Stand-in for the office suite's UNO interfaces and structs (unoidl.com.sun.star.*): only the
// types and members that 002_CalcHost and 022_OfficeBridge call, implemented by uno.office.
using System;
using uno;

namespace unoidl.com.sun.star.uno
{
    public class Exception : System.Exception
    {
        public Exception(string message) : base(message) { }
    }

    public interface XComponentContext
    {
        lang.XMultiServiceFactory getServiceManager();
    }
}

namespace unoidl.com.sun.star.lang
{
    public interface XMultiServiceFactory { object createInstance(string aServiceSpecifier); }

    public interface XComponent { }

    public sealed class Locale
    {
        public string Language, Country, Variant;
        public Locale() { }
        public Locale(string language, string country, string variant)
        {
            Language = language;
            Country = country;
            Variant = variant;
        }
    }
}

namespace unoidl.com.sun.star.beans
{
    public sealed class PropertyValue
    {
        public string Name;
        public Any Value;
    }

    public interface XPropertySet
    {
        Any getPropertyValue(string propertyName);
        void setPropertyValue(string propertyName, Any value);
    }
}

namespace unoidl.com.sun.star.container
{
    public interface XEnumerationAccess { XEnumeration createEnumeration(); }

    public interface XEnumeration
    {
        bool hasMoreElements();
        Any nextElement();
    }

    public interface XIndexAccess
    {
        int getCount();
        Any getByIndex(int index);
    }

    public interface XNameAccess
    {
        string[] getElementNames();
        Any getByName(string name);
    }

    public interface XNamed
    {
        string getName();
        void setName(string name);
    }
}

namespace unoidl.com.sun.star.frame
{
    using beans;
    using lang;

    public interface XDesktop
    {
        container.XEnumerationAccess getComponents();
        bool terminate();
    }

    public interface XComponentLoader
    {
        XComponent loadComponentFromURL(string url, string targetFrameName, int searchFlags, PropertyValue[] arguments);
    }

    public interface XModel { string getURL(); }

    public interface XStorable
    {
        void storeAsURL(string url, PropertyValue[] arguments);
        void storeToURL(string url, PropertyValue[] arguments);
    }
}

namespace unoidl.com.sun.star.util
{
    using container;
    using lang;

    public interface XCloseable { void close(bool deliverOwnership); }

    public interface XSearchDescriptor { void setSearchString(string searchString); }

    public interface XSearchable
    {
        XSearchDescriptor createSearchDescriptor();
        object findFirst(XSearchDescriptor descriptor);
        XIndexAccess findAll(XSearchDescriptor descriptor);
    }

    public interface XNumberFormatsSupplier { XNumberFormats getNumberFormats(); }

    public interface XNumberFormats
    {
        int addNew(string formatCode, Locale locale);
        int queryKey(string formatCode, Locale locale, bool scan);
    }

    public interface XNumberFormatTypes { int getStandardFormat(short type, Locale locale); }

    public interface XProtectable
    {
        void protect(string password);
        void unprotect(string password);
    }
}

namespace unoidl.com.sun.star.table
{
    using container;

    public interface XCell
    {
        string getFormula();
        void setFormula(string formula);
    }

    public interface XCellRange
    {
        XCell getCellByPosition(int column, int row);
        XCellRange getCellRangeByPosition(int left, int top, int right, int bottom);
        XCellRange getCellRangeByName(string range);
    }

    public sealed class CellRangeAddress
    {
        public int StartColumn, StartRow, EndColumn, EndRow;
    }

    public interface XTableRows : XIndexAccess { }

    public interface XColumnRowRange { XTableRows getRows(); }

    public sealed class BorderLine
    {
        public int Color;
        public short InnerLineWidth, OuterLineWidth, LineDistance;
    }

    public sealed class TableBorder
    {
        public BorderLine TopLine, BottomLine, LeftLine, RightLine, HorizontalLine, VerticalLine;
        public bool IsTopLineValid, IsBottomLineValid, IsLeftLineValid, IsRightLineValid, IsHorizontalLineValid, IsVerticalLineValid;
    }

    public enum CellHoriJustify { LEFT = 1, CENTER = 2, RIGHT = 3 }
}

namespace unoidl.com.sun.star.sheet
{
    using table;

    public interface XSpreadsheetDocument { XSpreadsheets getSheets(); }

    public interface XSpreadsheets { string[] getElementNames(); }

    public interface XSheetCellRange : XCellRange { XSpreadsheet getSpreadsheet(); }

    public interface XSpreadsheet : XSheetCellRange { XSheetCellCursor createCursor(); }

    public interface XSheetCellCursor : XSheetCellRange { }

    public interface XCellRangeAddressable { CellRangeAddress getRangeAddress(); }

    public interface XCellRangeData
    {
        Any[][] getDataArray();
        void setDataArray(Any[][] array);
    }

    public interface XArrayFormulaRange { void setArrayFormula(string formula); }

    public interface XUsedAreaCursor { void gotoEndOfUsedArea(bool expand); }

    public enum CellDeleteMode { NONE, UP, LEFT, ROWS, COLUMNS }

    public interface XCellRangeMovement { void removeRange(CellRangeAddress range, CellDeleteMode mode); }

    public enum FilterOperator { EMPTY, NOT_EMPTY, EQUAL, NOT_EQUAL, GREATER, GREATER_EQUAL, LESS, LESS_EQUAL, TOP_VALUES, TOP_PERCENT, BOTTOM_VALUES, BOTTOM_PERCENT }

    public sealed class TableFilterField
    {
        public bool IsNumeric;
        public double NumericValue;
        public string StringValue;
        public FilterOperator Operator;
    }

    public interface XSheetFilterDescriptor { void setFilterFields(TableFilterField[] filterFields); }

    public interface XSheetFilterable
    {
        XSheetFilterDescriptor createFilterDescriptor(bool empty);
        void filter(XSheetFilterDescriptor descriptor);
    }
}

namespace unoidl.com.sun.star.text
{
    using container;

    public interface XTextRange
    {
        XText getText();
        string getString();
        void setString(string text);
    }

    public interface XTextCursor : XTextRange { }

    public interface XSimpleText : XTextRange { XTextCursor createTextCursor(); }

    public interface XTextContent { }

    public interface XText : XSimpleText { void insertTextContent(XTextRange range, XTextContent content, bool absorb); }

    public interface XTextDocument { XText getText(); }

    public interface XTextTable : XTextContent
    {
        void initialize(int rows, int columns);
        XIndexAccess getRows();
        XIndexAccess getColumns();
    }

    public interface XTextTablesSupplier { XNameAccess getTextTables(); }
}

namespace unoidl.com.sun.star.script.provider
{
    public interface XScript { Any invoke(Any[] parameters, out short[] outParamIndex, out Any[] outParam); }

    public interface XScriptProvider { XScript getScript(string scriptURI); }

    public interface XScriptProviderSupplier { XScriptProvider getScriptProvider(); }
}

// Namespaces the parts import without using a type from them.
namespace unoidl.com.sun.star.awt { internal static class NamespaceHolder { } }
namespace unoidl.com.sun.star.awt.grid { internal static class NamespaceHolder { } }
namespace unoidl.com.sun.star.view { internal static class NamespaceHolder { } }
namespace unoidl.com.sun.star.document { internal static class NamespaceHolder { } }
namespace unoidl.com.sun.star.style { internal static class NamespaceHolder { } }
