using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Microsoft.AnalysisServices.Tabular;
namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularLevelAnnotationCollection : AmoExtractBase
    {
        public static ICarbonObject Read(LevelAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");

            Logger.Info(
                (string.Format(CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : TabularLevelAnnotationCollection",
                    carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                    carbonObject.ObjectName)));

            Extract(() =>
            {
                ReadCount(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadIsReadOnly(originalObject, carbonObject, filterProvider);
            });

            Extract(() =>
            {
                ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
            });
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadCount(LevelAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "Count",
                () => originalObject.Count,
                filterProvider);
        }

        private static void ReadIsReadOnly(LevelAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "IsReadOnly",
                () => originalObject.IsReadOnly,
                filterProvider);
        }

        private static void ReadItem(LevelAnnotationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection(
                originalObject,
                carbonObject,
                AmoTabularAnnotation.Read,
                (item) => item.Name,
                filterProvider,
                reporter,
                referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(LevelAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularLevelAnnotationCollection", parent.ObjectName));

            Extract(() =>
            {
                BrowseItem(originalObject, parent, excludedTypeNames, nodes);
            });

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseItem(LevelAnnotationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes(
                originalObject,
                parent,
                nodes,
                (item) => item.Name,
                excludedTypeNames,
                AmoTabularAnnotation.ReadDynamicNodes
            );
        }
    }
}
