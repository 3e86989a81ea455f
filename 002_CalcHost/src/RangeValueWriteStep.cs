/*
 * Writes input text into a Calc range and then formats that range. ExecuteProcess resolves the
 * range and computes its size. It then fills a row-major array of Any in one of two modes. "LINE"
 * mode spreads semicolon-separated values cell by cell, and any other mode repeats the whole input
 * in every cell. The array is written with a single setDataArray call. After that, number format,
 * borders, alignment, font colour and fill colour are applied in sequence to the same
 * currentRange. Formatting always runs after the data write, and the border step runs even when no
 * border options are given.
 */
using AgilityFramework;
using PipeManager = AgilityFramework.PipeManager;

using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Media;

using uno;
using unoidl.com.sun.star.beans;
using unoidl.com.sun.star.sheet;
using unoidl.com.sun.star.table;
using unoidl.com.sun.star.util;

/// <summary>
/// Proporciona mecanismos para exportar los elementos del String de entrada a un spreadsheet por filas y columnas del rango destino.
/// </summary>
sealed class RangeValueWriteStep : PipeManager.PipeProcessStep
{
    string _filePath;
    string _sheetName;

    string _range;
    string _cell;
    /// <summary>
    /// CellValue holds the raw "params" text, either as a semicolon list or as a single value,
    /// depending on lineType.
    /// </summary>
    public string CellValue;

    // Formato
    string _dataType;

    string _lineType;

    string _numberFormat;

    string _border_Color;
    string _border_Direction;
    string _color_Font;

    string _color_Fill;

    string _horizontalAlignment;

    OfficeSession _calc;

    public RangeValueWriteStep()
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
            CellValue = parameters["params"];

            _dataType = parameters["dataType"];

            _lineType = parameters["lineType"];

            _numberFormat = parameters["numberFormat"];

            _border_Color = parameters["border_Color"];
            _border_Direction = parameters["border_Direction"];
            _color_Font= parameters["color_Font"];
          
            _color_Fill = parameters["color_Fill"];

            // The alignment name ("CENTER", "LEFT" or "RIGHT") is read from the "border_Width"
            // key.
            _horizontalAlignment = parameters["border_Width"];


            _calc =SingletonHelper<OfficeSession>.Instance;           
            _calc.SelectOrCreateSheet(_filePath, _sheetName, true);

            int valueCount;
            string[] values;

            int rows;

            int cols;

            string rangeName = !string.IsNullOrEmpty(_cell) ? _range + ":" + _cell : _range;

            List<Any[]> wholeArray = new List<Any[]>();

            // Unlike the read steps, the range is used as resolved by name, without being rebuilt
            // from its bounds.
            _calc.currentRange = _calc.currentSheet.getCellRangeByName(rangeName);
            CellRangeAddress tRangeAddress = (_calc.currentRange as XCellRangeAddressable).getRangeAddress();

            _calc.LoadRowsOfRange();

            // cols and rows are end minus start, so they are one less than the actual counts. This
            // is why the loops run with <= and each row array has cols + 1 slots. For example,
            // A1:C2 gives cols 2 and rows 1, which builds 2 arrays of 3 cells each and matches the
            // shape that setDataArray needs.
            cols = tRangeAddress.EndColumn - tRangeAddress.StartColumn;
            rows = tRangeAddress.EndRow - tRangeAddress.StartRow;

