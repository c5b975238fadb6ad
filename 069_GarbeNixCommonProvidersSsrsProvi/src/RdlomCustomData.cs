namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq.Expressions;
    using System.Runtime.CompilerServices;
    using log4net;
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.Common;
    using GarbeNix.Common.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using MASTER = GarbeNix.Common.Providers.Ssrs;

    /// <summary>
    ///	This class extracts data to a SIFCustomData
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomCustomData : RdlomExtractBase
    {
        /// <summary>
        ///	Reads all properties of object CustomData, into a SIFCustomData
        /// </summary>
        /// <param name="originalObject">The strogly typed object being parsed</param>
        /// <param name="carbonObject">The parent SIF object</param>
        /// <param name="filterProvider">Contains rules about what to include in the results</param>
        /// <param name="reporter">Reporting for progress UI</param>
        /// <param name="referenceResolver">Allows for linking of outside tables</param>
        public static ICarbonObject Read(CustomData originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CustomData", (carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName), ((ICarbonObjectNameTree)carbonObject).ObjectName));

            ProviderExtractBase.CreateObject<IEnumerable<Group>>(carbonObject, "AllGroups", () => originalObject.AllGroups, RdlomIEnumerable_OfGroup.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateObject<DataHierarchy>(carbonObject, "DataColumnHierarchy", () => originalObject.DataColumnHierarchy, RdlomDataHierarchy.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateObject<DataHierarchy>(carbonObject, "DataRowHierarchy", () => originalObject.DataRowHierarchy, RdlomDataHierarchy.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateObject<IList<IList<IList<DataValue>>>>(carbonObject, "DataRows", () => originalObject.DataRows, RdlomIList_OfIList_OfIList_OfDataValue.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "DataSetName", () => originalObject.DataSetName, filterProvider);

            ProviderExtractBase.CreateObject<IList<Filter>>(carbonObject, "Filters", () => originalObject.Filters, RdlomIList_OfFilter.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateObject<IList<SortExpression>>(carbonObject, "SortExpressions", () => originalObject.SortExpressions, RdlomIList_OfSortExpression.Read, filterProvider, reporter, referenceResolver);


            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }
    }
}
