namespace GarbeNix.Common.Sql.Execution
{
    using DataGrid.Formatting;

    /// <summary>
    /// Properties that control the execution audit mechanism.
    /// </summary>
    public class ExecutionAuditProperties
    {
        /// <summary>
        /// Backing field for <see cref="AuditFormattingOptions"/>.
        /// </summary>
        private CacheableRowItemProperties _auditFormattingOptions;

        /// <summary>
        /// Backing field for <see cref="AuditPath"/>.
        /// </summary>
        private string _auditPath;

        /// <summary>
        /// Gets or sets the audit formatting options.
        /// </summary>
        public CacheableRowItemProperties AuditFormattingOptions
        {
            // Stored by reference; no copy or check is made.
            get { return _auditFormattingOptions; }
            set { _auditFormattingOptions = value; }
        }

        /// <summary>
        /// Gets or sets the saving path.
        /// </summary>
        /// <value>The saving path.</value>
        public string AuditPath
        {
            get { return _auditPath; }
            set { _auditPath = value; }
        }

        /// <summary>
        /// Gets or sets the type of the audit.
        /// </summary>
        /// <value>The type of the audit.</value>
        public AuditType AuditType
        {
            // Defaults to the first member of AuditType until set.
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the headers are written out to the report.
        /// </summary>
        public bool AuditWriteHeaders
        {
            // Defaults to false, so headers are not written unless set.
            get; set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the audits are being written to a single file, or to multiple
        /// folders for each run.
        /// </summary>
        public bool UsingFolders
        {
            // Defaults to false, meaning a single file unless set.
            get; set;
        }
    }
}
