/*
 * Runs a Basic macro stored in the Calc document. It builds a document-location script URI from
 * name_script and command, and gets the script from the current component's script provider. When
 * the flag is "true", it passes the comma-separated params as one array argument. Output indices
 * and values returned by invoke are not used.
 */
using System;

using AgilityFramework;
using PipeManager = AgilityFramework.PipeManager;
using System.Collections.Generic;
using System.Linq;

using uno;
using unoidl.com.sun.star.script.provider;

/// <summary>
/// Proporciona mecanismos para ejecutar una macro Basic contenida en el documento LibreOffice Calc.
/// </summary>
sealed class RunScriptStep : PipeManager.PipeProcessStep
{
    string _filePath;
    string _sheetName;

    string _name_script; //Nombre del script (contiene de forma implícita la ubicación del archivo, y la función a ejecutar en el script
    string _command;

    string _flag_with_params;
    string _params; //Params element deberá estar separado por comas

    OfficeSession _calc;

    public RunScriptStep()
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

            _name_script = parameters["name_script"];
            _command = parameters["command"];
            _flag_with_params = parameters["flag_with_params"];
            _params = parameters["params"];
           

            _calc = SingletonHelper<OfficeSession>.Instance;
            _calc.SelectOrCreateSheet(_filePath, _sheetName, true);

            Any[] scriptParams, arrayValue;
            // For example, name_script "X" and command "Y" produce
            // "vnd.sun.star.script:X$Standard.Y?language=Basic&location=document".
            XScript xScript = (_calc.currentComponent as XScriptProviderSupplier).getScriptProvider().getScript(string.Format("vnd.sun.star.script:{0}$Standard.{1}?language=Basic&location=document", _name_script, _command));


            // A null argument list is what gets passed when flag_with_params is anything other
            // than the exact lowercase "true".
            scriptParams = null;

            if (_flag_with_params == "true")
            {
                // Splitting does not trim, so "a, b" gives "a" and " b". Every element is passed
                // as a string.
                arrayValue = Array.ConvertAll(_params.Split(','), i => new Any(i));

                // The whole array is wrapped in a single Any, so the macro receives one parameter
                // that holds all the values, not one parameter per value.
                scriptParams = new Any[] { new Any(arrayValue.GetType(), arrayValue) };

            }



            short[] rc = new short[0];
            Any[] args2Out = new Any[0];

            xScript.invoke(scriptParams, out rc , out args2Out);

            IsSuccess = true;


        }
        catch (Exception ex)
        {
            Log += ex.Message.ToString();
        }

    }

}
