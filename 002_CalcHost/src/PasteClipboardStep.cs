/*
 * Writes text from the Windows clipboard into a sheet range, as one step in a pipe process.
 * ExecuteProcess reads the document, sheet and range bounds from the arguments, selects or creates
 * the sheet through OfficeSession, and resolves the range. It then splits the clipboard text into
 * one flat list of cell strings. The list fills a row-major array, which is written to the range
 * in one setDataArray call. Errors are appended to Log instead of being thrown.
 */
using System;
using System.Collections.Generic;
using System.Linq;

    internal sealed class PasteClipboardStep : AgilityFramework.PipeManager.PipeProcessStep
    {
        private string documentName;
        private string sheetName;
        private string rangeStart;
        private string rangeEnd;
        private OfficeSession session;

        public PasteClipboardStep()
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

                int iCellsInLine;
                int iPasteCells;
                global::System.String[] sSpreadSplit;
                int iCellCol;
                int iCellsRow;
                global::System.Collections.Generic.List<uno.Any[]> cellListValues;
                uno.Any[] cellValues;
                // With no end cell, the start cell alone forms a one-cell range.
                string sRange = (!string.IsNullOrEmpty(this.rangeEnd)) ? this.rangeStart + StringTable.GetString(1622784998) + this.rangeEnd : this.rangeStart;

                this.session.currentRange = this.session.currentSheet.getCellRangeByName(sRange);
                unoidl.com.sun.star.table.CellRangeAddress cellRangeAddress = ((unoidl.com.sun.star.sheet.XCellRangeAddressable)this.session.currentRange).getRangeAddress();

                string sClipboard = System.Windows.Clipboard.GetText();
                int iCellCol_ini = 0;
                // Both spans are end minus start. For A1:C2 they give 2 and 1, so the loops below
                // run over 3 columns and 2 rows.
                iCellsInLine = cellRangeAddress.EndColumn - cellRangeAddress.StartColumn;
                var iLines = cellRangeAddress.EndRow - cellRangeAddress.StartRow;

                // Newlines are replaced by a table string, and the result is split on a second
                // table string with empty pieces dropped. Cell values therefore flow in one
                // sequence across clipboard rows.
                sSpreadSplit = System.Text.RegularExpressions.Regex.Replace(sClipboard, global::System.Environment.NewLine, StringTable.GetString(1622785851)).Split(new string[] { StringTable.GetString(1622784209) }, StringSplitOptions.RemoveEmptyEntries);
                int iAvailableCells = sSpreadSplit.Count();
                iPasteCells = 0;
                cellListValues = new System.Collections.Generic.List<uno.Any[]>();

                for (iCellsRow = 0; iCellsRow <= iLines; iCellsRow++)
                {
                    // Each row array has one slot per range column. Slots left unfilled keep the
                    // default uno.Any.
                    cellValues = new uno.Any[iCellsInLine + 1];

                    for (iCellCol = iCellCol_ini; iCellCol <= iCellsInLine; iCellCol++)
                    {
                        // Once the clipboard pieces run out, the inner loop stops. Later rows are
                        // still added with every slot left at the default.
                        if (iPasteCells >= iAvailableCells)
                        {
                            break;
                        }
                        // A piece such as "3.5" is stored as a number and "abc" as text, so
                        // numeric clipboard text arrives as numeric cells.
                        cellValues[iCellCol] = double.TryParse(sSpreadSplit[iPasteCells], out double number) ? new uno.Any(Convert.ToDouble(sSpreadSplit[iPasteCells])) : new uno.Any(sSpreadSplit[iPasteCells]);
                        iPasteCells++;
                    }

                    cellListValues.Add(cellValues);
                }

                ((unoidl.com.sun.star.sheet.XCellRangeData)this.session.currentRange).setDataArray(cellListValues.ToArray());

                IsSuccess = true;
            }
            catch (Exception ex)
            {
                Log = Log + ex.Message.ToString();
            }
        }
    }
