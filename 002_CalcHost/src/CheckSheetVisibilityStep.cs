using System;
using System.Collections.Generic;
using System.Linq;
using uno;

using unoidl.com.sun.star.beans;
using AgilityFramework;
using AgilityFramework.PipeManager;

/// <summary>
/// Pipeline step that compares a sheet's IsVisible state with an expected value and reports the
/// result in DataResponse.
/// </summary>
internal sealed class CheckSheetVisibilityStep : PipeProcessStep
{
    private string sheetName;
    private string expectedValue;
    private OfficeSession lib;

    public CheckSheetVisibilityStep()
    {
        lib = null;
    }

    public override void ExecuteProcess(Dictionary<string, string> PropertyDictionary)
    {
        try
        {
            if (PropertyDictionary == null || PropertyDictionary.Count() == 0)
            {
                throw new ArgumentNullException("PropertyDictionary");
            }

            sheetName = PropertyDictionary[StringTable.Get(1622784227)];
            expectedValue = PropertyDictionary[StringTable.Get(1622784019)];

            lib = SingletonHelper<OfficeSession>.Instance;
            // Searches all open documents; the FileName key is never read here.
            lib.FindSheetInOpenDocuments(sheetName);

            // A missing sheet reports the same response as a mismatch, not an error.
            if (lib.currentSheet == null)
            {
                base.DataResponse = StringTable.Get(1622784001);
            }
            else
            {
                Any visibleValue = ((XPropertySet)lib.currentSheet).getPropertyValue("IsVisible");
                // Compares against the Boolean's ToString text, which is "True" or "False".
                if (expectedValue == visibleValue.Value.ToString())
                {
                    base.DataResponse = StringTable.Get(1622784061);
                }
                else if ((expectedValue.ToLower() == StringTable.Get(1622784040) || expectedValue.Trim() == string.Empty)
                    && visibleValue.Value.ToString() == StringTable.Get(1622784061))
                {
                    base.DataResponse = StringTable.Get(1622784061);
                }
                else
                {
                    base.DataResponse = StringTable.Get(1622784001);
                }
            }

            IsSuccess = true;
        }
        catch (Exception ex)
        {
            base.Log += ex.Message.ToString();
        }
    }
}
