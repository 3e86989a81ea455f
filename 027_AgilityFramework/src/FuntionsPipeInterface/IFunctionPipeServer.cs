namespace FuntionsPipeInterface {
    /// <summary>
    /// Functions the menu answers over its function pipe.
    /// </summary>
    public interface IFunctionPipeServer {
        bool GetLicense();

        bool GetAutoExist(string nameAuto);
    }
}