            // Selecionar por linha ou global
            if (_lineType == "LINE")
            {
                // Empty entries are dropped, so "1;;2" yields two values and not three. The values
                // then fill the range left to right and top to bottom.
                valueCount = CellValue.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Count();

                int current = 0;

                values = CellValue.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

                for (int r = 0; r <= rows; r++)
                {
                    Any[] oArray = new Any[cols + 1];
                    for (int c = 0; c <= cols; c++)
                    {

                        // Once the values are used up, the rest of this row and every later row
                        // keep the default Any in their slots.
                        if (current >= valueCount){break;}

                        switch (_dataType)
                        {
                            case "String":
                                {
                                    // A hidden row's cell is skipped, but current still advances
                                    // at the end of the loop. The value meant for that cell is
                                    // therefore used up and not carried over. For example, with
                                    // values a;b;c;d in a 2×2 range whose first row is hidden,
                                    // only c and d are written, to the second row.
                                    if (_calc.IsRowVisible(r))
                                    {
                                        oArray[c] = double.TryParse(values[current], out double result) ? new Any(Convert.ToDouble(values[current])) : new Any(values[current]);

                                    }
                                    break;
                                }

                            default:
                                {
                                    oArray[c] = double.TryParse(values[current], out double result) ? new Any(Convert.ToDouble(values[current])) : new Any(values[current]);
                                    break;
                                }
                        }


                        current++;
                       
                    }
                    wholeArray.Add(oArray);
                }
                (_calc.currentRange as XCellRangeData).setDataArray(wholeArray.ToArray());
            }
            else
            {

                // Any lineType other than "LINE" writes the same CellValue into every cell. In
                // "String" mode, hidden rows are skipped.
                for (int r = 0; r <= rows; r++)
                {

                    
                    Any[] oArray = new Any[cols + 1];
                    for (int c = 0; c <= cols; c++)
                    {
                        switch (_dataType)
                        {
                            case "String":

                                if (_calc.IsRowVisible(r))
                                {
                                    oArray[c] = double.TryParse(CellValue, out double result) ? new Any(Convert.ToDouble(CellValue)) : new Any(CellValue);
                                }
                                break;
                            default:
                                oArray[c] = double.TryParse(CellValue, out double result1) ? new Any(Convert.ToDouble(CellValue)) : new Any(CellValue);
                                break;

                        }
 
                    }
                    wholeArray.Add(oArray);
                }
                (_calc.currentRange as XCellRangeData).setDataArray(wholeArray.ToArray());
            }


            //- NumberFormat
            manageItemNumberFormat();
            //- Borders
            manageItemBorderStyle();

            //- FontColor
            manageItemFontColor();

            //- Horizontal Alignment
            manageItemHorizontalAlignment();

            //- CellFillColor
            manageItemFillColor();

