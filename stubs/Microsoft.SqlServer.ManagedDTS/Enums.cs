// Stands in for the enumerations of the SSIS managed runtime (Microsoft.SqlServer.ManagedDTS,
// namespace Microsoft.SqlServer.Dts.Runtime) that the callers use.
namespace Microsoft.SqlServer.Dts.Runtime
{
    public enum DTSExecResult { Success = 0, Failure = 1, Completion = 2, Canceled = 3 }
    public enum DTSExecStatus { None = 0, Validating = 1, Executing = 2, Suspended = 3, Completed = 4, Abend = 5 }
    public enum DTSForcedExecResult { None = -1, Success = 0, Failure = 1, Completion = 2 }
    public enum DTSFileConnectionUsageType { FileExists = 0, CreateFile = 1, FolderExists = 2, CreateFolder = 3 }
    public enum DTSProtectionLevel { DontSaveSensitive = 0, EncryptSensitiveWithUserKey = 1, EncryptSensitiveWithPassword = 2, EncryptAllWithPassword = 3, EncryptAllWithUserKey = 4, ServerStorage = 5 }
    public enum DTSPrecedenceEvalOp { Expression = 1, Constraint = 2, ExpressionAndConstraint = 3, ExpressionOrConstraint = 4 }
    public enum DTSLoggingMode { UseParentSetting = 0, Enabled = 1, Disabled = 2 }
}
