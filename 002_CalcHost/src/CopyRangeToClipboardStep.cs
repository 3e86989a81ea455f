/*
 * Copies a block of spreadsheet cells to the Windows clipboard as plain text, as one step in a
 * pipe process. ExecuteProcess reads the document, sheet and range bounds from the argument
 * dictionary and selects or creates the sheet through the shared OfficeSession singleton.
 * GetSheetCellRange then walks the range row by row, appending each cell to DataResponse, and the
 * finished text replaces the clipboard contents. Any exception, including a missing dictionary
 * key, is appended to Log instead of being thrown, and IsSuccess stays unset.
 */
using System;
using System.Collections.Generic;
using System.Linq;

    /// <summary>
    /// Reads its inputs into fields during ExecuteProcess and keeps the session in a field so that
    /// GetSheetCellRange can use the same sheet.
    /// </summary>
    internal sealed class CopyRangeToClipboardStep : AgilityFramework.PipeManager.PipeProcessStep
    {
        private string documentName;
        private string sheetName;
        private string rangeStart;
        private string rangeEnd;
        private OfficeSession session;

        public CopyRangeToClipboardStep()
        {
            this.session = null;
        }

        public override void ExecuteProcess(Dictionary<string, string> pStructArgs)
        {
            try
            {
                if (pStructArgs == null || pStructArgs.Count() == 0)
                {
                    throw new ArgumentNullException(StringTable.GetString(1622784798));
                }

                this.documentName = pStructArgs[StringTable.GetString(1622784811)];
                this.sheetName = pStructArgs[StringTable.GetString(1622784858)];
                this.rangeStart = pStructArgs[StringTable.GetString(1622784135)];
                this.rangeEnd = pStructArgs[StringTable.GetString(1622784176)];

                this.session = AgilityFramework.SingletonHelper<OfficeSession>.Instance;
                this.session.SelectOrCreateSheet(this.documentName, this.sheetName, true);

                // With no end cell, the start text alone names the range, so a single start cell
                // such as B3 is read as a one-cell block.
                string sRange = (!string.IsNullOrEmpty(this.rangeEnd)) ? this.rangeStart + StringTable.GetString(1622784998) + this.rangeEnd : this.rangeStart;

                // Must run after SelectOrCreateSheet, because it reads session.currentSheet and
                // overwrites session.currentRange.
                GetSheetCellRange(sRange);

                // Clear runs first so that only the new text remains on the clipboard.
                System.Windows.Clipboard.Clear();
                System.Windows.Clipboard.SetText(DataResponse);

                IsSuccess = true;
            }
            catch (Exception ex)
            {
                Log = Log + ex.Message.ToString();
            }
        }

        private void GetSheetCellRange(string sRange)
        {
            string sCarriageReturn = Environment.NewLine;
            string sCellSeparator = StringTable.GetString(1622784209);

            // Resolves the range by name, then rebuilds it from its numeric address. Afterwards
            // session.currentRange is a position-based range over the same cells.
            this.session.currentRange = this.session.currentSheet.getCellRangeByName(sRange);
            unoidl.com.sun.star.sheet.XCellRangeAddressable xCellAddr = (unoidl.com.sun.star.sheet.XCellRangeAddressable)this.session.currentRange;
            unoidl.com.sun.star.table.CellRangeAddress cellRangeAddress = xCellAddr.getRangeAddress();

            this.session.currentRange = this.session.currentSheet.getCellRangeByPosition(cellRangeAddress.StartColumn, cellRangeAddress.StartRow, cellRangeAddress.EndColumn, cellRangeAddress.EndRow);

            unoidl.com.sun.star.sheet.XCellRangeData DataRange = (unoidl.com.sun.star.sheet.XCellRangeData)this.session.currentRange;
            var iLines = 0;

            foreach (var row in DataRange.getDataArray())
            {
                var iCol = 0;
                foreach (var cellValue in row)
                {
                    // Every cell, numeric or text, is formatted from its boxed value and followed
                    // by the separator, so a row of N cells adds N separators.
                    DataResponse += string.Format(StringTable.GetString(1622784241), cellValue.Value, sCellSeparator);
                    iCol++;
                }

                // Cuts the separator that follows the row's last cell and ends the row with
                // Environment.NewLine. Cells in a row are therefore joined by the separator and
                // rows by newlines.
                DataResponse = DataResponse.Remove(DataResponse.LastIndexOf(sCellSeparator)) + sCarriageReturn;
                iLines++;
            }

            unoidl.com.sun.star.sheet.XArrayFormulaRange xArray = (unoidl.com.sun.star.sheet.XArrayFormulaRange)DataRange;

            xArray.setArrayFormula(string.Empty);
        }
    }
