/*
 * Reads a Calc range into one delimited string and stores it in DataResponse. ExecuteProcess
 * selects the sheet and builds the range name, and _GetRange then walks the data array row by row.
 * Each cell contributes either its raw value or its formula text. In "String" mode, rows that are
 * not visible are left out. Column and row separators default to tab and newline, and the
 * separators left at the ends are trimmed.
 */
using AgilityFramework;
using PipeManager = AgilityFramework.PipeManager;

using System;
using System.Collections.Generic;
using System.Linq;

using uno;
using unoidl.com.sun.star.sheet;
using unoidl.com.sun.star.table;

/// <summary>
/// Proporciona mecanismos para recuperar y concatenar los valores o fórmulas de un rango de salida como un <see cref="string"/> en una hoja LibreOffice Calc.
/// </summary>
sealed class FormulaReadStep : PipeManager.PipeProcessStep
{
    string _filePath;
    string _sheetName;

    string _range;
    string _cell;
    string _stringFormat;
    string _dataType;
    string _rowSeparator;
    string _columnSeparator;

    OfficeSession _calc;

    public FormulaReadStep()
    {
        _calc = null;
    }

    public override void ExecuteProcess(Dictionary<string, string> parameters)
    {
        try
        {
            if(parameters is null || parameters.Count() == 0)
            {
                throw new ArgumentNullException("Parametros de entrada no válidos");
            }

            _filePath = parameters["filePath"];
            _sheetName = parameters["sheetName"];

            _range = parameters["range"];
            _cell = parameters["cell"];
            _stringFormat = parameters["stringFormat"];
            _dataType = parameters["dataType"];
            _rowSeparator = parameters["rowSeparator"];
            _columnSeparator = parameters["columnSeparator"];

            _calc = SingletonHelper<OfficeSession>.Instance;
            _calc.SelectOrCreateSheet(_filePath, _sheetName, true);

            // A non-empty cell turns range into the start of an "X:Y" span. For example, range
            // "A1" with cell "C5" gives "A1:C5", while an empty cell uses range on its own.
            string rangeName = !string.IsNullOrEmpty(_cell) ? _range + ":" + _cell : _range;

            DataResponse = _GetRange(rangeName, _rowSeparator, _columnSeparator);

            IsSuccess = true;

        }
        catch (Exception ex)
        {
            Log += ex.Message.ToString();
        }

    }


    private string _GetRange(string range, string rowSeparator, string columnSeparator)
    {
        rowSeparator = string.IsNullOrEmpty(rowSeparator) ? Environment.NewLine : rowSeparator;
        columnSeparator = string.IsNullOrEmpty(columnSeparator) ? "\t" : columnSeparator;

        // The range is resolved by name, and then fetched again by its numeric bounds.
        // currentRange therefore covers exactly the cells in the address, and both getDataArray
        // and getCellByPosition index from its top-left corner.
        _calc.currentRange = _calc.currentSheet.getCellRangeByName(range);

        CellRangeAddress tRangeAddress = (_calc.currentRange as XCellRangeAddressable).getRangeAddress();

        _calc.currentRange = _calc.currentSheet.getCellRangeByPosition(tRangeAddress.StartColumn, tRangeAddress.StartRow, tRangeAddress.EndColumn, tRangeAddress.EndRow);

        XCellRangeData cellData = _calc.currentRange as XCellRangeData;

        // LoadRowsOfRange is called after currentRange is set and before the loop, because
        // IsRowVisible is queried per row inside the loop.
        _calc.LoadRowsOfRange();

        string rangeText = string.Empty;
        string cellText = string.Empty;
        int rowIndex = 0;

        foreach (Any[] valueTable in cellData.getDataArray())
        {
            int columnIndex = 0;
            bool hasValues = false;

            foreach (Any value in valueTable)
            {
                // The stringFormat value "params" takes the cell's value from the data array. Any
                // other value reads the cell's formula text, which for a plain constant is the
                // constant itself.
                if (_stringFormat == "params")
                {
                    cellText = string.Format("{0}{1}", value.Value, columnSeparator);
                }
                else
                {
                    // Positions are relative to currentRange, so columnIndex and rowIndex match
                    // the indexes in the data array.
                    cellText = _calc.currentRange.getCellByPosition(columnIndex, rowIndex).getFormula() + columnSeparator;
                }

                // In "String" mode a hidden row contributes nothing. Every other dataType keeps
                // all rows.
                switch (_dataType)
                {
                    case "String":
                        if (_calc.IsRowVisible(rowIndex))
                        {
                            rangeText += cellText;
                            hasValues = true;
                        }
                        break;
                    default:
                        rangeText += cellText;
                        hasValues = true;
                        break;
                }

                columnIndex++;
            }

            //- remover el último separador de columna y colocar el separador de fila
            if (hasValues)
            {
                // The trailing column separator is cut and a row separator is added. With a tab
                // separator, a row holding 1 and 2 builds "1\t2\t", which becomes "1\t2" followed
                // by the row separator. Rows that kept no cells skip this step, so they add no
                // blank line.
                rangeText = rangeText.Remove(rangeText.LastIndexOf(columnSeparator)) + rowSeparator;
            }

            rowIndex++;
        }

        // The final row separator is removed. For example, "a\nb\n" becomes "a\nb". If every row
        // was hidden, rangeText is empty, LastIndexOf gives -1, and the empty text is returned
        // unchanged.
        int lastRowSeparator = rangeText.LastIndexOf(rowSeparator);

        return lastRowSeparator < 0 ? rangeText : rangeText.Remove(lastRowSeparator);
    }
}
