using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using AgilityFramework;
using AgilityFramework.PipeManager;
using unoidl.com.sun.star.container;
using unoidl.com.sun.star.frame;
using unoidl.com.sun.star.lang;
using unoidl.com.sun.star.table;
using unoidl.com.sun.star.text;
using Xunit;

/// <summary>
/// Each job is reached as MainWindow.AsyncCallbackAction reaches it: by its "action" value, with the
/// step's previous reply cleared. Results are read back from the in-memory office or the written file.
/// </summary>
public class WriterStepTests
{
    static WriterStepTests()
    {
        PipeCommand commands = SingletonHelper<PipeCommand>.Instance;
    }

    private static PipeProcessStep Run(string action, params string[] keysAndValues)
    {
        var request = new Dictionary<string, string> { { "action", action } };
        for (int i = 0; i < keysAndValues.Length; i += 2)
        {
            request[keysAndValues[i]] = keysAndValues[i + 1];
        }
        PipeProcessStep step = PipeCommand.commands.First(x => x.commandName == request["action"]).step;
        step.IsSuccess = false;
        step.Log = string.Empty;
        step.DataResponse = string.Empty;
        step.ExecuteProcess(request);
        return step;
    }

    private static List<XComponent> Components()
    {
        var desktop = (XDesktop)uno.util.Bootstrap.bootstrap().getServiceManager().createInstance("com.sun.star.frame.Desktop");
        var components = new List<XComponent>();
        XEnumeration enumeration = desktop.getComponents().createEnumeration();
        while (enumeration.hasMoreElements())
        {
            components.Add((XComponent)enumeration.nextElement().Value);
        }
        return components;
    }

    private static XTextDocument Document(string name) => (XTextDocument)Components().Single(component => ((XModel)component).getURL().EndsWith("/" + Uri.EscapeUriString(name)));

    /// <summary>
    /// A new folder with the path of a file named so in it, opened through showPage.
    /// </summary>
    private static string Open(string name)
    {
        string path = Path.Combine(Path.GetTempPath(), "writer-" + Guid.NewGuid().ToString("N"), name);
        Directory.CreateDirectory(Path.GetDirectoryName(path));
        Assert.True(Run("showPage", "parameter", path).IsSuccess);
        return path;
    }

    [Fact]
    public void ShowPageLoadsTheFileOnceAndReusesIt()
    {
        string path = Open("letter with space.odt");

        Assert.True(Run("showPage", "parameter", path).IsSuccess);

        Assert.Single(Components(), component => ((XModel)component).getURL().EndsWith("letter%20with%20space.odt"));
    }

    [Fact]
    public void AppendPageAppendsToTheNamedDocumentLoadingItWhenNotOpen()
    {
        Open("append me.odt");

        Assert.True(Run("appendPage", "command", "append me.odt", "parameter", "first").IsSuccess);
        Assert.True(Run("appendPage", "command", "append me.odt", "parameter", "second").IsSuccess);
        Assert.True(Run("appendPage", "command", "not-open.odt", "parameter", "loaded").IsSuccess);

        Assert.Equal(" first second", Document("append me.odt").getText().getString());
        Assert.Equal(" loaded", Document("not-open.odt").getText().getString());
    }

    [Fact]
    public void SaveWritesPdfOrWriterFormatToThePath()
    {
        string path = Open("save.odt");
        Run("appendPage", "command", "save.odt", "parameter", "body");

        Assert.True(Run("save", "command", "save.odt", "method", "pdf", "parameter", path + ".pdf").IsSuccess);
        Assert.True(Run("save", "command", "save.odt", "method", "", "parameter", "").IsSuccess);

        Assert.Equal(new[] { "writer_pdf_Export", " body" }, File.ReadAllLines(path + ".pdf"));
        Assert.Equal(new[] { "swriter", " body" }, File.ReadAllLines(path));
    }

    [Fact]
    public void CloseSavesClosesAndTerminatesAsSelected()
    {
        string path = Open("close.odt");

        PipeProcessStep step = Run("close", "command", "close.odt", "save", "selected", "parameter", "selected", "method", "");

        Assert.True(step.IsSuccess, step.Log);
        Assert.True(File.Exists(path));
        Assert.DoesNotContain(Components(), component => ((XModel)component).getURL().EndsWith("close.odt"));

        Open("terminate.odt");
        Assert.True(Run("close", "command", "terminate.odt", "save", "", "parameter", "", "method", "selected").IsSuccess);
        Assert.Empty(Components());
        Open("after terminate.odt");
    }

    [Fact]
    public void GoToInsertsANamedTableAndPrintFillsItsCells()
    {
        Open("table.odt");

        PipeProcessStep inserted = Run("goTo", "compName", "table.odt", "tableName", "Prices", "cols", "2", "rows", "2");
        PipeProcessStep printed = Run("print", "compName", "table.odt", "tableName", "Prices", "delimiter", ";", "data", "a;b;c");

        Assert.True(inserted.IsSuccess, inserted.Log);
        Assert.True(printed.IsSuccess, printed.Log);
        var table = (XCellRange)((XTextTablesSupplier)Document("table.odt")).getTextTables().getByName("Prices").Value;
        Assert.Equal(new[] { "a", "b", "c", "" }, new[] { table.getCellByPosition(0, 0), table.getCellByPosition(1, 0), table.getCellByPosition(0, 1), table.getCellByPosition(1, 1) }.Select(cell => ((XText)cell).getString()));
    }

    [Fact]
    public void PrintIntoAMissingTableIsLoggedAndFails()
    {
        Open("no-table.odt");

        PipeProcessStep step = Run("print", "compName", "no-table.odt", "tableName", "Missing", "delimiter", ";", "data", "a");

        Assert.False(step.IsSuccess);
        Assert.Contains("Missing", step.Log);
    }
}
