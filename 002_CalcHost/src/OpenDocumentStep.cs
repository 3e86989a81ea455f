using System;
using System.Collections.Generic;
using System.Linq;
using AgilityFramework;
using AgilityFramework.PipeManager;

/// <summary>
/// Pipeline step that opens FileName in the shared session, or reuses it if it is already open.
/// </summary>
internal sealed class OpenDocumentStep : PipeProcessStep
{
    private string fileName;

    public override void ExecuteProcess(Dictionary<string, string> PropertyDictionary)
    {
        try
        {
            if (PropertyDictionary == null || PropertyDictionary.Count() == 0)
            {
                throw new ArgumentNullException("PropertyDictionary");
            }

            fileName = PropertyDictionary["FileName"];

            // FileName should be a full path; its file name part alone decides whether the
            // document counts as already open.
            SingletonHelper<OfficeSession>.Instance.OpenDocument(fileName);

            IsSuccess = true;
        }
        catch (Exception ex)
        {
            base.Log += ex.Message.ToString();
        }
    }
}
