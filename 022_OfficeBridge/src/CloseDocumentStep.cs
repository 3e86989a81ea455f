/*
 * Handles the pipe request that can save, close and shut down the office session in one call. The
 * "save", "parameter" and "method" values each act as a flag, and a stage runs only when its flag
 * equals "selected" in any letter case. The stages run in that fixed order, so a document is
 * stored before it is closed and closed before the office is terminated. A missing key or any
 * other failure goes to Log.
 */
using System;
using System.Collections.Generic;
using System.Linq;

internal sealed class CloseDocumentStep : AgilityFramework.PipeManager.PipeProcessStep
{
    #region Atributos
    private string pipeRequest;
    private string pipeSave;
    private string pipeParameter;
    private string pipeMethod;
    private OfficeSession qLibreOffice;
    #endregion

    public CloseDocumentStep()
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
            this.pipeSave       = pipeValues["save"];
            this.pipeParameter  = pipeValues["parameter"];
            this.pipeMethod     = pipeValues["method"];

            this.qLibreOffice = AgilityFramework.SingletonHelper<OfficeSession>.Instance;

            // A blank "command" keeps whichever document is already active instead of looking one
            // up by name.
            if(!string.IsNullOrWhiteSpace(this.pipeRequest))
                this.qLibreOffice.OpenDocument(this.pipeRequest, false);


            if(this.pipeSave.ToLower() == "selected")
            {
                // Empty arguments save the document in Writer format back to its own URL.
                this.qLibreOffice.SaveDocument(String.Empty, String.Empty);
            }


            if(this.pipeParameter.ToLower() == "selected")
            {
                this.qLibreOffice.CloseDocument();
            }

            if(this.pipeMethod.ToLower() == "selected")
            {
                this.qLibreOffice.TerminateOffice();
                // The shared session is cleared after terminate so later requests do not keep
                // using the ended office's references.
                AgilityFramework.SingletonHelper<OfficeSession>.Instance = null;
            }


            this.IsSuccess = true;

        }
        catch (Exception ex)
        {
            this.Log += ex.Message;
        }
    }


    #endregion
}
