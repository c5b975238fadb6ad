/*
 * Sealed message carrying two sequences: FileSystemObject items and available SqlServerVersion
 * values. The constructor takes the file system objects first, and it stores both references
 * without copying them or checking for null.
 */
namespace GarbeNix.Common.Messages
{
    using System.Collections.Generic;
    using Enums;
    using Wrappers;

    public sealed class PackagePasswordsLoadedMessage
    {
        public PackagePasswordsLoadedMessage(
            IEnumerable<FileSystemObject> fileSystemObjects,
            IEnumerable<SqlServerVersion> availableSqlServerVersions)
        {
            this.AvailableSqlServerVersions = availableSqlServerVersions;
            this.FileSystemObjects = fileSystemObjects;
        }

        public IEnumerable<FileSystemObject> FileSystemObjects { get; private set; }

        public IEnumerable<SqlServerVersion> AvailableSqlServerVersions { get; private set; }
    }
}
