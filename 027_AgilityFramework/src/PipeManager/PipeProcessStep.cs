/*
 * Base for a step that runs with an argument dictionary received over a pipe and records its
 * success flag, log text, JSON and data results, which all start out false or empty.
 */
using System.Collections.Generic;

namespace AgilityFramework.PipeManager
{
    public abstract class PipeProcessStep
    {
        public string Log { get; set; }
        public bool IsSuccess { get; set; }
        public string JsonResponse { get; set; }
        public string DataResponse { get; set; }

        protected PipeProcessStep()
        {
            this.IsSuccess = false;
            this.Log = string.Empty;
            this.JsonResponse = string.Empty;
            this.DataResponse = string.Empty;
        }

        public abstract void ExecuteProcess(Dictionary<string, string> Args);
    }
}
