namespace GarbeNix.Common.Providers.Ssrs.Context
{
    using System.Data.Objects;
    
    /// <summary>
    /// Entity Framework ObjectContext over the report server's execution log entity sets.
    /// "ReportServerDb" is the default container name used to resolve the set names below.
    /// </summary>
    public class ReportServerDb : ObjectContext
    {
        /// <summary>
        /// Initializes a new ReportServerDb object using the connection string found in the 'ReportServerDb' section of the application configuration file.
        /// </summary>
        public ReportServerDb() : 
                base("name=ReportServerDb", "ReportServerDb")
        {
            // Every constructor turns on lazy loading, so related entities are loaded when first
            // accessed.
            ContextOptions.LazyLoadingEnabled = true;
        }

        /// <summary>
        /// Initializes a new ReportServerDb object using the connection string provided.
        /// </summary>
        /// <param name="connectionString">A valid connection string to a ReportServerDb database.</param>
        public ReportServerDb(string connectionString) : 
                base(connectionString, "ReportServerDb")
        {
            ContextOptions.LazyLoadingEnabled = true;
        }

        /// <summary>
        /// Initialize a new ReportServerDb object.
        /// </summary>
        public ReportServerDb(System.Data.EntityClient.EntityConnection connection) : 
                base(connection, "ReportServerDb")
        {
            ContextOptions.LazyLoadingEnabled = true;
        }

		/// <summary>
		/// Each ObjectSet is created on first access and then cached for the life of the context.
		/// </summary>
		private ObjectSet<ExecutionLog> _ExecutionLogs;

        public ObjectSet<ExecutionLog> ExecutionLogs
        {
            get
            {
                if ((_ExecutionLogs == null))
                {
                    // The string passed here must match the entity set name in the
                    // "ReportServerDb" container.
                    _ExecutionLogs = CreateObjectSet<ExecutionLog>("ExecutionLogs");
                }
                return _ExecutionLogs;
            }
        }
		private ObjectSet<ExecutionLog2> _ExecutionLog2;

        public ObjectSet<ExecutionLog2> ExecutionLog2
        {
            get
            {
                if ((_ExecutionLog2 == null))
                {
                    _ExecutionLog2 = CreateObjectSet<ExecutionLog2>("ExecutionLog2");
                }
                return _ExecutionLog2;
            }
        }
		private ObjectSet<ExecutionLog3> _ExecutionLog3;

        public ObjectSet<ExecutionLog3> ExecutionLog3
        {
            get
            {
                if ((_ExecutionLog3 == null))
                {
                    _ExecutionLog3 = CreateObjectSet<ExecutionLog3>("ExecutionLog3");
                }
                return _ExecutionLog3;
            }
        }

        /// <summary>
        /// Deprecated Method for adding a new object to the ExecutionLogs EntitySet. Consider using the .Add method of the associated ObjectSet&lt;T&gt; property instead.
        /// </summary>
        public void AddToExecutionLogs(ExecutionLog executionLog)
        {
            // The entity is added as pending and only inserted on SaveChanges.
            base.AddObject("ExecutionLogs", executionLog);
        }

        /// <summary>
        /// Deprecated Method for adding a new object to the ExecutionLog2 EntitySet. Consider using the .Add method of the associated ObjectSet&lt;T&gt; property instead.
        /// </summary>
        public void AddToExecutionLog2(ExecutionLog2 executionLog2)
        {
            base.AddObject("ExecutionLog2", executionLog2);
        }

        /// <summary>
        /// Deprecated Method for adding a new object to the ExecutionLog3 EntitySet. Consider using the .Add method of the associated ObjectSet&lt;T&gt; property instead.
        /// </summary>
        public void AddToExecutionLog3(ExecutionLog3 executionLog3)
        {
            base.AddObject("ExecutionLog3", executionLog3);
        }

    }
}
