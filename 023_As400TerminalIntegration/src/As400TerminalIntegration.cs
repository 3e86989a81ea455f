using Microsoft.Win32.SafeHandles;
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;
using System.Text.RegularExpressions;
using As400TerminalIntegration.Models;

namespace As400TerminalIntegration
{
    /// <summary>
    /// Wraps one dynamically loaded terminal library. The handle and the three delegates are set
    /// together by loading and cleared together by Dispose.
    /// </summary>
    public class As400TerminalIntegration : IDisposable
    {
        #region Definition

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        private delegate int DisconnectDelegate();

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        private delegate int ReadDelegate(Int16 dataType, byte[] dataInfo);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        private delegate int ActionDelegate(out int function, StringBuilder data, out int length, out int position);

        /// <summary>
        /// Reference to the action function
        /// </summary>
        private ActionDelegate _action;
        /// <summary>
        /// Reference to the info function
        /// </summary>
        private ReadDelegate _getInfo;
        /// <summary>
        /// Reference to the destroy function
        /// </summary>
        private DisconnectDelegate _destroyAPI;
        /// <summary>
        /// Handle for the API library
        /// Is set in the LoadApi method
        /// </summary>
        private IntPtr _hHllApiDll = IntPtr.Zero;
        /// <summary>
        /// Buffer for sending/receiving data.
        /// </summary>
        private StringBuilder _data;
        /// <summary>
        /// Length of data buffer
        /// </summary>
        private int _dataLength;
        /// <summary>
        /// Starting position of data buffer
        /// </summary>
        private int _dataPosition;

        #endregion

        #region Kernel32/LoadLibrary

        [DllImport("kernel32")]
        private static extern IntPtr LoadLibrary(string lpLibFileName);

        [DllImport("kernel32")]
        private static extern IntPtr GetProcAddress(IntPtr hModule, string lpProcName);

        [DllImport("kernel32")]
        private static extern IntPtr FreeLibrary(IntPtr hModule);

        #endregion

        #region Constructors

        /// <summary>
        /// LoadApi must be called before ExecuteAction.
        /// </summary>
        public As400TerminalIntegration()
        {
        }

        public As400TerminalIntegration(string apiLocation)
        {
            // Throws if loading fails. The version string is discarded.
            LoadApi(apiLocation);
        }

        #endregion

        #region Get/Set Methods

        private void SetAction(ActionDelegate action)
        {
            _action = action;
        }

        private ActionDelegate GetAction()
        {
            return _action;
        }

        private void SetGetInfo(ReadDelegate getInfo)
        {
            _getInfo = getInfo;
        }

        private ReadDelegate GetGetInfo()
        {
            return _getInfo;
        }

        private void SetDestroyAPI(DisconnectDelegate destroyApi)
        {
            _destroyAPI = destroyApi;
        }

        private DisconnectDelegate GetDestroyAPI()
        {
            return _destroyAPI;
        }

        private void SetHandleToHllApiDll(IntPtr hModule)
        {
            _hHllApiDll = hModule;
        }

        public IntPtr HandleToHllApiDll
        {
            get { return _hHllApiDll; }
        }

        public string DataResponse
        {
            get
            {
                if (_data != null && !String.IsNullOrWhiteSpace(_data.ToString()))
                {
                    // Returns only the first match of the pattern, or an empty string when nothing
                    // matches.
                    return Regex.Match(_data.ToString(), Strings.RowEndPattern, RegexOptions.ECMAScript).Value;
                }
                else
                {
                    return string.Empty;
                }
            }
        }

        public int Position
        {
            get { return _dataPosition; }
        }

        public int Length
        {
            get { return _dataLength; }
        }

        #endregion

        #region LoadApi Method

        /// <summary>
        ///  Load the API library and create delegates to its methods
        /// </summary>
        /// <param name="apiLocation"></param>
        /// <returns></returns>
        public string LoadApi(string apiLocation)
        {
            try
            {
                if (!ReadApi(apiLocation))
                {
                    throw new Exception(Strings.ErrorReadingApi);
                }

                byte[] dllInformation = new byte[128];

                // A nonzero return from the info call is treated as failure.
                if (GetGetInfo().Invoke(1, dllInformation) != 0)
                {
                    throw new Exception(Strings.ErrorGettingDetailsForApi);
                }

                // Skips the first two bytes of the info buffer. With 128 bytes this yields a
                // 126-character string, including any trailing zero bytes.
                return Encoding.ASCII.GetString(dllInformation, 2, dllInformation.Length - 2);
            }
            catch (Exception ex)
            {
                // Every failure is wrapped, and the cause is kept as InnerException.
                throw new Exception(Strings.ErrorLoadingApiMethod, ex);
            }
        }

        #endregion
        #region ExecuteAction Method

