/*
 * One user-defined name and value pair, deserialized from the task's Parameters XML.
 */
namespace GarbeNix.TaskFactory.Tasks.AzureMLBatchExecution
{
    public class BatchParameter
    {
        public string ParameterName { get; set; }
        public string ParameterValue { get; set; }
    }
}
