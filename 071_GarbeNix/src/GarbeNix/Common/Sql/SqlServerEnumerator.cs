using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Sql;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Sql
{
    /// <summary>
    /// Finds SQL Server instances on the network and keeps a saved list of the found server names.
    /// </summary>
    public class SqlServerEnumerator
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SqlServerEnumerator"/> class and loads the previously saved server names.
        /// </summary>
        private SqlServerEnumerator()
        {
            // Saved names are loaded once, when the lazy singleton is first created; a missing or
            // unreadable file leaves the list empty.
            try
            {
                var savedNames = new ServerNameList();
                savedNames.LoadContentFrom(_saveFileName);
                _foundSqlServerNames.AddRange(savedNames);
            }
            catch (IOException)
            {} //File probably doesn't exist, and that's okay.
        }

        private static readonly object _lockObject = new object();

        static readonly string _saveFileName = CoreStorageProvider.Path + "FoundServerList.xml";

        private bool _active;
        private bool _searchDone;

        /// <summary>
        /// The lazy instance is thread-safe, so only one enumerator is ever built and the saved
        /// file is read once.
        /// </summary>
        private static readonly Lazy<SqlServerEnumerator> _instance = new Lazy<SqlServerEnumerator>(() => new SqlServerEnumerator(), true);

        private readonly List<Action> _completedActions = new List<Action>();

        private readonly List<string> _foundSqlServerNames = new List<string>();

        /// <summary>
        /// Gets a value indicating whether a search is running.
        /// </summary>
        public static bool Active
        {
            get
            {
                lock (_lockObject)
                {
                    return _instance.Value._active;
                }
            }
        }

        /// <summary>
        /// Lists the Servers.
        /// </summary>
        public static IEnumerable<string> Servers
        {
            get
            {
                lock (_lockObject)
                {
                    // This returns a copy taken under the lock, so a caller enumerating it is not
                    // affected while a search or AddServerName changes the list.
                    return _instance.Value._foundSqlServerNames.ToList();
                }
            }
        }


        /// <summary>
        /// Adds a server name to the list if it is not there yet and saves the list.
        /// </summary>
        /// <param name="serverName">The server name to add.</param>
        public static void AddServerName(string serverName)
        {
            lock (_lockObject)
            {
                // Duplicates are checked case-insensitively here, but a network search uses
                // case-sensitive Contains, so names differing only in case can still pile up.
                if (!_instance.Value._foundSqlServerNames.Any(x => string.Equals(serverName, x, StringComparison.OrdinalIgnoreCase)))
                {
                    _instance.Value._foundSqlServerNames.Add(serverName);
                    try
                    {
                        var namesToSave = new ServerNameList(_instance.Value._foundSqlServerNames);
                        // The file is rewritten only when a new name was added; save failures
                        // leave the in-memory list as it is.
                        namesToSave.SaveContentTo(_saveFileName);
                    }
                    catch (IOException)
                    {} //Meh, that didn't work. No biggie though.
                }
            }
        }

        /// <summary>
        /// Starts a search for SQL Server instances unless one is running or has already been done.
        /// </summary>
        /// <param name="forceSearch">True to search again even when a search has already been done.</param>
        /// <param name="callback">The action to invoke when the search is complete.</param>
        /// <returns>True if a new search was started.</returns>
        public static bool PerformSearch(bool forceSearch, Action callback)
        {
            lock (_lockObject)
            {
                // The callback is queued even when no new search starts, so it runs when the
                // search already under way finishes; with no search running it waits for a later
                // one.
                _instance.Value._completedActions.Add(callback);
                // A search runs only when none is active, and a repeat needs forceSearch once one
                // has finished.
                if ((!_instance.Value._searchDone || forceSearch) && !_instance.Value._active)
                {
                    _instance.Value._active = true;
                    new Thread(_instance.Value.FindSqlServersThread) { Name = @"Find SQL Servers Thread" }.Start();
                    return true;
                }
            }
            return false;
        }

        private void FindSqlServersThread()
        {
            // The network browse blocks and runs outside the lock, so readers of Active and
            // Servers are not held up while it runs.
            DataTable rows;
            try
            {
                rows = SqlDataSourceEnumerator.Instance.GetDataSources();
            }
            catch (Exception)
            {
                // A failed browse finds no servers; the search still completes below.
                rows = new DataTable();
            }
            var actions = new List<Action>();
            lock (_lockObject)
            {
                foreach (DataRow row in rows.Rows)
                {
                    var sqlServerName = row["ServerName"].ToString();
                    if (row["InstanceName"] != null && row["InstanceName"].ToString().Length > 0)
                    {
                        // Named instances are stored as server\instance, and default instances as
                        // the bare server name.
                        sqlServerName += @"\" + row["InstanceName"];
                    }
                    if (!_foundSqlServerNames.Contains(sqlServerName))
                    {
                        _foundSqlServerNames.Add(sqlServerName);
                    }
                }
                _instance.Value._active = false;
                _searchDone = true;
                // Callbacks are copied and cleared under the lock but invoked after it is
                // released, so a callback may safely call PerformSearch again.
                actions.AddRange(_completedActions);
                _completedActions.Clear();
            }
            actions.Each(x => x.Invoke());
            try
            {
                // The list is saved after the callbacks run and outside the lock, from a copy
                // taken under the lock.
                var namesToSave = new ServerNameList(Servers);
                namesToSave.SaveContentTo(_saveFileName);
            }
            catch (IOException)
            {} //Meh, that didn't work. No biggie though.
        }

        private class ServerNameList : IXElementSerializable, IEnumerable<string>
        {
            /// <summary>
            /// Initializes a new instance of the <see cref="ServerNameList"/> class.
            /// </summary>
            public ServerNameList()
            {
                _strings = new List<string>();
            }
            /// <summary>
            /// Initializes a new instance of the <see cref="ServerNameList"/> class.
            /// </summary>
            /// <param name="strings">The server names to hold.</param>
            public ServerNameList(IEnumerable<string> strings)
            {
                _strings = new List<string>(strings);
            }
            private readonly List<string> _strings;

            /// <summary>
            /// Constructs this instance from an XElement.
            /// </summary>
            /// <param name="element">The element holding the server names.</param>
            public void FromXElement(XElement element)
            {
                if (element != null)
                {
                    // Every child element's text is read as a server name, whatever its element
                    // name.
                    element.Elements().Each(x => _strings.Add(x.Value));
                }
            }

            /// <summary>
            /// Returns an enumerator object.
            /// </summary>
            /// <returns>An enumerator over the server names.</returns>
            public IEnumerator<string> GetEnumerator()
            {
                return _strings.GetEnumerator();
            }

            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
                return GetEnumerator();
            }

            /// <summary>
            /// Constructs an XElement that represents the state of the current instance.
            /// </summary>
            /// <returns>A Servers element with one Server element per name.</returns>
            public XElement ToXElement()
            {
                var servers = new XElement("Servers");
                _strings.Each(server => servers.Add(new XElement("Server", server)));
                return servers;
            }
        }
    }
}
