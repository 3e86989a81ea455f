/*
 * Fills an existing named text table in an office document with delimiter-separated values, as one
 * step in a pipe process. ExecuteProcess reads its settings from the parameter dictionary, opens
 * the document through the shared OfficeSession instance, looks the table up by name, then writes
 * the values cell by cell. Failures are appended to Log instead of being thrown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using AgilityFramework;
using AgilityFramework.PipeManager;
using unoidl.com.sun.star.awt.grid;
using unoidl.com.sun.star.beans;
using unoidl.com.sun.star.container;
using unoidl.com.sun.star.frame;
using unoidl.com.sun.star.sheet;
using unoidl.com.sun.star.style;
using unoidl.com.sun.star.table;
using unoidl.com.sun.star.text;
using unoidl.com.sun.star.uno;
using unoidl.com.sun.star.util;

internal sealed class TableCellWriter : PipeProcessStep
{
    private string componentName;

    private string tableName;

    private string delimiter;

    private string data;

    private OfficeSession documentManager = null;

    public TableCellWriter()
    {
        documentManager = null;
    }

    public override void ExecuteProcess(Dictionary<string, string> parameters)
    {
        try
        {
            // A null or empty dictionary is rejected up front; a dictionary missing any of the
            // four keys below throws KeyNotFoundException, which the catch also turns into a Log
            // entry.
            if (parameters == null || parameters.Count() == 0)
            {
                throw new ArgumentNullException("Error: Se esta enviando un parámetro null");
            }

            componentName = parameters["compName"];
            tableName = parameters["tableName"];
            delimiter = parameters["delimiter"];
            data = parameters["data"];

            documentManager = SingletonHelper<OfficeSession>.Instance;

            documentManager.OpenDocument(this.componentName, true);
            XTextTable table = (XTextTable)((XTextTablesSupplier)documentManager.activeComponent).getTextTables().getByName(this.tableName).Value;
            XCellRange cellRange = (XCellRange)table;

            int index;
            int columnCount = ((XIndexAccess)table.getColumns()).getCount();
            int rowCount = ((XIndexAccess)table.getRows()).getCount();
            // Convert.ToChar needs a delimiter string of exactly one character, otherwise it
            // throws. RemoveEmptyEntries drops blanks, so "a;;b" gives two items and later values
            // shift into earlier cells.
            int itemCount = this.data.Split(new[] { Convert.ToChar(this.delimiter) }, StringSplitOptions.RemoveEmptyEntries).Count();

            string[] items = this.data.Split(new[] { Convert.ToChar(this.delimiter) }, StringSplitOptions.RemoveEmptyEntries);
            index = 0;
            // Cells are filled row by row, left to right: for a 2x3 table and "a;b;c;d", row 0
            // gets a, b, c and row 1 gets d. Items beyond rows times columns are ignored.
            for(int row = 0; row < rowCount; row ++)
            {
                for(int column = 0; column < columnCount; column ++)
                {
                    // The break leaves only the inner loop, but every later row breaks at once
                    // too, so no cell past the last item is touched.
                    if(index >= itemCount)
                    {
                        break;
                    }
                    // getCellByPosition takes the column first, then the row.
                    XTextRange resultTextCell = ((XText)cellRange.getCellByPosition(column, row)).createTextCursor().getText();
                    resultTextCell.setString(items[index]);
                    index ++;
                }
            }

            // Reached only after every write succeeds, so any exception leaves IsSuccess unset by
            // this step.
            base.IsSuccess = true;
        }
        catch (System.Exception ex)
        {
            base.Log = base.Log + ex.Message;
        }
    }
}
