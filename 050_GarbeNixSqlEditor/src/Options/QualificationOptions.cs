namespace GarbeNix.SqlEditor.Options
{
    /// <summary>
    /// Options for use with qualifying names of objects, columns and parameters.
    /// </summary>
    public class QualificationOptions
    {
        /// <summary>
        /// Gets a value indicating whether [qualify server].
        /// </summary>
        public bool QualifyServer { get; private set; }

        /// <summary>
        /// Gets a value indicating whether [qualify database].
        /// </summary>
        public bool QualifyDatabase { get; private set; }

        /// <summary>
        /// Gets or sets the name of the server.
        /// </summary>
        /// <value>The name of the server.</value>
        public string ServerName { get; set; }

        /// <summary>
        /// Gets the name of the server data source. Typically the IP address or LAN name
        /// </summary>
        /// <value>The name of the server data source.</value>
        public string ServerDataSourceName { get; private set; }

        /// <summary>
        /// Gets the name of the database.
        /// </summary>
        /// <value>The name of the database.</value>
        public string DatabaseName { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="QualificationOptions"/> class.
        /// </summary>
        /// <param name="qualifyServer">Qualify the server name.</param>
        /// <param name="qualifyDatabase">Qualify the database name.</param>
        /// <param name="serverName">Name of the server.</param>
        /// <param name="serverDataSourceName">Name of the server data source.</param>
        /// <param name="databaseName">Name of the database.</param>
		public QualificationOptions(bool qualifyServer, bool qualifyDatabase, string serverName, string serverDataSourceName, string databaseName)
		{
		    // Values are stored as given with no null or empty checks, so callers must supply
		    // whichever names their qualify flags need.
		    ServerDataSourceName = serverDataSourceName;
			QualifyDatabase = qualifyDatabase;
			QualifyServer = qualifyServer;
			DatabaseName = databaseName;
		    ServerName = serverName;
		}
    }
}
