namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    /// <summary>
    /// Class for AmoMeasureGroupCollection. 
    /// contains Read method for object MeasureGroupCollection and its subobjects.
    /// Contains its and subobjects ReadDynamicNodes.
    /// </summary>
    ///<remarks>
    /// <para>
    /// This is a generated class. please do not modify it and store it in another folder
    /// </para>
    /// </remarks>
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoMeasureGroupCollection : AmoExtractBase
    {
        /// <summary>
        /// Method for reading the object MeasureGroupCollection and its sub-objects.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">when carbonObject is null</exception>
        /// <param name="originalObject">The original SSAS MeasureGroupCollection object which data is to be extracted.</param>
        /// <param name="carbonObject">The parent container carbon objects where the object MeasureGroupCollection and its sub-objects are to be stored. It cannot be null.</param>
        /// <param name="filterProvider">The filter provider which specifies what exactly is to be extracted.</param>
        /// <param name="reporter">The progress reporter to be used to report progress.</param>
        /// <param name="referenceResolver">The reference resolver passed on to the items of the collection.</param>
        /// <param name="itemIndex">The item index specifying the item number of the MeasureGroupCollection to be extracted.</param>
        /// <param name="itemsCount">The count of items in the SSAS database of type MeasureGroupCollection.</param>
        /// <returns>The CarbonFramework.ICarbonObject object pointing to the object MeasureGroupCollection and its sub-objects.</returns>
        public static ICarbonObject Read(MeasureGroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MeasureGroupCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            // standard properties
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));

            // object read
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadCount(MeasureGroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadIsFixedSize(MeasureGroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize, filterProvider);
        }

        private static void ReadIsReadOnly(MeasureGroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadIsSynchronized(MeasureGroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
        }

        private static void ReadItem(MeasureGroupCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection<MeasureGroup>(originalObject, carbonObject, AmoMeasureGroup.Read, item => item.Name, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Method of reading the dynamic nodes for the object AmoMeasureGroupCollection and its sub-objects.
        /// </summary>
        /// <param name="originalObject">The original SSAS MeasureGroupCollection object which data is to be extracted.</param>
        /// <param name="parent">The DynamicCarbonObjectNode which is parent of the dynamic nodes to be read.</param>
        /// <param name="excludedTypeNames">This is the list of typename strings which if are encountered, we skip the object read, and do not read its sub dynamic nodes, if applicable.</param>
        /// <returns>AmoMeasureGroupCollection and its sub-objects' dynamic nodes.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(MeasureGroupCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : MeasureGroupCollection", parent.ObjectName));

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseItem(MeasureGroupCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes<MeasureGroup>(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoMeasureGroup.ReadDynamicNodes);
        }
    }
}
