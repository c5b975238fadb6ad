using System;
using System.Collections.Generic;
using Microsoft.AnalysisServices.Tabular;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Globalization;
using System.CodeDom.Compiler;

namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    // -----------------------------------------------------------------------------------------------------------------
    // Class: AmoTabularVariation
    // Provider type: GarbeNix.Common.Providers.Ssas2017
    // Object type: TabularVariation
    // -----------------------------------------------------------------------------------------------------------------
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularVariation : AmoExtractBase
    {
        public static ICarbonObject Read(Variation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new System.ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularVariation", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver) );
            Extract(() => ReadColumn(originalObject, carbonObject, filterProvider, reporter, referenceResolver) );
            Extract(() => ReadDefaultColumn(originalObject, carbonObject, filterProvider, reporter, referenceResolver) );
            Extract(() => ReadDefaultHierarchy(originalObject, carbonObject, filterProvider, reporter, referenceResolver) );
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider) );
            Extract(() => ReadIsDefault(originalObject, carbonObject, filterProvider) );
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider) );
            Extract(() => ReadModel(originalObject, carbonObject, filterProvider, reporter, referenceResolver) );
            Extract(() => ReadName(originalObject, carbonObject, filterProvider) );
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider) );
            Extract(() => ReadRelationship(originalObject, carbonObject, filterProvider, reporter, referenceResolver) );

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        private static void ReadAnnotations(Variation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.Tabular.VariationAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularVariationAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadColumn(Variation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.Tabular.Column>(carbonObject, "Column", () => originalObject.Column, AmoTabularColumn.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadDefaultColumn(Variation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.Tabular.Column>(carbonObject, "DefaultColumn", () => originalObject.DefaultColumn, AmoTabularColumn.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadDefaultHierarchy(Variation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.Tabular.Hierarchy>(carbonObject, "DefaultHierarchy", () => originalObject.DefaultHierarchy, AmoTabularHierarchy.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadDescription(Variation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }
        private static void ReadIsDefault(Variation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsDefault", () => originalObject.IsDefault, filterProvider);
        }
        private static void ReadIsRemoved(Variation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }
        private static void ReadModel(Variation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.Tabular.Model>(carbonObject, "Model", () => originalObject.Model, AmoTabularModel.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadName(Variation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        private static void ReadObjectType(Variation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }
        private static void ReadRelationship(Variation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Microsoft.AnalysisServices.Tabular.Relationship>(carbonObject, "Relationship", () => originalObject.Relationship, AmoTabularRelationship.Read, filterProvider, reporter, referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Variation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularVariation", parent.ObjectName));

            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes) );
            Extract(() => BrowseColumn(originalObject, parent, excludedTypeNames, nodes) );
            Extract(() => BrowseRelationship(originalObject, parent, excludedTypeNames, nodes) );
            Extract(() => BrowseDefaultHierarchy(originalObject, parent, excludedTypeNames, nodes) );
            Extract(() => BrowseDefaultColumn(originalObject, parent, excludedTypeNames, nodes) );
            Extract(() => BrowseModel(originalObject, parent, excludedTypeNames, nodes) );

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        private static void BrowseAnnotations(Variation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Microsoft.AnalysisServices.Tabular.VariationAnnotationCollection>(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularVariationAnnotationCollection.ReadDynamicNodes);
        }
        private static void BrowseColumn(Variation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Microsoft.AnalysisServices.Tabular.Column>(parent, nodes, "Column", () => originalObject.Column, excludedTypeNames, AmoTabularColumn.ReadDynamicNodes);
        }
        private static void BrowseRelationship(Variation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Microsoft.AnalysisServices.Tabular.Relationship>(parent, nodes, "Relationship", () => originalObject.Relationship, excludedTypeNames, AmoTabularRelationship.ReadDynamicNodes);
        }
        private static void BrowseDefaultHierarchy(Variation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Microsoft.AnalysisServices.Tabular.Hierarchy>(parent, nodes, "DefaultHierarchy", () => originalObject.DefaultHierarchy, excludedTypeNames, AmoTabularHierarchy.ReadDynamicNodes);
        }
        private static void BrowseDefaultColumn(Variation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Microsoft.AnalysisServices.Tabular.Column>(parent, nodes, "DefaultColumn", () => originalObject.DefaultColumn, excludedTypeNames, AmoTabularColumn.ReadDynamicNodes);
        }
        private static void BrowseModel(Variation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Microsoft.AnalysisServices.Tabular.Model>(parent, nodes, "Model", () => originalObject.Model, excludedTypeNames, AmoTabularModel.ReadDynamicNodes);
        }
    }
}
