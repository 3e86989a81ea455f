using System;
using System.Collections.Generic;
using System.Linq;
using uno;

using unoidl.com.sun.star.awt;
using unoidl.com.sun.star.beans;
using unoidl.com.sun.star.frame;
using unoidl.com.sun.star.table;
using unoidl.com.sun.star.sheet;
using unoidl.com.sun.star.container;
using unoidl.com.sun.star.util;
using unoidl.com.sun.star.view;
using unoidl.com.sun.star.lang;
using unoidl.com.sun.star.document;
using AgilityFramework;
using AgilityFramework.PipeManager;

/// <summary>
/// Pipeline step that applies a standard filter to the selected sheet.
/// </summary>
internal sealed class ApplyFilterStep : PipeProcessStep
{
    private string fileName;
    private string sheetName;
    private OfficeSession lib;

    public ApplyFilterStep()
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

            fileName = PropertyDictionary["FileName"];
            sheetName = PropertyDictionary["SheetName"];

            lib = SingletonHelper<OfficeSession>.Instance;
            lib.SelectOrCreateSheet(fileName, sheetName, true);

            XSheetFilterable sheetFilterable = (XSheetFilterable)lib.currentSheet;
            // true requests an empty descriptor. Filtering with it while regular expressions are
            // turned on applies no field conditions.
            XSheetFilterDescriptor filterDesc = sheetFilterable.createFilterDescriptor(true);
            ((XPropertySet)filterDesc).setPropertyValue("UseRegularExpressions", new Any(true));
            sheetFilterable.filter(filterDesc);

            IsSuccess = true;
        }
        catch (Exception ex)
        {
            base.Log += ex.Message.ToString();
        }
    }

}
