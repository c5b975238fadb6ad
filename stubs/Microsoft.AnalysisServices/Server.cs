// Stands in for the AMO Server (Microsoft.AnalysisServices.Server). No Analysis Services server exists here:
// Connect attaches to an in-memory server instance named by the connection string's data source, so every
// Server connected to the same name sees the same databases. Execute runs no commands (there is no engine)
// and answers with an XMLA error saying so.
using System;
using System.Collections.Generic;
using System.Data.Common;

namespace Microsoft.AnalysisServices
{
    public partial class Server : IDisposable
    {
        /// <summary>The in-memory server instances, by data source name.</summary>
        private static readonly Dictionary<string, DatabaseCollection> Instances = new Dictionary<string, DatabaseCollection>(StringComparer.OrdinalIgnoreCase);

        private DatabaseCollection _databases;
        private ConnectionInfo _connectionInfo;

        public bool Connected { get; private set; }

        public string ConnectionString { get; private set; }

        public ConnectionInfo ConnectionInfo => _connectionInfo ?? (_connectionInfo = Adopt(new ConnectionInfo()));

        public DatabaseCollection Databases => _databases ?? (_databases = new DatabaseCollection(this));

        /// <summary>
        /// Attaches to the in-memory instance named by the data source of the connection string (or by the
        /// whole string when it holds no key=value pairs). The first connection to a name creates the instance.
        /// </summary>
        public void Connect(string connectionString)
        {
            if (string.IsNullOrWhiteSpace(connectionString))
            {
                throw new ArgumentException("A connection string or server name is needed.", nameof(connectionString));
            }

            var dataSource = connectionString.Trim();
            string catalog = null;
            if (connectionString.Contains("="))
            {
                var builder = new DbConnectionStringBuilder { ConnectionString = connectionString };
                dataSource = Value(builder, "Data Source") ?? Value(builder, "DataSource") ?? Value(builder, "Server");
                catalog = Value(builder, "Initial Catalog") ?? Value(builder, "Catalog");
                ConnectionInfo.UserID = Value(builder, "User ID");
                ConnectionInfo.Password = Value(builder, "Password");
                if (string.IsNullOrWhiteSpace(dataSource))
                {
                    throw new ArgumentException("The connection string names no data source.", nameof(connectionString));
                }
            }

            lock (Instances)
            {
                if (Instances.TryGetValue(dataSource, out var shared))
                {
                    _databases = shared;
                    shared.Parent = this;
                    foreach (ModelComponent database in shared)
                    {
                        database.Parent = this;
                    }
                }
                else
                {
                    Instances[dataSource] = Databases;
                }
            }

            Name = ID = dataSource;
            ConnectionInfo.Server = dataSource;
            ConnectionInfo.Catalog = catalog;
            ConnectionString = connectionString;
            Connected = true;
        }

        public void Disconnect()
        {
            Connected = false;
        }

        public void Dispose()
        {
            Disconnect();
        }

        /// <summary>The in-memory server has no engine: the command is not run and the result carries an error.</summary>
        public XmlaResultCollection Execute(string command)
        {
            if (!Connected)
            {
                throw new InvalidOperationException("The server is not connected.");
            }

            var result = new XmlaResult();
            result.Messages.Add(new XmlaError(0, "The in-memory Analysis Services stand-in runs no commands.", "Microsoft.AnalysisServices", null));
            var results = new XmlaResultCollection();
            results.Add(result);
            return results;
        }

        private static string Value(DbConnectionStringBuilder builder, string key)
        {
            return builder.TryGetValue(key, out var value) ? Convert.ToString(value) : null;
        }
    }
}
