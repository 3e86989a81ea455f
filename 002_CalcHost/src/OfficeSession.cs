using System;
using uno;
using unoidl.com.sun.star.awt;
using unoidl.com.sun.star.beans;
using unoidl.com.sun.star.frame;
using unoidl.com.sun.star.table;
using unoidl.com.sun.star.sheet;
using unoidl.com.sun.star.container;
using unoidl.com.sun.star.util;
using unoidl.com.sun.star.view;
using unoidl.com.sun.star.lang;
using unoidl.com.sun.star.document;
using System.IO;

/// <summary>
/// Shared office connection used through SingletonHelper by every step. The current* fields carry
/// state from one step to the next, so each method that sets them changes what later steps work on.
/// </summary>
internal sealed class OfficeSession
{
    public XDesktop desktop;
    public XSpreadsheet currentSheet;
    public XComponent currentComponent;
    public XCellRange currentRange;
    public XTableRows rows;
    public XSpreadsheetDocument currentDocument;
    public XSpreadsheets sheets;
    public XColumnRowRange columnRowRange;
    public XComponentLoader componentLoader;
    public unoidl.com.sun.star.uno.XComponentContext componentContext;
    public XMultiServiceFactory serviceFactory;
    private FileInfo _objFileInfo;
    private short currentSheetIndex;
    public OfficeSession()
    {
        // Bootstrapping starts or connects to an office process; if it fails, the constructor
        // throws and no session exists.
        serviceFactory = LoadOfficeCreateInstance();
        desktop = (XDesktop)serviceFactory.createInstance("com.sun.star.frame.Desktop");
        // The same Desktop service serves as both XDesktop and XComponentLoader.
        componentLoader = (XComponentLoader)serviceFactory.createInstance("com.sun.star.frame.Desktop");
    }
    private XMultiServiceFactory LoadOfficeCreateInstance()
    {
        try
        {
            componentContext = uno.util.Bootstrap.bootstrap();
        }
        catch (Exception ex)
        {
            throw new Exception("Error bootstrapping", ex);
        }
        return (XMultiServiceFactory)componentContext.getServiceManager();
    }
    private XEnumeration GetDesktopComponentsEnumeration()
    {
        desktop.getComponents(); // get all opened documents in office
        XEnumerationAccess xAllComps = desktop.getComponents();
        return xAllComps.createEnumeration();
    }
    /// <summary>
    /// Matches only the file name, case-insensitively, so two open files with the same name in
    /// different folders are treated as one. Components that are not spreadsheets fail the cast and
    /// are skipped by the empty catch.
    /// </summary>
    public bool IsDocumentOpen(string filename)
    {
        XEnumeration xComponentEnum = GetDesktopComponentsEnumeration();
        while (xComponentEnum != null && xComponentEnum.hasMoreElements())
        {
            try
            {
                Any xEleAsCompo = xComponentEnum.nextElement();
                XComponent component = (XComponent)xEleAsCompo.Value;

                XSpreadsheetDocument curSpreadSheetDoc = (XSpreadsheetDocument)component;

                // Unsaved documents have an empty URL and are skipped, because they have no file
                // name to compare.
                string curFilePath = Uri.UnescapeDataString(((XModel)component).getURL().Replace("file:///", string.Empty));
                if (string.IsNullOrWhiteSpace(curFilePath))
                    continue;
                _objFileInfo = new FileInfo(curFilePath);

                if (_objFileInfo.Name.ToLower() == filename.ToLower())
                {
                    // A match becomes the current document as a side effect of this check.
                    currentComponent = component;
                    currentDocument = curSpreadSheetDoc;
                    return true;
                }
            }
            catch (Exception) { }

        }
        return false;
    }
    public void OpenDocument(string fUrl)
    {
        _objFileInfo = new FileInfo(fUrl);
        // A document that is already open is reused rather than loaded a second time.
        if (!IsDocumentOpen(_objFileInfo.Name))
        {
            fUrl = "file:///" + fUrl.Replace(System.IO.Path.DirectorySeparatorChar, '/');
            PropertyValue[] lPropertyValues = new PropertyValue[1];
            lPropertyValues[0] = new PropertyValue();
            // Hidden=true loads the document without showing a window.
            lPropertyValues[0].Value = new uno.Any(true);
            lPropertyValues[0].Name = "Hidden";
            currentComponent = componentLoader.loadComponentFromURL(fUrl, "_blank", 0, lPropertyValues);
            currentDocument = (XSpreadsheetDocument)currentComponent;

        }
    }
    /// <summary>
    /// Creates a blank Calc document through the scalc factory URL.
    /// </summary>
    public void CreateNewDocument()
    {
        string fUrl = "private:factory/scalc";
        PropertyValue[] lPropertyValues = new PropertyValue[1];
        lPropertyValues[0] = new PropertyValue();
        lPropertyValues[0].Value = new uno.Any(true);
        lPropertyValues[0].Name = "Hidden";
        currentComponent = componentLoader.loadComponentFromURL(fUrl, "_blank", 0, lPropertyValues);
        currentDocument = (XSpreadsheetDocument)currentComponent;
    }
    /// <summary>
    /// Walks all open documents and stops at the first one holding the named sheet. If no document
    /// matches, currentSheet ends up null and currentComponent points at the last document
    /// enumerated.
    /// </summary>
    public void FindSheetInOpenDocuments(string sheetName)
    {
        XEnumeration xComponentEnum = GetDesktopComponentsEnumeration();
        while (xComponentEnum != null && xComponentEnum.hasMoreElements())
        {
            try
            {
                Any xEleAsCompo = xComponentEnum.nextElement();
                currentComponent = (XComponent)xEleAsCompo.Value;
                currentDocument = (XSpreadsheetDocument)currentComponent;
                sheets = currentDocument.getSheets();
                currentSheet = GetSheetByName(sheets, sheetName);
                if (currentSheet != null)
                    break;
            }
            catch (Exception)
            {
                currentSheet = null;
            }
        }
    }
    private void SetActiveSpreadSheet(string fileName, string sheetName)
    {
        if (IsDocumentOpen(fileName))
        {
            sheets = currentDocument.getSheets();
            currentSheet = GetSheetByName(sheets, sheetName);
            return;
        }

        throw new Exception("SpreadSheet is not in Open State.");
    }
    /// <summary>
    /// Empty fileName with a sheet name and isCreateTab: search every open document, else create a
    /// new document whose first sheet is renamed. With a fileName, that file must already be open
    /// or an exception is thrown. Any other combination leaves the state unchanged.
    /// </summary>
    public void SelectOrCreateSheet(string fileName, string sheetName, bool isCreateTab)
    {
        if ((string.IsNullOrWhiteSpace(fileName) && !string.IsNullOrWhiteSpace(sheetName)) && isCreateTab)
        {
            currentSheet = null;
            FindSheetInOpenDocuments(sheetName);
            if (currentSheet == null)
            {
                CreateNewDocument();
                sheets = currentDocument.getSheets();
                // Relies on a new document's first sheet being named "Sheet1".
                currentSheet = GetSheetByName(sheets, "Sheet1");
                ((XNamed)currentSheet).setName(sheetName);
            }
        }
        else if (!string.IsNullOrWhiteSpace(fileName))
        {
            if (string.IsNullOrWhiteSpace(sheetName))
            {
                // A missing sheet name defaults to the first sheet.
                sheetName = "Sheet1";
            }
            SetActiveSpreadSheet(fileName, sheetName);
        }
    }
    public void SaveDocumentAs(string fUrl)
    {
        try
        {
            if (!string.IsNullOrWhiteSpace(fUrl))
            {
                fUrl = "file:///" + fUrl.Replace(System.IO.Path.DirectorySeparatorChar, '/');
            }
            else
            {
                // With no target path, the document is saved back to its own URL, still in Excel
                // 2007 XML format.
                fUrl = ((XModel)currentComponent).getURL().Replace(System.IO.Path.DirectorySeparatorChar, '/');
            }
            PropertyValue[] lPropertyValues = new PropertyValue[1];
            lPropertyValues[0] = new PropertyValue();

            lPropertyValues[0].Name = "FilterName";
            // The filter name selects the xlsx export format, whatever the file extension.
            lPropertyValues[0].Value = new uno.Any("Calc MS Excel 2007 XML");
            ((XStorable)currentComponent).storeAsURL(fUrl, lPropertyValues);
        }
        catch (Exception ex)
        {
            throw new Exception("Exception occured while saving spreadsheet." + ex.ToString());
        }
    }
    public void CloseDocument()
    {
        ((XCloseable)currentDocument).close(false);
    }
    public void CloseSpreadsheetDocuments()
    {
        XEnumeration xComponentEnum = GetDesktopComponentsEnumeration();
        while (xComponentEnum != null && xComponentEnum.hasMoreElements())
        {
            try
            {
                Any xEleAsCompo = xComponentEnum.nextElement();
                XSpreadsheetDocument curSpreadSheetDoc = (XSpreadsheetDocument)xEleAsCompo.Value;

                string curFilePath = ((XModel)curSpreadSheetDoc).getURL();
                if (string.IsNullOrWhiteSpace(curFilePath))
                    continue;
                _objFileInfo = new FileInfo(curFilePath);
                if (_objFileInfo.Extension == ".xlsx")
                {
                    ((XCloseable)curSpreadSheetDoc).close(false);
                }
            }
            catch (Exception) { }
        }
    }
    public void TerminateDesktop()
    {
        try
        {
            currentComponent = null;
            ((XDesktop)componentLoader).terminate();
        }
        catch (unoidl.com.sun.star.uno.Exception ex)
        {
            throw new Exception("Error while terminate libre " + ex.Message.ToString());
        }
    }
    /// <summary>
    /// Returns cell references separated by ";" and ending in ";". With "EXECUTE", only cells whose
    /// value text equals condition are included; otherwise every cell in the range is. The
    /// separator argument is not used.
    /// </summary>
    public string CollectMatchingAddresses(XSpreadsheet oSheet, string range, string condition, string filterMode, char separator)
    {
        CellRangeAddress pRangeAddr;
        string cellRefs = string.Empty;

        pRangeAddr = ((XCellRangeAddressable)oSheet.getCellRangeByName(range)).getRangeAddress();
        XCellRangeData oCellRangeData = (XCellRangeData)oSheet.getCellRangeByPosition(pRangeAddr.StartColumn, pRangeAddr.StartRow, pRangeAddr.EndColumn, pRangeAddr.EndRow);

        // The data array is relative to the range, so row and column counters start at the range's
        // absolute start to produce sheet references.
        int curRow = pRangeAddr.StartRow;

        foreach (Any[] row in oCellRangeData.getDataArray())
        {
            int curCol = pRangeAddr.StartColumn;
            foreach (Any cell in row)
            {
                if (filterMode == "EXECUTE")
                {
                    if (cell.Value.ToString() == condition)
                    {
                        cellRefs += GetCellRef(curCol, curRow) + ";";
                    }
                }
                else
                {
                    cellRefs += GetCellRef(curCol, curRow) + ";";
                }
                curCol++;
            }
            curRow++;
        }

        return cellRefs;
    }
    public void SetCellFormula(XSpreadsheet oSheet, string range, string context)
    {
        oSheet.getCellRangeByName(range).getCellByPosition(0, 0).setFormula(context);
    }
    /// <summary>
    /// Returns null when the sheet is not found. "Sheet1" is assumed to be index 0 even if no sheet
    /// has that name.
    /// </summary>
    public XSpreadsheet GetSheetByName(XSpreadsheets oSpreadsheets, string name)
    {
        XSpreadsheet oSheet = null;
        if (name == "Sheet1")
            currentSheetIndex = 0;
        else
            currentSheetIndex = -1;

        CheckForSheet(oSpreadsheets, name);

        if (currentSheetIndex != -1)
            oSheet = (XSpreadsheet)((XIndexAccess)currentDocument.getSheets()).getByIndex(currentSheetIndex).Value;
        return oSheet;
    }
    public void LoadRowsOfRange()
    {
        columnRowRange = (XColumnRowRange)currentRange;
        rows = columnRowRange.getRows();
    }
    /// <summary>
    /// RangeRowNumber is relative to the range loaded by LoadRowsOfRange, which must run first.
    /// </summary>
    public bool IsRowVisible(int RangeRowNumber)
    {
        Any row = rows.getByIndex(RangeRowNumber);
        return (bool)((XPropertySet)row.Value).getPropertyValue("IsVisible").Value;
    }
    /// <summary>
    /// Produces addresses such as "A1:A1;C3:C3", with no separator after the last one.
    /// </summary>
    public string JoinRangeAddresses(XIndexAccess xCollection, char separator)
    {
        string cellAddress = string.Empty;
        int cellCount = xCollection.getCount();
        for (int cell = 0; cell < cellCount; cell++)
        {
            if (cell > 0) { cellAddress += separator.ToString(); }
            XSheetCellRange sheetCell = (XSheetCellRange)xCollection.getByIndex(cell).Value;
            cellAddress += GetRangeAddressText(sheetCell, false);
        }
        return cellAddress;
    }
    public string GetRangeAddressText(XSheetCellRange sheetCell, bool isNeedToAssignName)
    {
        string strAddress = string.Empty;
        if (isNeedToAssignName)
        {
            XNamed name = (XNamed)sheetCell.getSpreadsheet();
            strAddress += name.getName() + ".";
        }
        XCellRangeAddressable addressable;
        addressable = (XCellRangeAddressable)sheetCell;
        strAddress += GetCellRef(addressable.getRangeAddress());
        return strAddress;
    }
    private void CheckForSheet(XSpreadsheets oSpreadsheets, string name)
    {
        string[] elementNames = oSpreadsheets.getElementNames();
        short i = 0;
        foreach (string elementName in elementNames)
        {
            if (elementName == name)
            {
                currentSheetIndex = i;
                break;
            }
            i++;
        }
    }
    private string GetCellRef(CellRangeAddress addr)
    {
        return GetCellRef(addr.StartColumn, addr.StartRow) + ":" + GetCellRef(addr.EndColumn, addr.EndRow);
    }
    /// <summary>
    /// Zero-based column and row to an A1 reference: column 27, row 4 gives "AB5". Only one or two
    /// letters are produced, so columns are valid up to 701 ("ZZ").
    /// </summary>
    private string GetCellRef(int nCol, int nRow)
    {
        string s = string.Empty;
        if (nCol > 25)
        {
            s += ((char)('A' + nCol / 26 - 1)).ToString();
        }
        s += ((char)('A' + nCol % 26)).ToString();
        s += (nRow + 1).ToString();
        return s;
    }
}
