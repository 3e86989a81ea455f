using AgilityFramework;
using AgilityFramework.PipeManager;
using System.Collections.Generic;


/// <summary>
/// Custom list and classes to utilize Agility Pipe Manager
/// </summary>
public sealed class StepRegistration
{
    public string StepName;
    public PipeProcessStep Step;

    /// <summary>
    /// Each construction adds every step to the static Registry again, so creating more than one
    /// instance leaves duplicate entries.
    /// </summary>
    public StepRegistration()
    {
        Registry.Add(new StepRegistration(StringTable.Get(1622785408), new CopyRangeToClipboardStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622785459), new ClipboardRangeCopyStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622785443), new FormulaReadStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622785490), new RunScriptStep()));
        // Steps are looked up by StepName; the short keys "R", "O", "D" and "IF" must stay unique
        // among all registered names.
        Registry.Add(new StepRegistration("R", new FindReplaceStep()));
        Registry.Add(new StepRegistration("O", new OpenDocumentStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622785517), new SaveDocumentAsStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622785309), new CloseSessionStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622785282), new PasteClipboardStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622785331), new RangeValueWriteStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622785313), new SetNumberFormatStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622785354), new ReadSheetSizeStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622785404), new SheetProtectionStep()));
        Registry.Add(new StepRegistration("D", new DeleteRangeStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622782601), new FilterRangeStep()));
        Registry.Add(new StepRegistration("IF", new ApplyFilterStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622782681), new CheckSheetVisibilityStep()));
        Registry.Add(new StepRegistration(StringTable.Get(1622782663), new RenameSheetStep()));
    }

    protected StepRegistration(string stepName, PipeProcessStep step)
    {
        StepName = stepName;
        Step = step;
    }

    /// <summary>
    /// Shared static list filled by the public constructor.
    /// </summary>
    static public List<StepRegistration> Registry = new List<StepRegistration>();
}
