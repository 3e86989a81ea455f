/*
 * Applies a one-condition filter to a single column of a sheet, running down to that column's last
 * filled row. ExecuteProcess reads the document, sheet, column, value and operator from the
 * argument dictionary, and selects or creates the sheet through the shared OfficeSession.
 * GetLastRowText finds the end row with two helpers. GetUsedRowCount bounds the rows to scan, and
 * GetLastFilledRow finds the last one with content. ExecuteProcess then builds a filter descriptor
 * holding one field, fills in the value and operator, and runs the filter on the range. Exceptions
 * are appended to Log, and IsSuccess stays false.
 */
using System;
using System.Collections.Generic;
using System.Linq;

    internal sealed class FilterRangeStep : AgilityFramework.PipeManager.PipeProcessStep
    {
        private string documentName;
        private string sheetName;
        private string filterColumn;
        private string filterValue;
        private string filterOperation;
        private OfficeSession session;

        public FilterRangeStep()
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
                this.filterColumn = pStructArgs[StringTable.GetString(1622784036)];
                this.filterValue = pStructArgs[StringTable.GetString(1622784081)];
                this.filterOperation = pStructArgs[StringTable.GetString(1622784077)];

                this.session = AgilityFramework.SingletonHelper<OfficeSession>.Instance;
                this.session.SelectOrCreateSheet(this.documentName, this.sheetName, true);

                // The column letters of the argument are kept, so "AB" and "AB2" both give "AB" and
                // the end cell lands in that column.
                string sCalculatedColumn = filterColumn.TrimEnd("0123456789".ToCharArray());
                // GetLastRowText repoints session.currentRange at a whole-column scan range, so
                // currentRange is set again afterwards before filtering.
                string sEndCell = sCalculatedColumn + GetLastRowText(filterColumn).ToString();
                // A bare column uses a different separator string than a column given with its row,
                // so the range text is built two ways here.
                string sRange = (sCalculatedColumn == filterColumn) ? filterColumn + StringTable.GetString(1622784114) + sEndCell : filterColumn + StringTable.GetString(1622784998) + sEndCell;

                this.session.currentRange = this.session.currentSheet.getCellRangeByName(sRange);
                unoidl.com.sun.star.sheet.XSheetFilterable xFilterable = (unoidl.com.sun.star.sheet.XSheetFilterable)this.session.currentRange;
                // Passing true asks for an empty descriptor, so only the field set below takes
                // part in the filter.
                unoidl.com.sun.star.sheet.XSheetFilterDescriptor xFilterDescriptor = xFilterable.createFilterDescriptor(true);

                double result;
                // The single field keeps its default Field index of 0, which is the range's first
                // column. Here that is the filter column itself.
                unoidl.com.sun.star.sheet.TableFilterField[] filterArray = new unoidl.com.sun.star.sheet.TableFilterField[1];
                filterArray[0] = new unoidl.com.sun.star.sheet.TableFilterField();

                // A value that parses as a double, such as "12.5", is compared as a number.
                // Anything else, such as "abc", is compared as text.
                if (double.TryParse(this.filterValue, out result))
                {
                    filterArray[0].IsNumeric = true;
                    filterArray[0].NumericValue = Convert.ToDouble(this.filterValue);
                }
                else
                {
                    filterArray[0].IsNumeric = false;
                    filterArray[0].StringValue = this.filterValue;
                }

                // Matching is by exact string. An operation that matches none of the cases falls
                // to EMPTY, the same operator as one explicit case.
                switch (this.filterOperation)
                {
                    case var operation when operation == StringTable.GetString(1622784107): filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.BOTTOM_PERCENT; break;
                    case var operation when operation == StringTable.GetString(1622784412): filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.BOTTOM_VALUES; break;
                    case var operation when operation == StringTable.GetString(1622784384): filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.EMPTY; break;
                    case var operation when operation == StringTable.GetString(1622784444): filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.EQUAL; break;
                    case var operation when operation == StringTable.GetString(1622784424): filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.GREATER; break;
                    case var operation when operation == StringTable.GetString(1622784474): filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.GREATER_EQUAL; break;
                    case var operation when operation == StringTable.GetString(1622784462): filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.LESS; break;
                    case var operation when operation == StringTable.GetString(1622784453): filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.LESS_EQUAL; break;
                    case var operation when operation == StringTable.GetString(1622784490): filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.NOT_EMPTY; break;
                    case var operation when operation == StringTable.GetString(1622784282): filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.NOT_EQUAL; break;
                    case var operation when operation == StringTable.GetString(1622784266): filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.TOP_PERCENT; break;
                    case var operation when operation == StringTable.GetString(1622784312): filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.TOP_VALUES; break;
                    default: filterArray[0].Operator = unoidl.com.sun.star.sheet.FilterOperator.EMPTY; break;
                }

                xFilterDescriptor.setFilterFields(filterArray);
                ((unoidl.com.sun.star.beans.XPropertySet)xFilterDescriptor).setPropertyValue(StringTable.GetString(1622784297), new uno.Any(true));
                // Filtering acts on session.currentRange. Rows of the range whose cell fails the
                // condition are hidden.
                xFilterable.filter(xFilterDescriptor);

                IsSuccess = true;
            }
            catch (Exception ex)
            {
                Log = Log + ex.Message.ToString();
            }
        }

        /// <summary>
        /// Returns the last filled row of the given column as text, or an empty string when the
        /// computed number matches a table string. It changes session.currentRange as a side
        /// effect.
        /// </summary>
        private string GetLastRowText(string pCellColumn)
        {
            String sCalculatedRow = string.Empty;
            // Builds a range text from the column twice plus table strings. Only its start and end
            // columns are used below.
            session.currentRange = session.currentSheet.getCellRangeByName(pCellColumn + StringTable.GetString(1622784114) + pCellColumn + StringTable.GetString(1622784338));

            unoidl.com.sun.star.sheet.XCellRangeAddressable xCellAddr = (unoidl.com.sun.star.sheet.XCellRangeAddressable)session.currentRange;
            unoidl.com.sun.star.table.CellRangeAddress cellRangeAddress = xCellAddr.getRangeAddress();
            int iGridRowCount = GetUsedRowCount();
            // Spans row 0 to iGridRowCount. getCellRangeByPosition treats the end row as
            // inclusive, so a count of 10 scans 11 rows.
            session.currentRange = session.currentSheet.getCellRangeByPosition(cellRangeAddress.StartColumn, 0, cellRangeAddress.EndColumn, iGridRowCount);

            sCalculatedRow = GetLastFilledRow().ToString();
            // When the number matches the table string, the empty result leaves ExecuteProcess's
            // end cell as the bare column letters.
            sCalculatedRow = (!(sCalculatedRow == StringTable.GetString(1622784616))) ? sCalculatedRow : string.Empty;

            return sCalculatedRow;
        }

        /// <summary>
        /// Returns a 1-based row number for the last row with any non-blank cell, or 0 when no row
        /// has content. For example, content at indices 0 and 4 gives 5.
        /// </summary>
        private int GetLastFilledRow()
        {
            unoidl.com.sun.star.sheet.XCellRangeData xCellRangeData = (unoidl.com.sun.star.sheet.XCellRangeData)session.currentRange;
            uno.Any[][] cellData = xCellRangeData.getDataArray();
            int iMaxRow = -1;
            int iRowCount = 0;

            foreach (var row in cellData)
            {
                foreach (uno.Any value in row)
                {
                    // Whitespace-only cells count as blank, because each value is trimmed before
                    // it is compared with the empty string.
                    if (value.Value.ToString().Trim() != string.Empty)
                    {
                        iMaxRow = iRowCount;
                    }
                }
                iRowCount++;
            }

            // No hit leaves iMaxRow at -1, which returns 0.
            return (iMaxRow == -1) ? 0 : iMaxRow + 1;
        }

        /// <summary>
        /// Counts the rows of a sheet cursor after gotoEndOfUsedArea(true) extends it to the end of
        /// the used area.
        /// </summary>
        private int GetUsedRowCount()
        {
            unoidl.com.sun.star.sheet.XSheetCellCursor usedArea = session.currentSheet.createCursor();
            unoidl.com.sun.star.sheet.XUsedAreaCursor xUsedArea = (unoidl.com.sun.star.sheet.XUsedAreaCursor)usedArea;
            xUsedArea.gotoEndOfUsedArea(true);
            unoidl.com.sun.star.container.XIndexAccess rowsInArea = ((unoidl.com.sun.star.table.XColumnRowRange)xUsedArea).getRows();
            return rowsInArea.getCount();
        }
    }
