/*
 * Renames the current sheet of a Calc document. After SelectOrCreateSheet leaves the sheet chosen
 * by sheetName as currentSheet, it is cast to XNamed and given the name from changeSheetNameTo.
 * Any failure is appended to Log.
 */
using AgilityFramework;
using PipeManager = AgilityFramework.PipeManager;

using System;
using System.Collections.Generic;
using System.Linq;

using unoidl.com.sun.star.container;

/// <summary>
/// Proporciona mecanismos para establecer un nuevo nombre a la hoja activa del documento LibreOffice Calc.
/// </summary>
sealed class RenameSheetStep : PipeManager.PipeProcessStep
{
    string _filePath;
    string _sheetName;
    string _newSheetName;

    public RenameSheetStep()
    {
    }

    public override void ExecuteProcess(Dictionary<string, string> parameters)
    {
        try
        {
            if (parameters is null || parameters.Count() == 0)
            {
                throw new ArgumentNullException("Parametros de entrada no válidos");
            }

            _filePath = parameters["filePath"];
            _sheetName = parameters["sheetName"];
            _newSheetName = parameters["changeSheetNameTo"];

            // setName acts on whatever currentSheet the session holds after selection, so the
            // selection has to run first.
            OfficeSession calc = SingletonHelper<OfficeSession>.Instance;
            calc.SelectOrCreateSheet(_filePath, _sheetName, true);

            (calc.currentSheet as XNamed).setName(_newSheetName);

            IsSuccess = true;
            
        }
        catch (Exception ex)
        {
            Log += ex.Message.ToString();
        }
    }

}
