/*
 * Holds a connection string plus either an execution id or a package name and id, depending on
 * which constructor is used. Each constructor chains to the one-argument form, and any value a
 * constructor does not set stays null or Guid.Empty.
 */
namespace GarbeNix.Common.Sql.Contexts
{
    using System;

    public class SsisDisplayStartupConfiguration
    {
        public SsisDisplayStartupConfiguration(string connectionString)
        {
            this.ConnectionString = connectionString;
        }

        public SsisDisplayStartupConfiguration(string connectionString, Guid executionId)
            : this(connectionString)
        {
            this.ExecutionId = executionId;
        }

        public SsisDisplayStartupConfiguration(string connectionString, string packageName, Guid packageId)
            : this(connectionString)
        {
            this.PackageName = packageName;
            this.PackageId = packageId;
        }

        public string ConnectionString { get; private set; }

        public Guid ExecutionId { get; private set; }

        public Guid PackageId { get; private set; }

        public string PackageName { get; private set; }
    }
}
