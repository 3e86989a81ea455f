/*
 * Creates a new text table with a given number of rows and columns, inserts it into a document and
 * names it, as one step in a pipe process. ExecuteProcess reads compName, tableName, cols and rows
 * from the parameter dictionary and opens the document through the shared OfficeSession instance
 * before building the table. Failures are appended to Log instead of being thrown.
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
using unoidl.com.sun.star.lang;
using unoidl.com.sun.star.sheet;
using unoidl.com.sun.star.text;
using unoidl.com.sun.star.uno;
using unoidl.com.sun.star.util;

internal sealed class TableInserter : PipeProcessStep
{
    private string componentName;

    private string tableName;

    private int columnCount;

    private int rowCount;

    private OfficeSession documentManager = null;

    public TableInserter()
    {
        documentManager = null;
    }

    public override void ExecuteProcess(Dictionary<string, string> parameters)
    {
        try
        {
            if (parameters == null || parameters.Count() == 0)
            {
                throw new ArgumentNullException("Error: Se esta enviando un parámetro null");
            }

            componentName = parameters["compName"];
            tableName = parameters["tableName"];
            // Convert.ToInt32 throws on non-numeric text; the exception reaches the catch, so
            // IsSuccess is not set by this step.
            columnCount = Convert.ToInt32(parameters["cols"]);
            rowCount = Convert.ToInt32(parameters["rows"]);

            documentManager = SingletonHelper<OfficeSession>.Instance;

            documentManager.OpenDocument(this.componentName, true);
            XTextTable table = (XTextTable)((XMultiServiceFactory)documentManager.activeDocument).createInstance("com.sun.star.text.TextTable");
            // The table is initialized before insertion; initialize takes rows first, then
            // columns.
            table.initialize(this.rowCount, this.columnCount);
            XTextCursor cursor = documentManager.activeDocument.getText().createTextCursor();
            // With absorb set to false the table is inserted at the cursor without replacing text.
            // The name set next is the one TableCellWriter looks up with getByName.
            documentManager.activeDocument.getText().insertTextContent(cursor, table, false);
            ((XNamed)table).setName(this.tableName);

            base.IsSuccess = true;
        }
        catch (System.Exception ex)
        {
            base.Log = base.Log + ex.Message;
        }
    }
}
