using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoRelationship : AmoExtractBase
    {
        public static ICarbonObject Read(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Relationship", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            Extract(() => { ReadActiveState(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
            Extract(() => { ReadCrossFilterDirection(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadDefinitionType(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadFromRelationshipEnd(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
            Extract(() => { ReadID(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadProcessingState(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadToRelationshipEnd(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
            Extract(() => { ReadVisible(originalObject, carbonObject, filterProvider); });

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
        }

        private static void ReadActiveState(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ActiveState>(carbonObject, "ActiveState", () => originalObject.ActiveState, filterProvider);
        }

        private static void ReadAnnotations(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadCrossFilterDirection(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<CrossFilterDirection>(carbonObject, "CrossFilterDirection", () => originalObject.CrossFilterDirection, filterProvider);
        }

        private static void ReadDefinitionType(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<DefinitionType>(carbonObject, "DefinitionType", () => originalObject.DefinitionType, filterProvider);
        }

        private static void ReadFromRelationshipEnd(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject, "FromRelationshipEnd", () => originalObject.FromRelationshipEnd, AmoRelationshipEnd.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadID(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }

        private static void ReadProcessingState(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ProcessingState>(carbonObject, "ProcessingState", () => originalObject.ProcessingState, filterProvider);
        }

        private static void ReadToRelationshipEnd(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(carbonObject, "ToRelationshipEnd", () => originalObject.ToRelationshipEnd, AmoRelationshipEnd.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadVisible(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(carbonObject, "Visible", () => originalObject.Visible, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Relationship originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Relationship", parent.ObjectName));

            Extract(() => { BrowseFromRelationshipEnd(originalObject, parent, excludedTypeNames, nodes); });
            Extract(() => { BrowseToRelationshipEnd(originalObject, parent, excludedTypeNames, nodes); });
            Extract(() => { BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes); });

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseFromRelationshipEnd(Relationship originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes, "FromRelationshipEnd", () => originalObject.FromRelationshipEnd, excludedTypeNames, AmoRelationshipEnd.ReadDynamicNodes);

        }

        private static void BrowseToRelationshipEnd(Relationship originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes, "ToRelationshipEnd", () => originalObject.ToRelationshipEnd, excludedTypeNames, AmoRelationshipEnd.ReadDynamicNodes);

        }

        private static void BrowseAnnotations(Relationship originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);

        }
    }
}
