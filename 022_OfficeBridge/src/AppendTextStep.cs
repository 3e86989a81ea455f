/*
 * Handles the pipe request that appends text to a Writer document in the shared OfficeSession. The
 * "command" value picks the document, and a blank one creates a new hidden document. The
 * "parameter" value is the text to add. Any failure, including a missing key, is appended to Log,
 * and IsSuccess is left as it was.
 */
using System;
using System.Collections.Generic;
using System.Linq;

internal sealed class AppendTextStep : AgilityFramework.PipeManager.PipeProcessStep
{
    #region Atributos
    private string pipeRequest;
    private string pipeParameter;
    private OfficeSession qLibreOffice;
    #endregion

    public AppendTextStep()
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
            this.pipeParameter  = pipeValues["parameter"];

            this.qLibreOffice = AgilityFramework.SingletonHelper<OfficeSession>.Instance;

            this.qLibreOffice.OpenDocument(this.pipeRequest, true);
            var objTexto = this.qLibreOffice.activeDocument.getText();
            // The whole body text is rewritten as the old text, a space, then the parameter, so
            // "Dear" plus "Sir" gives "Dear Sir".
            objTexto.setString(objTexto.getString() + " " + this.pipeParameter);

            this.IsSuccess = true;

        }
        catch (Exception ex)
        {
            this.Log += ex.Message;
        }
    }


    #endregion
}
