/*
 * Describes one bot-checker validation. Type is parsed into a BotCheckerValidation, and the
 * generic Value and Value2 inputs are then copied into the field that kind of check uses: file
 * path, folder path, URL and tag, application name and version, or server address. The routing
 * reads ValidationType at the moment Value or Value2 is set, so Type must be assigned first.
 * Otherwise the value is routed by whatever ValidationType held before. The raw text stays in
 * _value and _value2 whatever the kind.
 */
using System;
using AgilityDataManagement.Enums;

namespace AgilityDataManagement.Models.BotChecker
{
    public class Validation
    {
        public Validation()
        {
        }

        /// <summary>
        /// Fixed display labels exposed through ComboboxItems; no code here ties their order to the
        /// BotCheckerValidation members.
        /// </summary>
        private static readonly string[] _comboboxItems = new[]
        {
            "Checar se arquivo existe",
            "Checar se arquivo NÃO existe",
            "Checar se pasta existe",
            "Checar se pasta NÃO existe",
            "Checar se url está acessível",
            "Checar se tag está presente na URL",
            "Checar se o software está instalado",
            "Checar Versão do Software",
            "Conexão TCP com sucesso",
            "Checar se arquivo existe",
            "Permissão PowerShell",
            "Permissão Prompt de Comando",
        };

        public static string[] ComboboxItems => _comboboxItems;

        public string Value
        {
            get => _value;
            set
            {
                _value = value;
                // Passes false so that only the first-value field of the current kind is written;
                // the empty second argument is ignored.
                StoreForValidationType(value, string.Empty, false);
            }
        }

        public string Value2
        {
            get => _value2;
            set
            {
                _value2 = value;
                // Value2 matters only for the URL and application kinds. For the other kinds the
                // text is kept in _value2 but copied nowhere.
                StoreForValidationType(string.Empty, value, true);
            }
        }

        public string Type
        {
            get => _type;
            set
            {
                _type = value;
                // The parse ignores case and also accepts a numeric string. If the text matches
                // nothing, ValidationType keeps its previous value rather than being reset.
                if (Enum.TryParse(value, true, out BotCheckerValidation validationType))
                    ValidationType = validationType;
            }
        }

        public bool Success { get; set; }

        /// <summary>
        /// Each new instance gets a fresh GUID string as its identifier unless one is assigned
        /// afterwards.
        /// </summary>
        public string Id { get; set; } = Guid.NewGuid().ToString();

        public BotCheckerValidation ValidationType { get; set; }

        public string FilePath { get; set; }

        public string FolderPath { get; set; }

        public string Url { get; set; }

        public string TagCodeValidator { get; set; }

        public string ServerIpAndPort { get; set; }

        public string ApplicationName { get; set; }
        public string ApplicationVersion { get; set; }

        private string _value, _type, _value2;

        /// <summary>
        /// Copies value or value2 into the field for the current ValidationType, and isSecondValue
        /// decides which argument is used. For example, with UrlTagExists, setting Value2 to "x"
        /// stores "x" in TagCodeValidator and leaves Url untouched.
        /// </summary>
        private void StoreForValidationType(string value, string value2, bool isSecondValue)
        {
            switch (ValidationType)
            {
                case BotCheckerValidation.FileExists:
                case BotCheckerValidation.FileNotExists:
                    if (!isSecondValue)
                        FilePath = value;
                    break;
                case BotCheckerValidation.FolderExists:
                case BotCheckerValidation.FolderNotExists:
                    if (!isSecondValue)
                        FolderPath = value;
                    break;
                case BotCheckerValidation.UrlCanAccess:
                case BotCheckerValidation.UrlTagExists:
                    if (!isSecondValue)
                        Url = value;
                    else
                        TagCodeValidator = value2;
                    break;
                case BotCheckerValidation.ApplicationInstalled:
                case BotCheckerValidation.ApplicationVersion:
                    if (!isSecondValue)
                        ApplicationName = value;
                    else
                        ApplicationVersion = value2;
                    break;
                case BotCheckerValidation.TcpConnection:
                    if (!isSecondValue)
                        ServerIpAndPort = value;
                    break;
                // Permission checks take no input, so nothing is stored for them.
                case BotCheckerValidation.PowerShellPermission:
                    break;
                case BotCheckerValidation.CommandLinePermission:
                    break;
                default:
                    break;
            }
        }
    }
}
