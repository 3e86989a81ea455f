using AgilityFramework;
using PipeManager = AgilityFramework.PipeManager;

using System;
using System.Collections.Generic;
using System.Linq;

using uno;
using unoidl.com.sun.star.sheet;
using unoidl.com.sun.star.table;

/// <summary>
/// Proporciona mecanismos para exportar un rango desde documento LibreOffice Calc al Windows Clipboard.
/// </summary>
sealed class ClipboardRangeCopyStep : PipeManager.PipeProcessStep
{
    string _filePath;
    string _sheetName;

    string _range;
    string _cell;

    string _dataType;

    OfficeSession _calc;

    public ClipboardRangeCopyStep()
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
            _cell = parameters["cell"];

            _dataType = parameters["dataType"];

            _calc = SingletonHelper<OfficeSession>.Instance;
            _calc.SelectOrCreateSheet(_filePath, _sheetName, true);

            // An empty cell parameter means range already names the whole area; otherwise the two
            // corners are joined, as "A1" and "C3" giving "A1:C3".
            string rangeName = !string.IsNullOrEmpty(_cell) ? _range + ":" + _cell : _range;

            ExportToClipboard(rangeName);

            // The clipboard is written only after the text is fully built, so a failure while
            // reading cells leaves the previous clipboard content untouched.
            System.Windows.Clipboard.Clear();
            System.Windows.Clipboard.SetText(DataResponse);

            IsSuccess = true;

        }
        catch (Exception ex)
        {
            Log += ex.Message.ToString();
        }
    }

    /// <summary>
    /// Recorre las celdas del rango en forma matricial anidando los valores por tabulaciones y saltos de línea.
    /// </summary>
    /// <param name="rangeName">Nombre del rango de celdas</param>
    private void ExportToClipboard(string rangeName)
    {
       
        DataResponse = string.Empty;

        CellRangeAddress tRangeAddress;
        int rowIndex;
        string tab;

        string newLine = Environment.NewLine;
        tab = "\t";

        _calc.currentRange = _calc.currentSheet.getCellRangeByName(rangeName);
        tRangeAddress = (_calc.currentRange as XCellRangeAddressable).getRangeAddress();

        // Re-fetching the range by position gives a range object built from the resolved address,
        // whatever form the name took.
        _calc.currentRange = _calc.currentSheet.getCellRangeByPosition(tRangeAddress.StartColumn, tRangeAddress.StartRow, tRangeAddress.EndColumn, tRangeAddress.EndRow);

        XCellRangeData cellData = _calc.currentRange as XCellRangeData;

        // Row visibility must be loaded before the loop, because IsRowVisible is queried per row
        // inside it.
        _calc.LoadRowsOfRange();

        rowIndex = 0;
        foreach (Any[] valueTable in cellData.getDataArray())
        {
            foreach (Any value in valueTable)
            {

                DataResponse += "";

                switch (_dataType)
                {
                    case "String":
                        // With the String data type, cells in hidden rows add nothing but their
                        // tab, so the column count of each line stays the same.
                        if (_calc.IsRowVisible(rowIndex))
                        {
                            DataResponse += string.Format("{0}", value.Value);
                        }
                        break;
                    default:
                        DataResponse += string.Format("{0}", value.Value);
                        break;
                }

                DataResponse += tab;


            }

            //- remover la útlima tabulación y colocar un salto de línea
            DataResponse = DataResponse.Remove(DataResponse.LastIndexOf(tab)) + newLine;
 
            // rowIndex counts rows relative to the start of the range, which is the index
            // IsRowVisible receives.
            rowIndex++;

        }
    }
}
