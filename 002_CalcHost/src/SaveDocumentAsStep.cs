/*
 * Saves the current Calc document to a path given in the "cell" parameter, after selecting the
 * sheet through the shared session. Failures are appended to Log.
 */
using AgilityFramework;
using PipeManager = AgilityFramework.PipeManager;

using System;
using System.Collections.Generic;
using System.Linq;

/// <summary>
/// Proporciona mecanismos para guardar el documento LibreOffice Calc en la ruta indicada.
/// </summary>
sealed class SaveDocumentAsStep : PipeManager.PipeProcessStep
{
    string _filePath;
    string _sheetName;
    string _targetPath;

    OfficeSession _calc;

    public SaveDocumentAsStep()
    {
        _calc = null;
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
            // The target path for the save is read from the "cell" key.
            _targetPath = parameters["cell"];


            _calc = SingletonHelper<OfficeSession>.Instance;
            _calc.SelectOrCreateSheet(_filePath, _sheetName, true);
            _calc.SaveDocumentAs(_targetPath);

            IsSuccess = true;

        }
        catch (Exception ex)
        {
             Log += ex.Message.ToString();
        }
    }

}
