/*
 * Holds the saved groups of database registrations and a set of known servers, and persists both
 * as an encrypted XML file. ReadFromXml decrypts a file, loads its content, and then records the
 * file's name and write time. When SaveAfterEveryModification is on and a file name is known,
 * setting Modified to true writes the file at once. The lookup methods merge group registrations
 * and connection strings built from known servers into lists without duplicates, comparing entries
 * with ConnectionStringHelper.AreEqual. Credential lookup prefers matching registrations over
 * known-server records.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Security;
using System.Xml.Linq;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Sql.ConnectivityChecking;
using GarbeNix.Common.Sql.Helper;

namespace GarbeNix.Common.Sql.Grouping
{
    public class GroupingDatabaseList : IXElementSerializable
    {
        private const string GROUP_ENTRIES = "GroupEntries";
        private const string SERVER_ENTRIES = "ServerEntries";
        private const string ROOT_ELEMENT_NAME = "GroupingDatabaseList";
        private bool _modified;
        private EventableCollection<GroupEntry> _groupEntries;
        private string _fileName = string.Empty;
        /// <summary>
        /// Holds the time of the last load or save. FileIsMoreRecentThanLastSave compares the
        /// file's current write time against it.
        /// </summary>
        private DateTime _fileLastModified = DateTime.UtcNow;
        private EventableCollection<KnownServerRecord> _knownServers;

        public GroupingDatabaseList()
        {
            KnownServers = new EventableCollection<KnownServerRecord>();
            GroupEntries = new EventableCollection<GroupEntry>();
        }

        public EventableCollection<GroupEntry> GroupEntries
        {
            get { return _groupEntries; }
            private set { _groupEntries = value; }
        }

        public EventableCollection<KnownServerRecord> KnownServers
        {
            get { return _knownServers; }
            private set { _knownServers = value; }
        }

        public bool Modified
        {
            get { return _modified; }
            set
            {
                // The flag is stored before the save check, so the WriteToXml call below passes
                // that method's "not modified" early return.
                _modified = value;

                if (value && SaveAfterEveryModification && !string.IsNullOrEmpty(_fileName))
                {
                    WriteToXml(_fileName);
                }
            }
        }

        public bool SaveAfterEveryModification { get; set; }

        public static GroupingDatabaseList ReadFromXml(string fileName)
        {
            // Falls back to the current time if reading the file's write time throws an
            // IOException.
            DateTime lastFileWriteTime = DateTime.UtcNow;

            try
            {
                var fileInfo = new FileInfo(fileName);
                lastFileWriteTime = fileInfo.LastWriteTimeUtc;
            }
            catch (IOException)
            {
                //ignore, using DateTime.UtcNow
            }

            using (var fs = new FileStream(fileName, FileMode.Open, FileAccess.Read))
            {
                using (var rs = StreamEncrypt.Decrypt(fs))
                {
                    var list = new GroupingDatabaseList();
                    list.LoadContentFrom(rs, true);
                    list._fileLastModified = lastFileWriteTime;
                    // Loading content may mark the list modified, so the flag is cleared here.
                    // Because value is false, no save is triggered. _fileName is assigned
                    // afterwards.
                    list.Modified = false;
                    list._fileName = fileName;
                    return list;
                }
            }
        }

        /// <summary>
        /// Flattens the registrations of every group in order and keeps the first of any set of
        /// equal connection strings. For example, the same server and database registered in two
        /// groups appears once. With untestedOnly, only entries whose connectivity status is None
        /// are kept.
        /// </summary>
        public IList<string> AllRegistrations(bool untestedOnly)
        {
            var rc = new List<string>();

            foreach (var x in GroupEntries.SelectMany(x => x.Registrations))
            {
                if (!untestedOnly || ConnectivityChecker.Instance.ConnectivityStatus(x) == ConnectivityTestStatus.None)
                {
                    if (!rc.Any(q => ConnectionStringHelper.AreEqual(q, x)))
                    {
                        rc.Add(x);
                    }
                }
            }

            return rc;
        }

        /// <summary>
        /// If the write time cannot be read, both values are equal and the method returns false.
        /// WriteToXml stamps _fileLastModified after the stream has closed, so the list's own save
        /// does not count as a newer file.
        /// </summary>
        public bool FileIsMoreRecentThanLastSave(string fileName)
        {
            DateTime lastFileWriteTime = _fileLastModified;

            try
            {
                var fileInfo = new FileInfo(fileName);
                lastFileWriteTime = fileInfo.LastWriteTimeUtc;
            }
            catch (SecurityException)
            {
                //ignore, keeping _fileLastModified
            }
            catch (UnauthorizedAccessException)
            {
                //ignore, keeping _fileLastModified
            }
            catch (IOException)
            {
                //ignore, keeping _fileLastModified
            }

            return lastFileWriteTime > _fileLastModified;
        }

        /// <summary>
        /// Appends to the current collections rather than replacing them, and reads only the first
        /// GroupEntries and ServerEntries elements.
        /// </summary>
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new System.ArgumentNullException("element");
            }

            var registr = element.Elements(GROUP_ENTRIES).FirstOrDefault();

            if (registr != null)
            {
                registr.Elements().Select(x => new GroupEntry(x)).Each(GroupEntries.Add);
            }

            var kscol = element.Elements(SERVER_ENTRIES).FirstOrDefault();

            if (kscol != null)
            {
                kscol.Elements().Select(x => new KnownServerRecord(x)).Each(KnownServers.Add);
            }
        }

        /// <summary>
        /// Server and database names are compared ordinally and ignoring case against DataSource
        /// and InitialCatalog. Each matching registration adds one credential, so repeated
        /// registrations give repeated credentials.
        /// </summary>
        public IList<KnownServerCredential> GetCredentialForServerAndDatabase(string serverName, string databaseName)
        {
            var credentials = new List<KnownServerCredential>();

            foreach (var x in GroupEntries.SelectMany(x => x.Registrations))
            {
                var csb = new SqlConnectionStringBuilder(x);

                if (string.Equals(serverName, csb.DataSource, StringComparison.OrdinalIgnoreCase))
                {
                    if (string.Equals(databaseName, csb.InitialCatalog, StringComparison.OrdinalIgnoreCase))
                    {
                        credentials.Add(new KnownServerCredential(
                                            csb.UserID,
                                            csb.Password,
                                            csb.IntegratedSecurity));
                    }
                }
            }

            if (credentials.Count > 0)
            {
                return credentials;
            }

            // Used only when no registration matched. The first known server with the same name
            // supplies its Credentials list as it stands. Otherwise the empty list is returned.
            var ksr = KnownServers.Where(k => string.Equals(k.ServerName, serverName, StringComparison.OrdinalIgnoreCase)).FirstOrDefault();

            if (ksr != null)
            {
                return ksr.Credentials;
            }

            return credentials;
        }

        /// <summary>
        /// Returns null when no group matches. Names are compared ignoring case, so "Prod" finds a
        /// group named "PROD".
        /// </summary>
        public GroupEntry GetGroup(string groupName)
        {
            return GroupEntries.FirstOrDefault(ge => string.Equals(groupName, ge.GroupName, StringComparison.OrdinalIgnoreCase));
        }

        public bool GroupNameExists(string groupName)
        {
            return GetGroup(groupName) != null;
        }

        /// <summary>
        /// Builds one connection string per database of each known server, using only that server's
        /// first credential. Servers without credentials are skipped. For example, server S with
        /// databases A and B and credentials [c1, c2] yields two strings, both using c1.
        /// </summary>
        public IList<string> KnownDatabases()
        {
            var knownDBs = new List<string>();

            foreach (var ks in KnownServers)
            {
                if (ks.Credentials.Count > 0)
                {
                    foreach (var db in ks.DatabaseNames)
                    {
                        var csb = new SqlConnectionStringBuilder
                            {
                                DataSource = ks.ServerName,
                                InitialCatalog = db,
                                UserID = ks.Credentials[0].UserName,
                                Password = ks.Credentials[0].Password,
                                IntegratedSecurity = ks.Credentials[0].UseIntegratedSecurity
                            }.ConnectionString;

                        if (!knownDBs.Any(x => ConnectionStringHelper.AreEqual(csb, x)))
                        {
                            knownDBs.Add(csb);
                        }
                    }
                }
            }

            return knownDBs;
        }

        /// <summary>
        /// Registrations come first, followed by known-database strings that are not equal to any
        /// of them. untestedOnly filters only the registrations, not the known databases.
        /// </summary>
        public IList<string> RegistrationsAndKnownDatabases(bool untestedOnly)
        {
            var rc = AllRegistrations(untestedOnly);
            var kdbs = KnownDatabases();

            foreach (var dbcd in kdbs.Where(dbcd => !rc.Any(x => ConnectionStringHelper.AreEqual(x, dbcd))))
            {
                rc.Add(dbcd);
            }

            return rc;
        }

        public XElement ToXElement()
        {
            var registrations = new XElement(GROUP_ENTRIES);
            GroupEntries.Each(x => registrations.Add(x.ToXElement()));

            var kscol = new XElement(SERVER_ENTRIES);
            KnownServers.Each(x => kscol.Add(x.ToXElement()));

            return new XElement(ROOT_ELEMENT_NAME,
                                registrations,
                                kscol
                                );
        }

        /// <summary>
        /// Does nothing while the list is unmodified, even when a different file name is passed.
        /// FileMode.Create truncates an existing file before the encrypted content is written.
        /// </summary>
        public void WriteToXml(string fileName)
        {
            if (!_modified)
            {
                return;
            }

            using (var fs = new FileStream(fileName, FileMode.Create, FileAccess.Write))
            {
                using (var s = StreamEncrypt.Encrypt(fs))
                {
                    this.SaveContentTo(s, true);
                }
            }

            // These are reached only after the stream has closed without an exception. If writing
            // fails, _modified stays true and the old file name is kept.
            _modified = false;
            _fileLastModified = DateTime.UtcNow;
            _fileName = fileName;
        }
    }
}
