/*
 * Saves, closes and shuts down the shared Calc session, depending on three flags. It reads the
 * flags, selects the sheet with the third argument false, then runs in a fixed order: save in
 * place, close the document, terminate the desktop. When termination runs, the singleton reference
 * is also set to null. Any failure, including a missing key, ends up appended to Log, and
 * IsSuccess stays unset.
 */
using AgilityFramework;
using PipeManager = AgilityFramework.PipeManager;

using System;
using System.Collections.Generic;
using System.Linq;

/// <summary>
/// Proporciona mecanismos para guardar y cerrar el documento y liberar instancias desde la memoria.
/// </summary>
sealed class CloseSessionStep : PipeManager.PipeProcessStep
{
    string _filePath;
    string _sheetName;

    string _save;
    string _close;
    string _terminate;

    public CloseSessionStep()
    {
    }

    public override void ExecuteProcess(Dictionary<string, string> parameters)
    {
        OfficeSession calc = null;
        try
        {
            if (parameters is null || parameters.Count() == 0)
            {
                throw new ArgumentNullException("Parametros de entrada no válidos");
            }

            _filePath = parameters["filePath"];
            _sheetName = parameters["sheetName"];

            // The save, close and terminate flags come from the "cells", "rows" and "clipboard"
            // keys, whatever those names suggest. Each one is acted on only if its lowercased text
            // equals "true".
            _save = parameters["cells"];
            _close = parameters["rows"];
            _terminate = parameters["clipboard"];

            calc = SingletonHelper<OfficeSession>.Instance;
            calc.SelectOrCreateSheet(_filePath, _sheetName, false);

            if (_save.ToLower() == "true")
            {
                // An empty target path is passed here, unlike SaveDocumentAsStep, which passes a
                // path taken from its parameters.
                calc.SaveDocumentAs(string.Empty);
            }

            if (_close.ToLower() == "true")
            {
                calc.CloseDocument();
            }

            if (_terminate.ToLower() == "true")
            {
                calc.TerminateDesktop();
                //- Singleton Instance
                SingletonHelper<OfficeSession>.Instance = null;
            }

            IsSuccess = true;

        }
        catch (Exception ex)
        {
            Log += ex.Message.ToString();
        }

    }

}
