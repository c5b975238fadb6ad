// Stands in for the SSIS assembly Microsoft.SqlServer.DTSPipelineWrap: lets the pipeline host stand-in
// (Microsoft.SqlServer.PipelineHost) attach managed components to their metadata.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Microsoft.SqlServer.PipelineHost")]
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Microsoft.SqlServer.ManagedDTS")]
