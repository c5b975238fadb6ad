namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using Microsoft.AnalysisServices.Tabular;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System;
    using System.Collections.Generic;
    using System.CodeDom.Compiler;
    using System.Globalization;
    
    /// <summary>
    ///     Provides basic kpi read operations.
    /// </summary>
    /// <param name="originalObject">Extract the data from this instance of the object.</param>
    /// <param name="carbonObject">Represents the current node.</param>
    /// <param name="filterProvider">The filter provider.</param>
    /// <param name="reporter">The progress reporter.</param>
    /// <param name="referenceResolver">The reference resolver.</param>
    /// <param name="itemIndex">Item number (index) of the total number of items provided.</param>
    /// <param name="itemsCount">Total number of items found.</param>
    /// <returns>
    ///     An instance of the CarbonObject.
    /// </returns>
    [GeneratedCode("GarbeNix.CodeGen","1.0.0.0")]
    public class AmoTabularKPI : AmoExtractBase
	{
        public static ICarbonObject Read(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularKPI", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
			Extract(() => ReadMeasure(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
			Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
			Extract(() => ReadStatusDescription(originalObject, carbonObject, filterProvider));
			Extract(() => ReadStatusExpression(originalObject, carbonObject, filterProvider));
			Extract(() => ReadStatusGraphic(originalObject, carbonObject, filterProvider));
			Extract(() => ReadTargetDescription(originalObject, carbonObject, filterProvider));
			Extract(() => ReadTargetExpression(originalObject, carbonObject, filterProvider));
			Extract(() => ReadTargetFormatString(originalObject, carbonObject, filterProvider));
			Extract(() => ReadTrendDescription(originalObject, carbonObject, filterProvider));
			Extract(() => ReadTrendExpression(originalObject, carbonObject, filterProvider));
			Extract(() => ReadTrendGraphic(originalObject, carbonObject, filterProvider));
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadAnnotations(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
			ProviderExtractBase.CreateObject<KPIAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularKPIAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadDescription(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }

        private static void ReadIsRemoved(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        private static void ReadMeasure(KPI originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
			ProviderExtractBase.CreateDeferredReference<Measure>(() => originalObject.Measure, "Measure", "Direct", carbonObject, referenceResolver);
        }

        private static void ReadModifiedTime(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }

        private static void ReadObjectType(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }

        private static void ReadStatusDescription(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "StatusDescription", () => originalObject.StatusDescription, filterProvider);
        }

        private static void ReadStatusExpression(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "StatusExpression", () => originalObject.StatusExpression, filterProvider);
        }

        private static void ReadStatusGraphic(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "StatusGraphic", () => originalObject.StatusGraphic, filterProvider);
        }

        private static void ReadTargetDescription(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "TargetDescription", () => originalObject.TargetDescription, filterProvider);
        }

        private static void ReadTargetExpression(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "TargetExpression", () => originalObject.TargetExpression, filterProvider);
        }

        private static void ReadTargetFormatString(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "TargetFormatString", () => originalObject.TargetFormatString, filterProvider);
        }

        private static void ReadTrendDescription(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "TrendDescription", () => originalObject.TrendDescription, filterProvider);
        }

        private static void ReadTrendExpression(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "TrendExpression", () => originalObject.TrendExpression, filterProvider);
        }

        private static void ReadTrendGraphic(KPI originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<string>(carbonObject, "TrendGraphic", () => originalObject.TrendGraphic, filterProvider);
        }

        /// <summary>
        ///     Reads the child items from the object model.
        /// </summary>
        /// <param name="originalObject">Extract the data from this instance of the object.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="excludedTypeNames">A list of object types to prevent from loading.</param>
        /// <returns>
        ///     A list of <see cref="DynamicCarbonObjectNode"/>.
        /// </returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(KPI originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularKPI", parent.ObjectName));

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseAnnotations(KPI originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
			ProviderExtractBase.AddDynamicNode<KPIAnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularKPIAnnotationCollection.ReadDynamicNodes);
        }
	}
}
