namespace GarbeNix.TaskFactory.Tasks.AzureMLBatchExecution
{
    /// <summary>
    /// State of a batch scoring job as the service reports it in BatchScoreStatus.StatusCode.
    /// </summary>
    public enum BatchScoreStatusCode
    {
        NotStarted,
        Running,
        Failed,
        Cancelled,
        Finished
    }
}
