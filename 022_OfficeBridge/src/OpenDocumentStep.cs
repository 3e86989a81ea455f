/*
 * Handles the pipe request that makes a file the active document in the shared OfficeSession. The
 * "parameter" value is the path. An open document with the same file name is reused, otherwise the
 * file is loaded, and any failure goes to Log instead of propagating.
 */
using System;
using System.Collections.Generic;
using System.Linq;

internal sealed class OpenDocumentStep : AgilityFramework.PipeManager.PipeProcessStep
{
    #region Atributos
    private string pipeParameter;
    private OfficeSession qLibreOffice;
    #endregion

    public OpenDocumentStep()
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


            this.pipeParameter  = pipeValues["parameter"];

            this.qLibreOffice = AgilityFramework.SingletonHelper<OfficeSession>.Instance;

            this.qLibreOffice.OpenFile(this.pipeParameter);

            this.IsSuccess = true;

        }
        catch (Exception ex)
        {
            this.Log += ex.Message;
        }
    }


    #endregion
}
