using System;
using System.Collections.Generic;
using System.Linq;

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
/// Pipeline step that deletes a cell range from a sheet and shifts the remaining cells according to
/// the CellCondition property.
/// </summary>
internal sealed class DeleteRangeStep : PipeProcessStep
{
    private string fileName;
    private string sheetName;
    private string rangeName;
    private string cellName;
    private string cellCondition;
    private OfficeSession lib;

    public DeleteRangeStep()
    {
        lib = null;
    }
    public override void ExecuteProcess(Dictionary<string, string> PropertyDictionary)
    {
        try
        {
            // An empty dictionary is rejected like a null one, because every key read below is
            // required; a missing key throws KeyNotFoundException, which the catch turns into a
            // log entry.
            if (PropertyDictionary == null || PropertyDictionary.Count() == 0)
            {
                throw new ArgumentNullException("PropertyDictionary");
            }

            fileName = PropertyDictionary["FileName"];
            sheetName = PropertyDictionary["SheetName"];
            rangeName = PropertyDictionary["RangeName"];
            cellName = PropertyDictionary["CellName"];
            cellCondition = PropertyDictionary["CellCondition"];

            lib = SingletonHelper<OfficeSession>.Instance;
            // Passing true lets an empty FileName fall back to searching open documents, or
            // creating a new one, for the named sheet.
            lib.SelectOrCreateSheet(fileName, sheetName, true);
            // CellName, when given, is the end corner of the range, so "A1" and "C5" become
            // "A1:C5"; otherwise RangeName alone names the range.
            string range = !string.IsNullOrEmpty(cellName) ? rangeName + ":" + cellName : rangeName;
            lib.currentRange = lib.currentSheet.getCellRangeByName(range);
            CellRangeAddress pScope = (lib.currentRange as XCellRangeAddressable).getRangeAddress();
            CellDeleteMode mode;

            // Unrecognised conditions map to NONE, so the cells are removed without shifting the
            // neighbouring cells.
            switch (cellCondition)
            {
                case "REMOVEROW":
                    mode = CellDeleteMode.ROWS;
                    break;
                case "REMOVECOLUMN":
                    mode = CellDeleteMode.COLUMNS;
                    break;
                case "REMOVECELL":
                    mode = CellDeleteMode.LEFT;
                    break;
                case "REMOVEALL":
                    mode = CellDeleteMode.UP;
                    break;
                default:
                    mode = CellDeleteMode.NONE;
                    break;
            }
            ((XCellRangeMovement)lib.currentSheet).removeRange(pScope, mode);

            IsSuccess = true;
        }
        catch (Exception ex)
        {
            base.Log += ex.Message.ToString();
        }
    }

}
