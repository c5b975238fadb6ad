/*
 * Immutable pairing of a loaded SSIS runtime Package with the names of its project-level
 * connection managers; both values are set once by the constructor.
 */
namespace GarbeNix.Common.Providers.Ssis2017.Models
{
    using System.Collections.Generic;
    using Microsoft.SqlServer.Dts.Runtime;

    internal class SsisCatalogPackageResult
    {
        internal SsisCatalogPackageResult(Package package, IEnumerable<string> projectConnectionManagerNames)
        {
            Package = package;
            ProjectConnectionManagerNames = projectConnectionManagerNames;
        }

        internal Package Package { get; }

        internal IEnumerable<string> ProjectConnectionManagerNames { get; }
    }
}