        public As400TerminalResponse ExecuteAction(As400TerminalActions action, StringBuilder data, int length, int position, out string response, bool throwOnActionError = false)
        {
            // The inputs are stored before the handle check, so the properties reflect them even
            // when this method throws.
            _data = data;
            _dataPosition = position;
            _dataLength = length;

            // The handle is zero after Dispose, a failed load or the parameterless constructor.
            if (HandleToHllApiDll == IntPtr.Zero)
            {
                throw new Exception(Strings.HandleToApiDllFailedExceptionMessage);
            }

            int functionCode = (int)action;

            // functionCode is assigned beforehand because the int out parameters are passed by
            // address. The call overwrites _dataLength and _dataPosition, so Length and Position
            // then hold the library's values, not the caller's.
            int returnCode = GetAction().Invoke(out functionCode, _data, out _dataLength, out _dataPosition);

            // The log is written before the return code is checked, so failed exchanges are logged
            // as well. A log write error propagates out of this method.
            File.AppendAllText(AppDomain.CurrentDomain.BaseDirectory + Strings.LogFileName, Environment.NewLine + _data.ToString());

            // The response message is set for successful codes too. Codes missing from the
            // dictionary get a fallback message.
            response = As400TerminalErrors.ErrorsDictionary.ContainsKey(returnCode) ? As400TerminalErrors.ErrorsDictionary[returnCode] : Strings.ReturnCodeNotExistedErrorMessage;

            // Only these return codes count as success. Any other code gives Error, or throws with
            // the mapped message when throwOnActionError is set.
            switch (returnCode)
            {
                case 0:
                case 21:
                case 22:
                case 23:
                case 37:
                    return As400TerminalResponse.Success;
                default:
                    if (throwOnActionError)
                    {
                        throw new Exception(response);
                    }
                    else
                    {
                        return As400TerminalResponse.Error;
                    }
            }
        }

        #endregion

        #region Close Method

        /// <summary>
        ///  Closes the host session and unloads the DLL.
        /// </summary>
        public void Dispose()
        {
            try
            {
                // The library's own teardown must run before FreeLibrary, since the delegates
                // point into its code.
                GetDestroyAPI().Invoke();
                bool freeSuccessful = FreeApi();
                // The fields are cleared so that a later ExecuteAction fails at the handle check.
                // A repeated Dispose hits the null delegate, and that exception is swallowed.
                SetHandleToHllApiDll(IntPtr.Zero);
                SetDestroyAPI(null);
                SetGetInfo(null);
                SetAction(null);
                if (!freeSuccessful)
                {
                    throw new Exception(Strings.FreeLibraryFailedException);
                }
            }
            // it's important to fail silently, otherwise it messes up the flow
            catch { }
        }

        #endregion

        #region Api Loading

        /// <summary>
        /// Dynamically loads the API library and then attaches the delegates to the methods.
        /// </summary>
        /// <param name="apiLocation"></param>
        /// <returns>Success of the process</returns>
        private bool ReadApi(string apiLocation)
        {
            SetHandleToHllApiDll(LoadLibrary(apiLocation));

            if (HandleToHllApiDll == IntPtr.Zero)
            {
                return false;
            }

            IntPtr actionPtr = GetProcAddress(HandleToHllApiDll, Strings.Action);
            IntPtr getInfoPtr = GetProcAddress(HandleToHllApiDll, Strings.GetInfo);
            IntPtr destroyApiPtr = GetProcAddress(HandleToHllApiDll, Strings.DestroyAPI);

            // All three exports are required.
            if (actionPtr == IntPtr.Zero || getInfoPtr == IntPtr.Zero || destroyApiPtr == IntPtr.Zero)
            {
                return false;
            }

            SetAction((ActionDelegate)Marshal.GetDelegateForFunctionPointer(actionPtr, typeof(ActionDelegate)));
            SetGetInfo((ReadDelegate)Marshal.GetDelegateForFunctionPointer(getInfoPtr, typeof(ReadDelegate)));
            SetDestroyAPI((DisconnectDelegate)Marshal.GetDelegateForFunctionPointer(destroyApiPtr, typeof(DisconnectDelegate)));

            return true;
        }

        /// <summary>
        /// Free the library
        /// </summary>
        /// <returns>Success of the process</returns>
        private bool FreeApi()
        {
            // FreeLibrary returns nonzero on success.
            return FreeLibrary(HandleToHllApiDll) != IntPtr.Zero;
        }

        /// <summary>
        /// Destructor. Call the free methods to ensure the resources are freed
        /// Unmanaged resources are not released until garbage collection occurs
        /// Calling Dispose allows resources to be freed early
        /// </summary>
        ~As400TerminalIntegration()
        {
            // Finalization is not suppressed, so this also runs after an explicit Dispose and ends
            // in a swallowed exception.
            Dispose();
        }

        #endregion
    }
}
