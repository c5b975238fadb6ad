namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    
    using log4net;
    
    using Microsoft.ReportingServices.RdlObjectModel;
    
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common;
    using GarbeNix.Common.Providers.Ssrs;
    using GarbeNix.UI;
    
    
    
    /// <summary>
    /// <para>Extracts the data from the RDL object model.</para>
    /// <para>Microsoft.ReportingServices.RdlObjectModel.DataSet (Class) : Microsoft.ReportingServices.RdlObjectModel.DataSetBase, Microsoft.ReportingServices.ReportIntrospection.IInspectedObject</para>
    /// <para>Represents a named dataset.</para>
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomDataSet : RdlomExtractBase
    {
        /// <summary>
        /// Creates a Carbon object from the original object.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The Carbon object to populate within this method.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The reporter to provide feedback.</param>
        /// <param name="referenceResolver">The reference resolver to find references on the fly.</param>
        /// <param name="itemIndex">Index number of the current item, 0-based.</param>
        /// <param name="itemsCount">Total number of items.</param>
        /// <returns>A Carbon object.</returns>
        public static ICarbonObject Read(DataSet originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataSet", (carbonObject.Parent != null) ? carbonObject.Parent.ObjectName : string.Empty, carbonObject.ObjectName));

            ProviderExtractBase.CreateProperty<AccentSensitivities>(carbonObject, "AccentSensitivity",
                () => { return originalObject.AccentSensitivity; }, filterProvider);

            ProviderExtractBase.CreateProperty<CaseSensitivities>(carbonObject, "CaseSensitivity",
                () => { return originalObject.CaseSensitivity; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "Collation",
                () => { return originalObject.Collation; }, filterProvider);

            ProviderExtractBase.CreateObject<DataSetInfo>(carbonObject, "DataSetInfo",
                () => { return originalObject.DataSetInfo; }, RdlomDataSetInfo.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateObject<IList<Field>>(carbonObject, "Fields",
                () => { return originalObject.Fields; }, RdlomIList_OfField.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateObject<IList<Filter>>(carbonObject, "Filters",
                () => { return originalObject.Filters; }, RdlomIList_OfFilter.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateProperty<InterpretSubtotalsAsDetailsTypes>(carbonObject, "InterpretSubtotalsAsDetails",
                () => { return originalObject.InterpretSubtotalsAsDetails; }, filterProvider);

            ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsModifiedSincePreview",
                () => { return originalObject.IsModifiedSincePreview; }, filterProvider);

            ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsReference",
                () => { return originalObject.IsReference; }, filterProvider);

            ProviderExtractBase.CreateProperty<KanatypeSensitivities>(carbonObject, "KanatypeSensitivity",
                () => { return originalObject.KanatypeSensitivity; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "Name",
                () => { return originalObject.Name; }, filterProvider);

            ProviderExtractBase.CreateObject<Query>(carbonObject, "Query",
                () => { return originalObject.Query; }, RdlomQuery.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateObject<SharedDataSet>(carbonObject, "SharedDataSet",
                () => { return originalObject.SharedDataSet; }, RdlomSharedDataSet.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateProperty<WidthSensitivities>(carbonObject, "WidthSensitivity",
                () => { return originalObject.WidthSensitivity; }, filterProvider);

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
