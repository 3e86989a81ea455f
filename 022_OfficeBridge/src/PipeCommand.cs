/*
 * Maps action names received over the pipe to the step objects that serve them. Each step instance
 * is made in the public constructor and reused for every request with that name. This is why
 * MainWindow clears a step's result fields before running it.
 */
using System.Collections.Generic;

public sealed class PipeCommand
{
    #region Atributos
    public string commandName;
    public AgilityFramework.PipeManager.PipeProcessStep step;

    #endregion

    public PipeCommand()
    {
        commands.Add(new PipeCommand("showPage", new OpenDocumentStep()));
        commands.Add(new PipeCommand("appendCopyPage", new PasteClipboardStep()));
        commands.Add(new PipeCommand("close", new CloseDocumentStep()));
        commands.Add(new PipeCommand("save", new SaveDocumentStep()));
        commands.Add(new PipeCommand("appendPage", new AppendTextStep()));
        commands.Add(new PipeCommand("goTo", new TableInserter()));
        commands.Add(new PipeCommand("print", new TableCellWriter()));
    }


    protected PipeCommand(string name, AgilityFramework.PipeManager.PipeProcessStep pipe)
    {
        this.commandName = name;
        this.step = pipe;
    }

    public static List<PipeCommand> commands = new List<PipeCommand>();

}
