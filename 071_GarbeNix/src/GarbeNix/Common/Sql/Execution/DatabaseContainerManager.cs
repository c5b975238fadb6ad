/*
 * Builds and saves versioned database container files. Creation writes version 1, with a script
 * that records the version in a named extended property. Updating loads the existing file, adds a
 * migration for the next version, replaces the create scripts, and writes over the same file.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Sql.Execution
{
    public static class DatabaseContainerManager
    {
        public static DatabaseContainer CreateDatabaseContainer(string fileName, IEnumerable<string> createScripts,
                                                          string versioningPropertyName,
                                                          SqlServerVersion minimumServerVersion)
        {
            // The added script comes after the caller's scripts and sets the named property to 1.
            var allScripts = createScripts.Concat(new[] {"sp_addextendedproperty @name = '" + EscapeLiteral(versioningPropertyName) + "', @value = N'" + 1.ToString(CultureInfo.InvariantCulture) + "'"});
            var container = new DatabaseContainer(minimumServerVersion, 1, allScripts, Enumerable.Empty<DatabaseVersion>(), versioningPropertyName);
            container.SaveContentTo(fileName);
            return container;
        }

        public static DatabaseContainer UpdateDatabaseContainer(string fileName, IEnumerable<string> migrateScripts,
                                                          IEnumerable<string> createScripts)
        {
            var file = new FileInfo(fileName);
            if (!file.Exists)
            {
                throw new InvalidOperationException("Container file must exist to be updated");
            }
            var databaseContainer = new DatabaseContainer();
            databaseContainer.LoadContentFrom(fileName);
            // For example, if the latest version is 3, the new migration is 4, and its last script
            // updates the property to 4.
            var nextVersion = databaseContainer.LatestVersion + 1;
            var versions = databaseContainer.Versions.ToList();
            versions.Add(new DatabaseVersion(nextVersion, migrateScripts.Concat(new[]{"sp_updateextendedproperty @name = '" + EscapeLiteral(databaseContainer.VersioningPropertyName) + "', @value = N'" + nextVersion.ToString(CultureInfo.InvariantCulture) + "'"})));
            // The create scripts describe the schema at nextVersion, so a database built from them
            // gets that number directly instead of replaying migrations.
            var allScripts = createScripts.Concat(new[] { "sp_addextendedproperty @name = '" + EscapeLiteral(databaseContainer.VersioningPropertyName) + "', @value = N'" + nextVersion.ToString(CultureInfo.InvariantCulture) + "'" });
            var container = new DatabaseContainer(databaseContainer.MinimumCompatibleServerVersion, databaseContainer.LatestVersion+1, allScripts, versions, databaseContainer.VersioningPropertyName);
            container.SaveContentTo(fileName);
            return container;
        }

        private static string EscapeLiteral(string value)
        {
            // Doubling single quotes keeps the name inside the SQL string literal; null is
            // returned unchanged.
            return value == null ? null : value.Replace("'", "''");
        }
    }
}
