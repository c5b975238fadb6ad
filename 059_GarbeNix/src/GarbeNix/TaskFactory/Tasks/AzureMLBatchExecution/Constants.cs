using System;

namespace GarbeNix.TaskFactory.Tasks.AzureMLBatchExecution
{
    /// <summary>
    /// Constants that are used thru out the task.
    /// </summary>
    public class Constants
    {
        /// <summary>
        /// Azure ML Batch Execution Task
        /// </summary>
        public const string TaskType = "DTS100";

        //property form name
        public const string PropertyFileUiDescription =
            "GarbeNix.TaskFactory.Tasks.UI.AzureMLBatchExecution.AzureMLBatchExecutionTaskUI, GarbeNix.TaskFactory.Tasks140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"; //form mapping


        /// <summary>
        /// Must match IconResource in the task's DtsTask attribute, and the embedded resource name.
        /// </summary>
        public const string IconFile = @"GarbeNix.TaskFactory.Tasks.Resources.AzureMLExecutionBatch.ico";
    }
}
