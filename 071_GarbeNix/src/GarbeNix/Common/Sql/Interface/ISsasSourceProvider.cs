using System;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Sql.Interface
{
    /// <summary>
    /// Implemented by SSAS source provider instances used with BIW GUI applications.
    /// </summary>
    public interface ISsasSourceProvider
    {
        /// <summary>
        /// Method or anonymous function invoked to show the edit filter user interface.
        /// </summary>
        Action EditFilter { get; }

        /// <summary>
        /// Returns true if Azure could be used as a SSAS data source.
        /// </summary>
        bool IsAzureAvailable { get; }

        /// <summary>
        /// Retrieves the SQL Server version the SSAS data source is connected to.
        /// </summary>
        SqlServerVersion ServerVersion { get; }
    }
}
