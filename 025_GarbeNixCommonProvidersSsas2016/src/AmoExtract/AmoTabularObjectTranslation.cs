using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Data.Common;
using System.Globalization;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Microsoft.AnalysisServices.Tabular;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    /// <summary>Class to extract information from ObjectTranslation objects</summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularObjectTranslation : AmoExtractBase
    {
        private static void ExtractName(MetadataObject originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
            {
                string name = string.Empty;
                string parentName = string.Empty;
                switch (originalObject.ObjectType)
                {
                    case ObjectType.DataSource:
                        DataSource asDataSource = originalObject as DataSource;
                        if (asDataSource != null)
                        {
                            name = asDataSource.Name;
                        }
                        break;

                    case ObjectType.Table:
                        Table asTable = originalObject as Table;
                        if (asTable != null)
                        {
                            name = asTable.Name;
                        }
                        break;

                    case ObjectType.Column:
                        Column asColumn = originalObject as Column;
                        if (asColumn != null)
                        {
                            name = asColumn.Name;
                            parentName = asColumn.Table.Name;
                        }
                        break;

                    case ObjectType.Partition:
                        Partition asPartition = originalObject as Partition;
                        if (asPartition != null)
                        {
                            name = asPartition.Name;
                            parentName = asPartition.Table.Name;
                        }
                        break;

                    case ObjectType.Measure:
                        Measure asMeasure = originalObject as Measure;
                        if (asMeasure != null)
                        {
                            name = asMeasure.Name;
                            parentName = asMeasure.Table.Name;
                        }
                        break;

                    case ObjectType.Hierarchy:
                        Hierarchy asHierarchy = originalObject as Hierarchy;
                        if (asHierarchy != null)
                        {
                            name = asHierarchy.Name;
                            parentName = asHierarchy.Table.Name;
                        }
                        break;

                    case ObjectType.Level:
                        Level asLevel = originalObject as Level;
                        if (asLevel != null)
                        {
                            name = asLevel.Name;
                            parentName = asLevel.Hierarchy.Name;
                        }
                        break;

                    case ObjectType.Perspective:
                        Perspective asPerspective = originalObject as Perspective;
                        if (asPerspective != null)
                        {
                            name = asPerspective.Name;
                        }
                        break;
                }

                if (!String.IsNullOrEmpty(name))
                {
                    ProviderExtractBase.CreateProperty(carbonObject, "name", () => name, filterProvider);
                }
                if (!String.IsNullOrEmpty(parentName))
                {
                    ProviderExtractBase.CreateProperty(carbonObject, "parentName", () => parentName, filterProvider);
                }
            }

        private static void PostProcessCarbonObject(ref ObjectTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ExtractName(originalObject.Object, carbonObject, filterProvider);
        }

        /// <summary>Read populates the properties of a CarbonObject based upon an ObjectTranslation</summary>
        /// <param name="originalObject">ObjectTranslation that you wish to have values read from.</param>
        /// <param name="carbonObject">CarbonObject that you wish to have values populate.</param>
        /// <returns>A populated CarbonObject</returns>
        public static ICarbonObject Read(ObjectTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularObjectTranslation", (carbonObject.Parent == null) ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObject(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadProperty(originalObject, carbonObject, filterProvider));
            Extract(() => ReadValue(originalObject, carbonObject, filterProvider));

            PostProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadIsRemoved(ObjectTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) { ProviderExtractBase.CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider); }

        private static void ReadModifiedTime(ObjectTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) { ProviderExtractBase.CreateProperty(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider); }

        private static void ReadObject(ObjectTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) { ProviderExtractBase.CreateObject(carbonObject, "Object", () => originalObject.Object, AmoTabularMetadataObject.Read, filterProvider, reporter, referenceResolver); }

        private static void ReadObjectType(ObjectTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) { ProviderExtractBase.CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider); }

        private static void ReadProperty(ObjectTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) { ProviderExtractBase.CreateProperty(carbonObject, "Property", () => originalObject.Property, filterProvider); }

        private static void ReadValue(ObjectTranslation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) { ProviderExtractBase.CreateProperty(carbonObject, "Value", () => originalObject.Value, filterProvider); }

        /// <summary>Reads dynamic nodes from the objectTranslation object.</summary>
        /// <param name="originalObject">ObjectTranslation that you wish to have nodes read from.</param>
        /// <param name="parent">the parent of the child nodes that we add.</param>
        /// <param name="excludedTypeNames">ISet of strings that holds names of types that are to be ignored during the loading of the child objects.</param>
        /// <returns>IEnumerable of child DynamicCarbonObjectNodes to add to the tree.</returns>
        /// <remarks>Reads through the Properties of the object and uses
        /// the AddDynamicNode method to read through the properties of
        /// complex types and lists.  No nodes are added for primitive
        /// values..</remarks>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ObjectTranslation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool shouldBrowse = true;
            var nodes = new List<DynamicCarbonObjectNode>();
            
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularObjectTranslation", parent.ObjectName));

            if (!shouldBrowse)
                return nodes;

            Extract(() => BrowseObject(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseObject(ObjectTranslation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) { ProviderExtractBase.AddDynamicNode(parent, nodes, "Object", () => originalObject.Object, excludedTypeNames, AmoTabularMetadataObject.ReadDynamicNodes); }
    }
}
