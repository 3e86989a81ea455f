using System;
using System.Collections.Generic;
using System.Linq;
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
using AgilityFramework;
using AgilityFramework.PipeManager;

/// <summary>
/// Pipeline step that searches a range for SearchPhrase, optionally filters the hits, and writes
/// RangeSearchDataOutput into each resulting cell.
/// </summary>
internal sealed class FindReplaceStep : PipeProcessStep
{
    private string fileName;
    private string sheetName;
    private string rangeName;
    private string cellName;
    private string searchPhrase;
    private string rangeSearchDataFilter;
    private string rangeSearchDataOutput;
    private string searchAll;
    private string rangeReadDataFilter;
    private OfficeSession lib;

    public FindReplaceStep()
    {
        lib = null;
    }
    public override void ExecuteProcess(Dictionary<string, string> PropertyDictionary)
    {
        try
        {
            if (PropertyDictionary == null || PropertyDictionary.Count() == 0)
            {
                throw new ArgumentNullException("PropertyDictionary");
            }

            fileName = PropertyDictionary["FileName"];
            sheetName = PropertyDictionary["SheetName"];
            rangeName = PropertyDictionary["RangeName"];
            cellName = PropertyDictionary["CellName"];
            searchPhrase = PropertyDictionary["SearchPhrase"];
            rangeSearchDataFilter = PropertyDictionary["RangeSearchDataFilter"];
            rangeReadDataFilter = PropertyDictionary["RangeReadDataFilter"];
            searchAll = PropertyDictionary["SearchAll"];
            rangeSearchDataOutput = PropertyDictionary["RangeSearchDataOutput"];

            lib = SingletonHelper<OfficeSession>.Instance;
            lib.SelectOrCreateSheet(fileName, sheetName, true);

            // CellName, when given, is the end corner of the range.
            string range = !string.IsNullOrEmpty(cellName) ? rangeName + ":" + cellName : rangeName;
            lib.currentRange = lib.currentSheet.getCellRangeByName(range);

            /*SearchData*/
            base.DataResponse = SearchDataforFindRange();
            /*SearchCell*/
            base.DataResponse = SearchRangeCells(base.DataResponse);

            /*RangeData-Filter*/
            if(searchAll == "SEARCHONLY")
            {
                // SEARCHONLY keeps only the last address.
                string[] arrRange = base.DataResponse.Split(';');
                base.DataResponse = arrRange[arrRange.Count() - 1];
            }
            /*Read RangeData*/
            base.DataResponse = ReadRangeData(base.DataResponse);
            base.DataResponse = SetRangeValue(base.DataResponse);

            IsSuccess = true;
        }
        catch (Exception ex)
        {
            base.Log += ex.Message.ToString();
        }
    }
    private string SearchDataforFindRange()
    {
        XSearchable searchable = (XSearchable)lib.currentRange;
        XSearchDescriptor xSearchDescriptor = searchable.createSearchDescriptor();
        xSearchDescriptor = searchable.createSearchDescriptor();
        xSearchDescriptor.setSearchString(searchPhrase);

        XIndexAccess xIndexAccess;
        string resultRanges = string.Empty;

        // SEARCHFIRST returns a single range address; every other value returns all hits joined
        // with ";".
        if (searchAll == "SEARCHFIRST")
        {
            XSheetCellRange xFoundCell = (XSheetCellRange)searchable.findFirst(xSearchDescriptor);
            resultRanges = lib.GetRangeAddressText(xFoundCell, false);
        }
        else
        {
            xIndexAccess = searchable.findAll(xSearchDescriptor);
            resultRanges = lib.JoinRangeAddresses(xIndexAccess, ';');
        }
        return resultRanges;
    }
    /// <summary>
    /// Expands each found range into single-cell references and drops the final trailing ";". If
    /// nothing matched, there is no ";" to find and Remove(-1) throws.
    /// </summary>
    private string SearchRangeCells(string nameOfRanges)
    {
        string[] arrCurrentRanges = nameOfRanges.Split(';');
        nameOfRanges = string.Empty;
        for (int n = 0; n < arrCurrentRanges.Count(); n++)
        {
            nameOfRanges += lib.CollectMatchingAddresses(lib.currentSheet, arrCurrentRanges[n], searchPhrase, rangeSearchDataFilter, ';');
        }
        return nameOfRanges.Remove(nameOfRanges.LastIndexOf(';'));
    }
    /// <summary>
    /// READKEYNUMERIC keeps only ranges that fall on visible, unfiltered rows; any other filter
    /// value passes the list through unchanged.
    /// </summary>
    private string ReadRangeData(string nameOfRawRange)
    {
        if (rangeReadDataFilter == "READKEYNUMERIC")
        {
            string rangeValues = string.Empty;

            string[] arrCurrentRanges = nameOfRawRange.Split(';');
            nameOfRawRange = string.Empty;

            foreach (string range in arrCurrentRanges)
            {
                lib.currentRange = lib.currentSheet.getCellRangeByName(range);
                CellRangeAddress RangeAddr = (lib.currentRange as XCellRangeAddressable).getRangeAddress();
                lib.currentRange = lib.currentSheet.getCellRangeByPosition(RangeAddr.StartColumn, RangeAddr.StartRow, RangeAddr.EndColumn, RangeAddr.EndRow);

                XCellRangeData cellData = (XCellRangeData)lib.currentRange;

                lib.LoadRowsOfRange();

                int rowCount = 0;
                foreach (Any[] row in cellData.getDataArray())
                {
                    int colCount = 0;
                    foreach (Any cell in row)
                    {
                        if (rangeReadDataFilter == "READKEYNUMERIC")
                        {
                            if (lib.IsRowVisible(rowCount))
                            {
                                // The range is added once for each visible cell, so a multi-cell
                                // range can appear more than once.
                                rangeValues += range + ";";
                            }
                        }
                        colCount++;
                    }
                    rowCount++;
                }
            }

            if (rangeValues.Length > 0)
                return rangeValues.Remove(rangeValues.LastIndexOf(';'));

            return string.Empty;
        }

        return nameOfRawRange;
    }
    private string SetRangeValue(string nameOfRawRange)
    {
        // An empty output value leaves the cells unchanged while still returning the list.
        if (!string.IsNullOrEmpty(rangeSearchDataOutput))
        {
            string[] arrCurrentRanges = nameOfRawRange.Split(';');

            for (int n = 0; n < arrCurrentRanges.Count(); n++)
            {
                lib.currentRange = lib.currentSheet.getCellRangeByName(arrCurrentRanges[n]);
                // setFormula writes either a formula or plain text into the top-left cell of each
                // range.
                lib.currentRange.getCellByPosition(0, 0).setFormula(rangeSearchDataOutput);
            }
        }
        return nameOfRawRange;
    }
}
