namespace GarbeNix.Common.Providers.Ssrs
{
    using System;
    using System.Collections.Generic;
    using System.Data.Sql;
    using Microsoft.Win32;
    using Models;
    using System.Linq;

    /// <summary>
    /// Encapsulates the process for finding databases.
    /// </summary>
    public class SqlServerEnumerator
    {
        /// <summary>
        /// The _server list
        /// </summary>
        private readonly List<DatabaseServer> _serverList;

        /// <summary>
        /// Initializes a new instance of the <see cref="SqlServerEnumerator"/> class.
        /// </summary>
        public SqlServerEnumerator()
        {
            // The list is shared by the registry walk and the network search; each search starts
            // it afresh.
            _serverList = new List<DatabaseServer>();
        }

        /// <summary>
        /// Enumerates the key.
        /// </summary>
        /// <param name="rk">The rk.</param>
        private void EnumerateKey(RegistryKey rk)
        {
            foreach (var value in rk.GetValueNames())
            {
                // Skips the local alias and any name already listed, so a server registered in
                // several groups appears once.
                if (value != "(local)" && _serverList.Count(x => string.CompareOrdinal(value, x.ServerName) == 0) < 1)
                {
                    _serverList.Add(new DatabaseServer { ServerName = value });
                }
            }

            // Registered servers can sit in nested groups, so each subkey is walked recursively.
            foreach (var str in rk.GetSubKeyNames())
            {
                using (var key = rk.OpenSubKey(str))
                    EnumerateKey(key);
            }
        }

        /// <summary>
        /// Enumerates all registered servers.
        /// </summary>
        /// <returns>Enumerable registered servers.</returns>
        public IEnumerable<DatabaseServer> PerformServerSearch(bool isWindowsAuthentication, string userName, string password)
        {
            // The network browse runs first and can take several seconds; its result does not
            // depend on the registry walk.
            var dataTable = SqlDataSourceEnumerator.Instance.GetDataSources();
            _serverList.Clear();
            // A missing key yields null, and then no registered servers are read.
            using (var key = Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Microsoft SQL Server\80\Tools\SQLEW\Registered Servers X"))
            {
                if (key != null)
                    EnumerateKey(key);
            }

            var source = new Dictionary<string, List<string>>();

            // Rows are grouped by server name so each server keeps a list of its distinct instance
            // names.
            foreach (var row in dataTable.Rows.Cast<System.Data.DataRow>())
            {
                var server = row["ServerName"].ToString();
                // A default instance has no instance name, so this is null and a null entry is
                // added to the list.
                var instance = row["InstanceName"] as string;

                if (source.ContainsKey(server) && !source[server].Contains(instance))
                    source[server].Add(instance);
                else if (!source.ContainsKey(server))
                    source.Add(server, new List<string> { instance });
            }

            // The registered servers found above are returned with the same credentials as the
            // servers found on the network.
            _serverList.ForEach(x => { x.UserName = userName; x.Password = password; x.IsWindowsAuthentication = isWindowsAuthentication; });

            // add to database server collection
            foreach (var listing in source.Keys)
            {
                var server = new DatabaseServer
                {
                    ServerName = listing,
					UserName = userName,
					Password = password,
					IsWindowsAuthentication = isWindowsAuthentication
                };

                server.AddInstances(source[listing]);

                _serverList.Add(server);
            }

            // The returned sequence wraps the shared list, so a later search call changes what an
            // earlier caller enumerates.
            return _serverList.AsEnumerable();
        }
    }
}
