namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System.CodeDom.Compiler;
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using GarbeNix.Common.Providers.Ssas.Properties;
    using GarbeNix.Common.Messages;

    
    /// <summary>
    /// Defines the implementation of the AmoTabularTable type.
    /// </summary>
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularTable : AmoExtractBase
    {
        private static void PreProcessCarbonObject(ref global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            reporter.RootMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Resources.AmoTabularTable_Reading_table___0_____1__of__2_____, originalObject.Name, (itemIndex + 1), itemsCount), StatusMessageType.Information);
        }

        /// <summary>
        /// Performs the conversion of a <see cref="global::Microsoft.AnalysisServices.Tabular.Table"/> into 
        /// a new or empty <see cref="ICarbonObject"/> object.
        /// </summary>
        /// <param name="originalObject">The source <see cref="global::Microsoft.AnalysisServices.Tabular.Table"/> object to be converted. This value cannot be null.</param>
        /// <param name="carbonObject">The non-null destination <see cref="ICarbonObject"/> object to convert into.</param>
        /// <param name="filterProvider">The <see cref="IFilterProvider"/> that is filtering which properties of the object get converted.</param>
        /// <param name="reporter">The <see cref="IProgressReporter"/> object detailing what progress has been done during the conversion.</param>
        /// <param name="referenceResolver">The <see cref="IReferenceResolver"/> object used when parsing expressions in the object, if the object has any.</param>
        /// <param name="itemIndex">The current index of the <paramref name="originalObject"/> in a collection. The first item is 0.</param>
        /// <param name="itemsCount">The ultimate number of items that will be read. This value will be at least 1.</param>
        /// <exception cref="System.ArgumentNullException">Thrown if <paramref name="carbonObject"/> is <c>null</c>.</exception>
        /// <returns>The <see cref="ICarbonObject"/> containing the <paramref name="originalObject"/> created during this process.</returns>
        public static ICarbonObject Read(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularTable", (carbonObject.Parent == null) ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            var cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);

            if (cancel)
            {
                Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }

            Extract(() =>
            {
                ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });
            Extract(() =>
            {
                ReadColumns(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });
            Extract(() =>
            {
                ReadDataCategory(originalObject, carbonObject, filterProvider);
            });
            Extract(() =>
            {
                ReadDefaultDetailRowsDefinition(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });
            Extract(() =>
            {
                ReadDescription(originalObject, carbonObject, filterProvider);
            });
            Extract(() =>
            {
                ReadHierarchies(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });
            Extract(() =>
            {
                ReadIsHidden(originalObject, carbonObject, filterProvider);
            });
            Extract(() =>
            {
                ReadIsPrivate(originalObject, carbonObject, filterProvider);
            });
            Extract(() =>
            {
                ReadIsRemoved(originalObject, carbonObject, filterProvider);
            });
            Extract(() =>
            {
                ReadMeasures(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });
            Extract(() =>
            {
                ReadModifiedTime(originalObject, carbonObject, filterProvider);
            });
            Extract(() =>
            {
                ReadName(originalObject, carbonObject, filterProvider);
            });
            Extract(() =>
            {
                ReadObjectType(originalObject, carbonObject, filterProvider);
            });
            Extract(() =>
            {
                ReadPartitions(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });
            Extract(() =>
            {
                ReadShowAsVariationsOnly(originalObject, carbonObject, filterProvider);
            });
            Extract(() =>
            {
                ReadStructureModifiedTime(originalObject, carbonObject, filterProvider);
            });

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadAnnotations(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => {  return originalObject.Annotations; }, AmoTabularTableAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadColumns(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Columns", () => {  return originalObject.Columns; }, AmoTabularColumnCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadDataCategory(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DataCategory", () => {  return originalObject.DataCategory; }, filterProvider);
        }

        private static void ReadDefaultDetailRowsDefinition(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "DefaultDetailRowsDefinition", () => {  return originalObject.DefaultDetailRowsDefinition; }, AmoTabularDetailRowsDefinition.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadDescription(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Description", () => {  return originalObject.Description; }, filterProvider);
        }

        private static void ReadHierarchies(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Hierarchies", () => {  return originalObject.Hierarchies; }, AmoTabularHierarchyCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadIsHidden(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsHidden", () => {  return originalObject.IsHidden; }, filterProvider);
        }

        private static void ReadIsPrivate(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsPrivate", () => {  return originalObject.IsPrivate; }, filterProvider);
        }

        private static void ReadIsRemoved(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsRemoved", () => {  return originalObject.IsRemoved; }, filterProvider);
        }

        private static void ReadMeasures(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Measures", () => {  return originalObject.Measures; }, AmoTabularMeasureCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadModifiedTime(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ModifiedTime", () => {  return originalObject.ModifiedTime; }, filterProvider);
        }

        private static void ReadName(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => {  return originalObject.Name; }, filterProvider);
        }

        private static void ReadObjectType(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ObjectType", () => {  return originalObject.ObjectType; }, filterProvider);
        }

        private static void ReadPartitions(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Partitions", () => {  return originalObject.Partitions; }, AmoTabularPartitionCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadShowAsVariationsOnly(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ShowAsVariationsOnly", () => {  return originalObject.ShowAsVariationsOnly; }, filterProvider);
        }

        private static void ReadStructureModifiedTime(global::Microsoft.AnalysisServices.Tabular.Table originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "StructureModifiedTime", () => {  return originalObject.StructureModifiedTime; }, filterProvider);
        }

        /// <summary>
        /// Performs the conversion of a <see cref="global::Microsoft.AnalysisServices.Tabular.Table"/> into 
        /// a collection of <see cref="DynamicCarbonObjectNode"/> representing the native values to be stored in a dynamic object.
        /// </summary>
        /// <param name="originalObject">The non-null source <see cref="global::Microsoft.AnalysisServices.Tabular.Table"/> object to read dynamic data from.</param>
        /// <param name="parent">The parent <see cref="DynamicCarbonObjectNode"/> that is to contain the <paramref name="originalObject"/>.</param>
        /// <param name="excludedTypeNames">The <see cref="ISet{string}"/> of type names that are excluded by the client.</param>
        /// <returns>The <see cref="IEnumerable{DynamicCarbonObjectNode}"/> collection of dynamic children read from the <paramref name="originalObject"/>.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(global::Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var cancel = false;

            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularTable", parent.ObjectName));

            if (cancel)
            {
                return nodes;
            }
 
            Extract(() =>
            {
                BrowseColumns(originalObject, parent, excludedTypeNames, nodes);
            });
            Extract(() =>
            {
                BrowsePartitions(originalObject, parent, excludedTypeNames, nodes);
            });
            Extract(() =>
            {
                BrowseMeasures(originalObject, parent, excludedTypeNames, nodes);
            });
            Extract(() =>
            {
                BrowseHierarchies(originalObject, parent, excludedTypeNames, nodes);
            });
            Extract(() =>
            {
                BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes);
            });
            Extract(() =>
            {
                BrowseDefaultDetailRowsDefinition(originalObject, parent, excludedTypeNames, nodes);
            });

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
  
        private static void BrowseColumns(global::Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Columns", () => {  return originalObject.Columns; }, excludedTypeNames, AmoTabularColumnCollection.ReadDynamicNodes);
        }
 
        private static void BrowsePartitions(global::Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Partitions", () => {  return originalObject.Partitions; }, excludedTypeNames, AmoTabularPartitionCollection.ReadDynamicNodes);
        }
 
        private static void BrowseMeasures(global::Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Measures", () => {  return originalObject.Measures; }, excludedTypeNames, AmoTabularMeasureCollection.ReadDynamicNodes);
        }
 
        private static void BrowseHierarchies(global::Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Hierarchies", () => {  return originalObject.Hierarchies; }, excludedTypeNames, AmoTabularHierarchyCollection.ReadDynamicNodes);
        }
 
        private static void BrowseAnnotations(global::Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => {  return originalObject.Annotations; }, excludedTypeNames, AmoTabularTableAnnotationCollection.ReadDynamicNodes);
        }
 
        private static void BrowseDefaultDetailRowsDefinition(global::Microsoft.AnalysisServices.Tabular.Table originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "DefaultDetailRowsDefinition", () => {  return originalObject.DefaultDetailRowsDefinition; }, excludedTypeNames, AmoTabularDetailRowsDefinition.ReadDynamicNodes);
        }
    }
}
