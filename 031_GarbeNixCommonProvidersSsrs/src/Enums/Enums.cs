namespace GarbeNix.Common.Providers.Ssrs.Enums
{
    /// <summary>
    /// The catalog item types of a report server, named as the ReportService2010 TypeName values
    /// (ReportDeployment2010Provider.ParseEnum parses them by name).
    /// </summary>
    public enum ReportServicesItemType
    {
        Unknown,
        Folder,
        Report,
        DataSource,
        DataSet,
        SharedDataSet,
        LinkedReport,
        Resource,
        Component,
        Site,
        Kpi
    }

    /// <summary>
    /// The outcome of a report execution as the ExecutionLog status column tells it.
    /// </summary>
    public enum ReportingExecutionStatus
    {
        Unknown,
        Success,
        Aborted,
        Error,
        FatalError,
        UnknownError
    }

    /// <summary>
    /// The state of a dashboard tile or settings panel.
    /// </summary>
    public enum ControlState
    {
        Normal,
        Small,
        Large,
        Opening,
        Opened,
        Closing
    }
}
