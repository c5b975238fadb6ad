using System;

namespace GarbeNix.Common.Sql.Execution
{
    /// <summary>
    /// Defines the types of audit columns
    /// </summary>
    [Serializable]
    public enum AuditType
    {
        /// <summary>
        /// Server/Database/Date
        /// </summary>
        ServerSlashDatabaseSlashDate,

        /// <summary>
        /// Server.Database/Date
        /// </summary>
        ServerDotDatabaseSlashDate,

        /// <summary>
        /// Server.Database.Date
        /// </summary>
        ServerDotDatabaseDotDate,

        /// <summary>
        /// Date.Server.Database
        /// </summary>
        DateDotServerDotDatabase,

        /// <summary>
        /// Date/Server.Database
        /// </summary>
        DateSlashServerDotDatabase,

        /// <summary>
        /// Date/Server/Database
        /// </summary>
        DateSlashServerSlashDatabase
    }
}
