namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssrs;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomMapDataRegion : RdlomExtractBase
    {
        public static ICarbonObject Read(
            MapDataRegion originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : MapDataRegion",
                    carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
                    ((ICarbonObjectNameTree) carbonObject).ObjectName));
            CreateProperty(
                carbonObject,
                "DataSetName",
                () => originalObject.DataSetName,
                filterProvider);
            CreateObject(
                carbonObject,
                "Filters",
                () => originalObject.Filters,
                RdlomIList_OfFilter.Read,
                filterProvider,
                reporter,
                referenceResolver);
            CreateObject(
                carbonObject,
                "MapMember",
                () => originalObject.MapMember,
                RdlomMapMember.Read,
                filterProvider,
                reporter,
                referenceResolver);
            CreateProperty(
                carbonObject,
                "Name",
                () => originalObject.Name,
                filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree) carbonObject).ObjectName));
            return carbonObject;
        }
    }
}
