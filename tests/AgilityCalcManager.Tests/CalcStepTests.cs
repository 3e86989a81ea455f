using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using AgilityFramework;
using AgilityFramework.PipeManager;
using uno;
using unoidl.com.sun.star.beans;
using unoidl.com.sun.star.container;
using unoidl.com.sun.star.frame;
using unoidl.com.sun.star.lang;
using unoidl.com.sun.star.sheet;
using unoidl.com.sun.star.table;
using unoidl.com.sun.star.util;
using Xunit;

/// <summary>
/// Each job is reached as CalcPipeWindow.HandleRequest reaches it: by its registered name, with the
/// step's previous reply cleared. Results are read back from the in-memory office through UNO.
/// </summary>
public class CalcStepTests
{
    static CalcStepTests()
    {
        StepRegistration registration = SingletonHelper<StepRegistration>.Instance;
    }

    private static PipeProcessStep Run(string name, params string[] keysAndValues)
    {
        var request = new Dictionary<string, string>();
        for (int i = 0; i < keysAndValues.Length; i += 2)
        {
            request[keysAndValues[i]] = keysAndValues[i + 1];
        }
        PipeProcessStep step = StepRegistration.Registry.First(x => x.StepName == name).Step;
        step.IsSuccess = false;
        step.Log = string.Empty;
        step.DataResponse = string.Empty;
        step.ExecuteProcess(request);
        return step;
    }

    private static XDesktop Desktop => (XDesktop)uno.util.Bootstrap.bootstrap().getServiceManager().createInstance("com.sun.star.frame.Desktop");

    private static List<XComponent> Components()
    {
        var components = new List<XComponent>();
        XEnumeration enumeration = Desktop.getComponents().createEnumeration();
        while (enumeration.hasMoreElements())
        {
            components.Add((XComponent)enumeration.nextElement().Value);
        }
        return components;
    }

    /// <summary>
    /// A new document whose only sheet gets the name, filled row by row from the cell texts.
    /// </summary>
    private static XSpreadsheet NewSheet(string name, params string[][] rows)
    {
        var document = (XSpreadsheetDocument)((XComponentLoader)Desktop).loadComponentFromURL("private:factory/scalc", "_blank", 0, new PropertyValue[0]);
        var sheet = (XSpreadsheet)((XIndexAccess)document.getSheets()).getByIndex(0).Value;
        ((XNamed)sheet).setName(name);
        for (int row = 0; row < rows.Length; row++)
        {
            for (int column = 0; column < rows[row].Length; column++)
            {
                sheet.getCellByPosition(column, row).setFormula(rows[row][column]);
            }
        }
        return sheet;
    }

    private static string TempPath(string name) => Path.Combine(Path.GetTempPath(), "calc-" + Guid.NewGuid().ToString("N"), name);

    [Fact]
    public void OpenLoadsTheFileOnceAndReusesIt()
    {
        string path = TempPath("book with space.ods");
        Assert.True(Run("O", "FileName", path).IsSuccess);
        Assert.True(Run("O", "FileName", path).IsSuccess);
        Assert.Single(Components(), component => ((XModel)component).getURL().EndsWith("book%20with%20space.ods"));
    }

    [Fact]
    public void SaveAsWritesTheDocumentInExcelFormat()
    {
        NewSheet("SaveAs", new[] { "12", "text" });
        string target = TempPath("saved.xlsx");
        Directory.CreateDirectory(Path.GetDirectoryName(target));

        PipeProcessStep step = Run("1622785517", "filePath", "", "sheetName", "SaveAs", "cell", target);

        Assert.True(step.IsSuccess, step.Log);
        string[] lines = File.ReadAllLines(target);
        Assert.Equal(new[] { "Calc MS Excel 2007 XML", "[SaveAs]", "12\ttext" }, lines);
    }

    [Fact]
    public void CloseSavesToItsOwnFileClosesAndTerminates()
    {
        string path = TempPath("close.ods");
        Directory.CreateDirectory(Path.GetDirectoryName(path));
        Run("O", "FileName", path);
        XDesktop desktop = Desktop;

        PipeProcessStep step = Run("1622785309", "filePath", "close.ods", "sheetName", "", "cells", "True", "rows", "true", "clipboard", "false");

        Assert.True(step.IsSuccess, step.Log);
        Assert.True(File.Exists(path));
        Assert.DoesNotContain(Components(), component => ((XModel)component).getURL().EndsWith("close.ods"));

        NewSheet("Terminate");
        Assert.True(Run("1622785309", "filePath", "", "sheetName", "Terminate", "cells", "", "rows", "", "clipboard", "true").IsSuccess);
        Assert.NotSame(desktop, Desktop);
        Assert.Empty(Components());
        Assert.True(Run("O", "FileName", path).IsSuccess);
    }

