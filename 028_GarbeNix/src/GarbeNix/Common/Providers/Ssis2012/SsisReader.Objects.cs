using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Providers.Ssis2017;
using GarbeNix.UI.Activities;
using Microsoft.SqlServer.Dts.Runtime;
using SsisStrings = GarbeNix.Common.Providers.Ssis2017.Properties.Strings;

namespace GarbeNix.Common.Providers.Ssis2012
{
    public partial class SsisReader
    {
        /// <summary>
        /// Reads every stored object to read under one root (SQL Server version and protection level assigned
        /// first, passwords through ProcessRootItem), then finishes the tree with FinalizeObjects.
        /// </summary>
        private ICarbonObjectRoot ReadObjectsWithStoredFiles(IFilterProvider preFilterProvider, IReferenceResolver referenceResolver, ActivityMessageNode rootMessageNode)
        {
            _rootMessageNode = rootMessageNode;

            var sourceProvider = new SsisSourceProvider(_packageHelper);
            var root = new CarbonObjectRoot(SsisStrings.SsisReader_Objects_Label, typeof(Package), ProviderUniqueId);
            _objectsToRead.Each(x =>
            {
                sourceProvider.AssignSqlServerVersion(x, true);
                x.IsSqlServerVersionKnown = (int)x.SqlServerVersion >= (int)SqlServerVersion.Sql2000;
                ProcessRootItem(x, root, preFilterProvider);
            });

            return FinalizeObjects(preFilterProvider, root);
        }
    }
}
