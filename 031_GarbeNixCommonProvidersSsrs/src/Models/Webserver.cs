using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SqlClient;

namespace GarbeNix.Common.Providers.Ssrs.Models
{
    /// <summary>
    /// A report server web service (ReportService2010.asmx) known by an alias.
    /// </summary>
    public class Webserver
    {
        public string Alias { get; set; }

        public Uri WebserverUri { get; set; }

        public string UserName { get; set; }

        public string Password { get; set; }

        public override string ToString()
        {
            return Alias;
        }
    }

    /// <summary>
    /// The report servers of the settings; WebserverCollectionTypeConverter writes and reads them as XML.
    /// </summary>
    [TypeConverter(typeof(WebserverCollectionTypeConverter))]
    public class WebserverCollection : List<Webserver>
    {
        public WebserverCollection()
        {
        }

        public WebserverCollection(IEnumerable<Webserver> webservers) : base(webservers)
        {
        }
    }

    /// <summary>
    /// A SQL Server machine found on the network or in the registry, with its instances and the credentials to
    /// connect with.
    /// </summary>
    public class DatabaseServer
    {
        private readonly List<string> _instances = new List<string>();

        public string ServerName { get; set; }

        public string UserName { get; set; }

        public string Password { get; set; }

        public bool IsWindowsAuthentication { get; set; }

        public int ConnectTimeoutInSeconds { get; set; }

        /// <summary>The named instances (null or empty for the default instance).</summary>
        public IEnumerable<string> Instances
        {
            get { return _instances; }
        }

        public void AddInstances(IEnumerable<string> instances)
        {
            if (instances != null)
            {
                _instances.AddRange(instances);
            }
        }

        /// <summary>
        /// The connection string to the master database of the instance (the default instance when it is blank).
        /// </summary>
        public string FormulateConnectionString(string instanceName)
        {
            var builder = new SqlConnectionStringBuilder
            {
                DataSource = ServerName + (string.IsNullOrWhiteSpace(instanceName) ? string.Empty : "\\" + instanceName),
                InitialCatalog = "master",
                IntegratedSecurity = IsWindowsAuthentication
            };

            if (ConnectTimeoutInSeconds > 0)
            {
                builder.ConnectTimeout = ConnectTimeoutInSeconds;
            }

            if (!IsWindowsAuthentication)
            {
                builder.UserID = UserName ?? string.Empty;
                builder.Password = Password ?? string.Empty;
            }

            return builder.ConnectionString;
        }

        public override string ToString()
        {
            return ServerName;
        }
    }

    /// <summary>
    /// A database of a SQL Server instance; it is disabled when it is no report server database.
    /// </summary>
    public class Database
    {
        public Database(DatabaseServer server)
        {
            Server = server;
        }

        public DatabaseServer Server { get; private set; }

        public string DatabaseName { get; set; }

        public bool IsDisabled { get; set; }

        public override string ToString()
        {
            return DatabaseName;
        }
    }
}
