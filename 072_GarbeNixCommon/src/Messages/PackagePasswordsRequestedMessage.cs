/*
 * Message carrying the FileSystemObject items listed as packages needing passwords. The sequence
 * is stored as given and fixed through a private setter.
 */
namespace GarbeNix.Common.Messages
{
    using System.Collections.Generic;
    using Wrappers;

    public class PackagePasswordsRequestedMessage
    {
        public PackagePasswordsRequestedMessage(IEnumerable<FileSystemObject> packagesNeedingPasswords)
        {
            this.PackagesNeedingPasswords = packagesNeedingPasswords;
        }

        public IEnumerable<FileSystemObject> PackagesNeedingPasswords { get; private set; }
    }
}
