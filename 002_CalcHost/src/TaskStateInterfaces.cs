    /// <summary>
    /// Declares two small contracts: one runs a task, and the other checks, reads or resets its
    /// state.
    /// </summary>
    internal interface IExecutable
    {
        void Execute();
    }

    internal interface IStateContext
    {
        bool IsReady();

        object GetState();

        void ResetState();
    }
