namespace FuntionsPipeInterface {
    /// <summary>
    /// Functions the studio login answers over its function pipe.
    /// </summary>
    public interface IFunctionLoginStudio {
        bool GetStatusLogin();
    }
}
