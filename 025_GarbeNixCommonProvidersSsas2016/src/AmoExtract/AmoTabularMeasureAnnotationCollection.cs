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
    ///     Provides basic measureAnnotation read operations.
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
    public class AmoTabularMeasureAnnotationCollection : AmoExtractBase
	{
        public static ICarbonObject Read(MeasureAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularMeasureAnnotationCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadCount(MeasureAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsReadOnly(MeasureAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadItem(MeasureAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
			ProviderExtractBase.CreateCollection<Annotation>(originalObject, carbonObject, AmoTabularAnnotation.Read, item => item.Name, filterProvider, reporter, referenceResolver);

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
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(MeasureAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularMeasureAnnotationCollection", parent.ObjectName));

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseItem(MeasureAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
			ProviderExtractBase.AddDynamicCollectionNodes<Annotation>(originalObject, parent, nodes, (item) => item.Name, excludedTypeNames, AmoTabularAnnotation.ReadDynamicNodes);
        }
	}
}
