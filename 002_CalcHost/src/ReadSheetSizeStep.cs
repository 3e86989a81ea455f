/*
 * Reports how far data extends in a Calc sheet and stores the result as text in DataResponse.
 * Which parameters are filled decides the query. Range plus cell counts rows up to the last
 * non-blank one within that span. Range alone is treated as a column and counted against the
 * sheet's used area. With neither, the row count of the used area is returned. Both range-based
 * queries set currentRange and then share getLastFilledRow, and they turn a zero result into an
 * empty string.
 */
using AgilityFramework;
using PipeManager = AgilityFramework.PipeManager;

using System;
using System.Collections.Generic;

using System.Linq;
using uno;
using unoidl.com.sun.star.container;
using unoidl.com.sun.star.sheet;
using unoidl.com.sun.star.table;

/// <summary>
/// Proporciona mecanismos para obtener el tamaño de un documento LibreOffice Calc.
/// </summary>
sealed class ReadSheetSizeStep : PipeManager.PipeProcessStep
{
    string _filePath;
    string _sheetName;

    string _range;
    string _cell;
    OfficeSession _calc;

    public ReadSheetSizeStep()
    {
        _calc = null;
    }


    public override void ExecuteProcess(Dictionary<string, string> parameters)
    {
        try 
        { 
            if (parameters is null || parameters.Count() == 0)
            {
                throw new ArgumentNullException("Parametros de entrada no válidos");
            }

            _filePath = parameters["filePath"];
            _sheetName = parameters["sheetName"];
            _range = parameters["range"];
            _cell= parameters["cell"];

            _calc = SingletonHelper<OfficeSession>.Instance;
            _calc.SelectOrCreateSheet(_filePath, _sheetName, true);

            // Both parameters present gives a bounded range, and only range present gives a column
            // reference. The check order matters: a cell without a range falls through to the
            // used-area count.
            if (!String.IsNullOrEmpty(_range) && !String.IsNullOrEmpty(_cell))
            {
                DataResponse = getSheetSize(_range, _cell);

            }
            else if (!String.IsNullOrEmpty(_range))
            {
                DataResponse = getSheetSize(_range).ToString();

            }
            else
            {
                DataResponse = getSheetRows().ToString();
            }

            IsSuccess = true;

        }
        catch (Exception ex)
        {
            Log += ex.Message.ToString();
        }

    }

    /// <summary>
    /// Método que obtiene el número de la última fila con información dentro del rango indicado.
    /// </summary>
    /// <param name="startCell">Celda inicial del rango</param>
    /// <param name="endCell">Celda final del rango</param>
    /// <returns>Conteo de filas.</returns>
    private string getSheetSize(string startCell, string endCell)
    {
        string result = string.Empty;

        // The span is rebuilt from its numeric bounds, so the data array starts at the range's
        // first row. The result therefore counts rows from that start, not from the top of the
        // sheet.
        _calc.currentRange = _calc.currentSheet.getCellRangeByName(startCell + ":" + endCell);

        CellRangeAddress tRangeAddress = (_calc.currentRange as XCellRangeAddressable).getRangeAddress();

        _calc.currentRange = _calc.currentSheet.getCellRangeByPosition(tRangeAddress.StartColumn, tRangeAddress.StartRow, tRangeAddress.EndColumn, tRangeAddress.EndRow);

        result = getLastFilledRow().ToString();
        // A range with no non-blank cell gives an empty string, not "0".
        result = result == "0" ? string.Empty : result;


        return result;
    }

    private string getSheetSize(string column)
    {
        string result = string.Empty;

        // The column text is expanded into a full-height reference, such as "B" becoming
        // B1:B1048576. This is done only to read its column bounds, and the row bounds are
        // replaced on the next lines.
        _calc.currentRange = _calc.currentSheet.getCellRangeByName(column + "1:" + column +"1048576");

        CellRangeAddress tRangeAddress = (_calc.currentRange as XCellRangeAddressable).getRangeAddress();

        int rows = getSheetRows();
        // The rows are narrowed to 0 through the used-area row count. Since the end index is
        // inclusive, this covers that many rows plus one, which keeps the data array small and
        // still reaches the end of the used area.
        _calc.currentRange = _calc.currentSheet.getCellRangeByPosition(tRangeAddress.StartColumn, 0, tRangeAddress.EndColumn, rows);

        //- Retorna la última fila con información del rango, a partir de la fila 0.
        result = getLastFilledRow().ToString();
        result = result == "0" ? string.Empty : result;

        return result;
    }


    private int getSheetRows()
    {
        // The cursor is widened to the end of the used area, and its row count is returned.
        XUsedAreaCursor xUsedAreaCursor = _calc.currentSheet.createCursor() as XUsedAreaCursor;
        xUsedAreaCursor.gotoEndOfUsedArea(true);

        return (xUsedAreaCursor as XColumnRowRange).getRows().getCount();
    }


    /// <summary>
    /// Returns the 1-based position, relative to the start of currentRange, of the last row that
    /// has any non-blank cell. For example, if the only values are in data rows 0 and 3, lastRow
    /// ends at 3 and 4 is returned. Blank rows between filled rows do not stop the scan.
    /// </summary>
    private int getLastFilledRow()
    {
        XCellRangeData cellData = _calc.currentRange as XCellRangeData;

        int lastRow = -1;


        int rowIndex = 0;

        foreach (Any[] valueTable in cellData.getDataArray())
        {
            foreach (Any value in valueTable)
            {
                // The value's text is trimmed, so whitespace-only cells count as blank in the same
                // way as empty ones.
                if ((value.Value).ToString().Trim() != string.Empty)
                {
                    lastRow = rowIndex;
                }

            }
            rowIndex++;


        }

        // No non-blank value leaves lastRow at -1, and that case returns 0.
        if (lastRow == -1){ return 0; }

        return lastRow + 1;

    }

}
