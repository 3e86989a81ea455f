/*
 * Handles the pipe request that saves the active document of the shared OfficeSession. A non-blank
 * "command" first makes that file active. "method" chooses the format: "pdf" exports, and anything
 * else saves as Writer. "parameter" is the target path, and a blank one means the document's
 * current location.
 */
using System;
using System.Collections.Generic;
using System.Linq;

internal sealed class SaveDocumentStep : AgilityFramework.PipeManager.PipeProcessStep
{
    #region Atributos
    private string pipeRequest;
    private string pipeMethod;
    private string pipeParameter;
    private OfficeSession qLibreOffice;
    #endregion

    public SaveDocumentStep()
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
            this.pipeMethod     = pipeValues["method"];
            this.pipeParameter  = pipeValues["parameter"];

            this.qLibreOffice = AgilityFramework.SingletonHelper<OfficeSession>.Instance;

            // A blank command saves whichever document is currently active.
            if(!string.IsNullOrWhiteSpace(this.pipeRequest))
                this.qLibreOffice.OpenDocument(this.pipeRequest, false);

            this.qLibreOffice.SaveDocument(this.pipeMethod, this.pipeParameter);

            this.IsSuccess = true;

        }
        catch (Exception ex)
        {
            this.Log += ex.Message;
        }
    }


    #endregion
}
