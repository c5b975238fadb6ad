namespace GarbeNix.Common.Sql.Execution
{
    using System;

    /// <summary>
    /// Event that indicates that a <see cref="ExecutionAuditEntry"/> has been queued successfully.
    /// </summary>
    public class ExecutionAuditQueueEvent : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ExecutionAuditQueueEvent" /> class.
        /// </summary>
        /// <param name="auditEntry">The audit entry.</param>
        public ExecutionAuditQueueEvent(ExecutionAuditEntry auditEntry)
        {
            // Stored as given; a null entry is not rejected.
            AuditEntry = auditEntry;
        }

        /// <summary>
        /// Gets the audit entry that was successfully queued.
        /// </summary>
        public ExecutionAuditEntry AuditEntry { get; private set; }
    }
}