            IsSuccess = true;

        }
        catch (Exception ex)
        {
            Log += ex.Message.ToString();
        }

    }

    /// <summary>
    /// Runs only when a format code is given. The code is looked up or registered in the document's
    /// number formats, and the range is then pointed at its key.
    /// </summary>
    private void manageItemNumberFormat()
    {
        if (!string.IsNullOrWhiteSpace(_numberFormat))
        {
            XNumberFormats oNumbers = (_calc.currentDocument as XNumberFormatsSupplier).getNumberFormats();
            unoidl.com.sun.star.lang.Locale locale = new unoidl.com.sun.star.lang.Locale("us", "US", string.Empty);
            // A format code the document already holds is looked up, since addNew refuses it; any
            // other is registered by addNew. Either way the range then refers to its key.
            int nKey = oNumbers.queryKey(_numberFormat, locale, false);
            if (nKey == -1) { nKey = oNumbers.addNew(_numberFormat, locale); }

            (_calc.currentRange as XPropertySet).setPropertyValue("NumberFormat", new Any(nKey));
        }
    }

    private void manageItemBorderStyle()
    {
        // The line colour comes from border_Color. If that value is empty, the helper returns 0,
        // which gives black lines.
        var threePtBorderLine = new BorderLine();
        threePtBorderLine.Color = GetSystemColorLongFromARGB(_border_Color);
        threePtBorderLine.InnerLineWidth = threePtBorderLine.LineDistance = 0;
        threePtBorderLine.OuterLineWidth = 60; //1/100

        TableBorder cellBorder = new TableBorder();
        XPropertySet properties = (XPropertySet)_calc.currentRange;


        // Every side and every inner line gets the same BorderLine. The Is...Valid flags set below
        // decide which of these lines Calc actually applies.
        cellBorder.RightLine = cellBorder.LeftLine = cellBorder.BottomLine = cellBorder.TopLine = threePtBorderLine;
        cellBorder.HorizontalLine = cellBorder.VerticalLine = threePtBorderLine;


        // The value of Convert.ToInt32 for a null string is 0. That value, and any number outside
        // 1–6, matches no case, so every Is...Valid flag stays false and no line is applied.
        // Non-numeric text throws, which skips the remaining formatting steps.
        switch (System.Convert.ToInt32(_border_Direction))
        {
            case 1: // Bottom
                cellBorder.IsBottomLineValid = true;
                cellBorder.IsRightLineValid = cellBorder.IsLeftLineValid = cellBorder.IsTopLineValid = false;
                cellBorder.IsHorizontalLineValid = cellBorder.IsVerticalLineValid = false;
                break;
            case 2: // Top
                cellBorder.IsTopLineValid = true;
                cellBorder.IsRightLineValid = cellBorder.IsLeftLineValid = cellBorder.IsBottomLineValid = false;
                cellBorder.IsHorizontalLineValid = cellBorder.IsVerticalLineValid = false;
                break;
            case 3: // Left
                cellBorder.IsLeftLineValid = true;
                cellBorder.IsRightLineValid = cellBorder.IsTopLineValid = cellBorder.IsBottomLineValid = false;
                cellBorder.IsHorizontalLineValid = cellBorder.IsVerticalLineValid = false;
                break;
            case 4: // Right
                cellBorder.IsRightLineValid = true;
                cellBorder.IsLeftLineValid = cellBorder.IsTopLineValid = cellBorder.IsBottomLineValid = false;
                cellBorder.IsHorizontalLineValid = cellBorder.IsVerticalLineValid = false;
                break;
            case 5: // Outline
                cellBorder.IsLeftLineValid = true;
                cellBorder.IsTopLineValid = true;
                cellBorder.IsBottomLineValid = true;
                cellBorder.IsRightLineValid = true;
                cellBorder.IsHorizontalLineValid = false;
                cellBorder.IsVerticalLineValid = false;
                break;
            case 6: // All
                cellBorder.IsLeftLineValid = true;
                cellBorder.IsTopLineValid = true;
                cellBorder.IsBottomLineValid = true;
                cellBorder.IsRightLineValid = true;
                cellBorder.IsHorizontalLineValid = true;
                cellBorder.IsVerticalLineValid = true;
                break;
        }

        properties.setPropertyValue("TableBorder", new Any(typeof(TableBorder), cellBorder));

    }

    /// <summary>
    /// Sets the font colour only when color_Font is non-empty. The hex text is converted the same
    /// way as for borders.
    /// </summary>
    private void manageItemFontColor()
    {
        if (!string.IsNullOrEmpty(_color_Font))
        {
            (_calc.currentRange as XPropertySet).setPropertyValue("CharColor", new Any(GetSystemColorLongFromARGB(_color_Font)));
        }
    }

    /// <summary>
    /// Sets the cell background only when color_Fill is non-empty.
    /// </summary>
    private void manageItemFillColor()
    {
        if (!string.IsNullOrEmpty(_color_Fill))
        {
            (_calc.currentRange as XPropertySet).setPropertyValue("CellBackColor", new Any(GetSystemColorLongFromARGB(_color_Fill)));
        }
    }

    /// <summary>
    /// Values other than "CENTER", "LEFT" or "RIGHT", including empty, leave the range's alignment
    /// unchanged.
    /// </summary>
    private void manageItemHorizontalAlignment()
    {
        XPropertySet xPropertySet = _calc.currentRange as XPropertySet;

        switch (_horizontalAlignment)
        {
            case "CENTER":
                xPropertySet.setPropertyValue("HoriJustify", new Any((int)CellHoriJustify.CENTER));
                break;
            case "LEFT":
                xPropertySet.setPropertyValue("HoriJustify", new Any((int)CellHoriJustify.LEFT));
                break;
            case "RIGHT":
                xPropertySet.setPropertyValue("HoriJustify", new Any((int)CellHoriJustify.RIGHT));
                break;
        }
     
    }

    /// <summary>
    /// Expects "#RRGGBB" text and skips the first character. Red and green are taken from two hex
    /// digits each, and blue from everything after index 5. The bytes are packed B, G, R, 0, which
    /// on a little-endian machine gives 0x00RRGGBB, the form Calc colour properties take. For
    /// example, "#FF8000" yields 255, 128 and 0, which is 16744448. Null or empty input returns 0
    /// (black).
    /// </summary>
    private int GetSystemColorLongFromARGB(string htmlRgb)
    {
        System.Windows.Media.Color colorRGB = System.Windows.Media.Color.FromRgb(0, 0, 0);
        if (!string.IsNullOrEmpty(htmlRgb))
        {
            int r = int.Parse(htmlRgb.Substring(1, 2), NumberStyles.HexNumber);
            int g = int.Parse(htmlRgb.Substring(3, 2), NumberStyles.HexNumber);
            int b = int.Parse(htmlRgb.Substring(5), NumberStyles.HexNumber);

            colorRGB = System.Windows.Media.Color.FromRgb((byte)r, (byte)g, (byte)b);
        }

        return BitConverter.ToInt32(new byte[] { colorRGB.B, colorRGB.G, colorRGB.R, 0 }, 0);

    }
}
