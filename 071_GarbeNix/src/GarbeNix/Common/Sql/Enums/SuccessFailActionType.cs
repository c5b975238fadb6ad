using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.Common.Sql.Enums
{
    /// <summary>
    /// Enumeration of SQL Server Agent job step success and failures actions.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "TODO: Clean this up")]
    public enum SuccessFailActionType
    {
        /// <summary>
        /// No action indicated.
        /// </summary>
        None = 1,
        /// <summary>
        /// Indicates the job step should quit with success.
        /// </summary>
        QuitWithSuccess = 1,

        /// <summary>
        /// Indicates the job step should quit with failure.
        /// </summary>
        QuitWithFailure = 2,

        /// <summary>
        /// Indicates the job step should proceed to the next step.
        /// </summary>
        GoToNextStep = 3,

        /// <summary>
        /// Indicates the job step should proceed to the next specific step given.
        /// </summary>
        GoToStepOnSuccessFailId = 4
    }
}
