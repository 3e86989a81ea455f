/*
 * Handles the pipe request that appends the Windows clipboard text to a Writer document in the
 * shared OfficeSession. The "command" value picks the file, and a blank one creates a new hidden
 * document. Failures are recorded in Log.
 */
using System;
using System.Collections.Generic;
using System.Linq;

internal sealed class PasteClipboardStep : AgilityFramework.PipeManager.PipeProcessStep
{
    #region Atributos
    private string pipeRequest;
    private OfficeSession qLibreOffice;
    #endregion

    public PasteClipboardStep()
    {
        this.qLibreOffice = null;
    }

    #region Metodos
    public override void ExecuteProcess(Dictionary<string, string> pipeValues)
    {

        try
        {
            if(pipeValues == null || pipeValues.Count() == 0)
                throw new ArgumentNullException("Error technic, pipeValues can not be null o empty.");


            this.pipeRequest    = pipeValues["command"];

            this.qLibreOffice = AgilityFramework.SingletonHelper<OfficeSession>.Instance;

            this.qLibreOffice.OpenDocument(this.pipeRequest, true);
            var objTexto = this.qLibreOffice.activeDocument.getText();
            // Clipboard.GetText returns an empty string when the clipboard holds no text, so in
            // that case the body only gains a trailing space.
            objTexto.setString(objTexto.getString() + " " + System.Windows.Clipboard.GetText());

            this.IsSuccess = true;

        }
        catch (Exception ex)
        {
            this.Log += ex.Message;
        }
    }


    #endregion
}