    [Fact]
    public void FormulaReadJoinsFormulasOrValuesOfVisibleRows()
    {
        XSpreadsheet sheet = NewSheet("Formulas", new[] { "1", "=A1*2" }, new[] { "hidden", "x" }, new[] { "3", "" });
        ((XPropertySet)((XColumnRowRange)sheet).getRows().getByIndex(1).Value).setPropertyValue("IsVisible", new Any(false));
        string[] keys = { "filePath", "", "sheetName", "Formulas", "range", "A1", "cell", "B3", "rowSeparator", "|", "columnSeparator", "" };

        PipeProcessStep formulas = Run("1622785443", keys.Concat(new[] { "stringFormat", "", "dataType", "" }).ToArray());
        Assert.True(formulas.IsSuccess, formulas.Log);
        Assert.Equal("1\t=A1*2|hidden\tx|3\t", formulas.DataResponse);

        PipeProcessStep values = Run("1622785443", keys.Concat(new[] { "stringFormat", "params", "dataType", "String" }).ToArray());
        Assert.Equal("1\t=A1*2|3\t", values.DataResponse);
    }

    [Fact]
    public void RunScriptCallsTheDocumentMacroWithOneArrayArgument()
    {
        NewSheet("Macro");

        PipeProcessStep step = Run("1622785490", "filePath", "", "sheetName", "Macro", "name_script", "Library", "command", "Main", "flag_with_params", "true", "params", "a,b");

        Assert.True(step.IsSuccess, step.Log);
        var document = (uno.office.SpreadsheetDocument)Components().Single(component => ((XSpreadsheetDocument)component).getSheets().getElementNames().Contains("Macro"));
        Assert.Equal("vnd.sun.star.script:Library$Standard.Main?language=Basic&location=document([a,b])", document.ScriptCalls.Single());
    }

    [Fact]
    public void FindWritesTheOutputIntoCellsEqualToThePhrase()
    {
        XSpreadsheet sheet = NewSheet("Find", new[] { "x", "" }, new[] { "", "xy" }, new[] { "", "x" });
        string[] keys = { "FileName", "", "SheetName", "Find", "RangeName", "A1", "CellName", "B3", "SearchPhrase", "x", "RangeSearchDataFilter", "EXECUTE", "RangeReadDataFilter", "" };

        Assert.Equal("B3", Run("R", keys.Concat(new[] { "SearchAll", "SEARCHONLY", "RangeSearchDataOutput", "" }).ToArray()).DataResponse);
        PipeProcessStep step = Run("R", keys.Concat(new[] { "SearchAll", "", "RangeSearchDataOutput", "found" }).ToArray());

        Assert.True(step.IsSuccess, step.Log);
        Assert.Equal("A1;B3", step.DataResponse);
        Assert.Equal(new[] { "found", "xy", "found" }, new[] { sheet.getCellByPosition(0, 0), sheet.getCellByPosition(1, 1), sheet.getCellByPosition(1, 2) }.Select(cell => cell.getFormula()));
    }

    [Fact]
    public void RangeValueWriteFillsTheCellsOneByOneAndSetsTheNumberFormat()
    {
        XSpreadsheet sheet = NewSheet("Write");
        string[] keys = { "filePath", "", "sheetName", "Write", "cell", "", "params", "1;2;a;4.5", "dataType", "", "lineType", "LINE",
            "numberFormat", "0.00", "border_Color", "", "border_Direction", "6", "color_Font", "", "color_Fill", "", "border_Width", "" };

        Run("1622785331", keys.Concat(new[] { "range", "A1:B2" }).ToArray());
        Run("1622785331", keys.Concat(new[] { "range", "C1" }).ToArray());

        Assert.Equal(new[] { "1", "2", "a", "4.5", "1" }, new[] { sheet.getCellByPosition(0, 0), sheet.getCellByPosition(1, 0), sheet.getCellByPosition(0, 1), sheet.getCellByPosition(1, 1), sheet.getCellByPosition(2, 0) }.Select(cell => cell.getFormula()));
        Assert.IsType<int>(((XPropertySet)sheet.getCellByPosition(1, 1)).getPropertyValue("NumberFormat").Value);
        Assert.Equal(((XPropertySet)sheet.getCellByPosition(1, 1)).getPropertyValue("NumberFormat").Value, ((XPropertySet)sheet.getCellByPosition(2, 0)).getPropertyValue("NumberFormat").Value);
    }

    [Fact]
    public void SetNumberFormatSetsTheStandardFormatOfTheNamedType()
    {
        XSpreadsheet sheet = NewSheet("Format");

        PipeProcessStep step = Run("1622785313", "1622784811", "", "1622784858", "Format", "1622784135", "B2", "1622784176", "", "1622785266", "1622785033");

        Assert.True(step.IsSuccess, step.Log);
        var document = (XNumberFormatsSupplier)Components().Single(component => ((XSpreadsheetDocument)component).getSheets().getElementNames().Contains("Format"));
        int dateFormat = ((XNumberFormatTypes)document.getNumberFormats()).getStandardFormat(2, new Locale());
        Assert.Equal(dateFormat, ((XPropertySet)sheet.getCellByPosition(1, 1)).getPropertyValue("1622785655").Value);
    }

