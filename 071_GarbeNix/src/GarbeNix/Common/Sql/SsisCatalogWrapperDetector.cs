/*
 * Holds one lazily created SsisCatalogWrapperDetector and exposes its ISsisCatalogWrapper entries,
 * newest provider version first.
 */
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Composition;
using GarbeNix.Common.Sql.Interface;

namespace GarbeNix.Common.Sql
{
    public sealed class SsisCatalogWrapperDetector : ComposableFactory<ISsisCatalogWrapper>
    {
        private SsisCatalogWrapperDetector()
        {
        }

        private static readonly object _lockObject = new object();

        private static SsisCatalogWrapperDetector _instance;

        public static IEnumerable<ISsisCatalogWrapper> SsisCatalogWrappers
        {
            get
            {
                Initialize();
                // Initialize runs on every read, so _instance is set before Entries is used; the
                // highest ProviderSqlServerVersion comes first.
                return _instance.Entries.OrderByDescending(x => x.ProviderSqlServerVersion);
            }
        }

        public static void Initialize()
        {
            lock (_lockObject)
            {
                // Creation happens under the lock, so concurrent first calls build only one
                // instance.
                if (_instance != null) return;
                _instance = new SsisCatalogWrapperDetector();
            }
        }
    }
}