    [Fact]
    public void ReadCellTextGivesTheLastFilledRow()
    {
        NewSheet("Rows", new[] { "a", "" }, new[] { "", "" }, new[] { "b", "" }, new[] { "", "c" });

        Assert.Equal("3", Run("1622785354", "filePath", "", "sheetName", "Rows", "range", "A", "cell", "").DataResponse);
        Assert.Equal("4", Run("1622785354", "filePath", "", "sheetName", "Rows", "range", "A1", "cell", "B4").DataResponse);
        Assert.Equal("4", Run("1622785354", "filePath", "", "sheetName", "Rows", "range", "", "cell", "").DataResponse);

        NewSheet("HeaderOnly", new[] { "a", "b" });
        Assert.Equal("1", Run("1622785354", "filePath", "", "sheetName", "HeaderOnly", "range", "B", "cell", "").DataResponse);
        Assert.Equal("1", Run("1622785354", "filePath", "", "sheetName", "HeaderOnly", "range", "A1", "cell", "B4").DataResponse);
    }

    [Fact]
    public void SheetProtectionProtectsWithThePasswordAndUnprotectsOnlyWithIt()
    {
        NewSheet("Protect");
        string[] keys = { "3%1z.9(838m&530r%9247ozruf$5q$0y%2ro#s$$2,,0ryxou!3262mx87682*.,37873myxo9l", "", "3%1z.9(838m&530r%9247ozruf$5q$0y%2ro#s$$2,,0ryxou!3262mx87682*.,37!7873mr726987330!7838my64765", "Protect" };
        string action = "069/47ox5o#7x1649/4870!3263mx877790046720z5u#l0x-(3%1393q$4%f06976", password = "069/47ox5o#7x164907z090(34t%1q$o93)69s$0r%2p#q$o82%efr464z$2y3r72q&680#7v2-.29-v&.8,2r!4-9%18849z$11s!1569p";

        Assert.True(Run("1622785404", keys.Concat(new[] { action, "069/47ox5o#7x164:10(y-1q#/w$850.7789040461", password, "secret" }).ToArray()).IsSuccess);
        Assert.False(Run("1622785404", keys.Concat(new[] { action, "unprotect", password, "wrong" }).ToArray()).IsSuccess);
        Assert.True(Run("1622785404", keys.Concat(new[] { action, "unprotect", password, "secret" }).ToArray()).IsSuccess);
    }

    [Fact]
    public void DeleteRemovesRowsAndMovesTheRestUp()
    {
        XSpreadsheet sheet = NewSheet("Delete", new[] { "1", "a" }, new[] { "2", "b" }, new[] { "3", "c" });

        PipeProcessStep step = Run("D", "FileName", "", "SheetName", "Delete", "RangeName", "A2", "CellName", "", "CellCondition", "REMOVEROW");

        Assert.True(step.IsSuccess, step.Log);
        Assert.Equal(new[] { "1", "3", "c", "" }, new[] { sheet.getCellByPosition(0, 0), sheet.getCellByPosition(0, 1), sheet.getCellByPosition(1, 1), sheet.getCellByPosition(0, 2) }.Select(cell => cell.getFormula()));
    }

    [Fact]
    public void ApplyFilterWithAnEmptyDescriptorShowsEveryRow()
    {
        XSpreadsheet sheet = NewSheet("Filter", new[] { "1" }, new[] { "2" }, new[] { "3" });
        XIndexAccess rows = ((XColumnRowRange)sheet.getCellRangeByName("A1:A3")).getRows();
        ((XPropertySet)rows.getByIndex(1).Value).setPropertyValue("IsVisible", new Any(false));

        Assert.True(Run("IF", "FileName", "", "SheetName", "Filter").IsSuccess);

        Assert.True((bool)((XPropertySet)rows.getByIndex(1).Value).getPropertyValue("IsVisible").Value);
    }

    [Fact]
    public void CheckCellValueComparesTheSheetVisibility()
    {
        XSpreadsheet sheet = NewSheet("Visible");

        Assert.Equal("1622784061", Run("1622782681", "1622784227", "Visible", "1622784019", "True").DataResponse);
        ((XPropertySet)sheet).setPropertyValue("IsVisible", new Any(false));
        Assert.Equal("1622784001", Run("1622782681", "1622784227", "Visible", "1622784019", "True").DataResponse);
        Assert.Equal("1622784001", Run("1622782681", "1622784227", "Missing", "1622784019", "True").DataResponse);
    }

    [Fact]
    public void RenameSheetGivesTheSheetTheNewName()
    {
        XSpreadsheet sheet = NewSheet("OldName");

        Assert.True(Run("1622782663", "filePath", "", "sheetName", "OldName", "changeSheetNameTo", "NewName").IsSuccess);

        Assert.Equal("NewName", ((XNamed)sheet).getName());
    }

    [Fact]
    public void MissingKeyIsLoggedAndFails()
    {
        PipeProcessStep step = Run("D", "FileName", "");

        Assert.False(step.IsSuccess);
        Assert.NotEmpty(step.Log);
    }
}
