using Microsoft.AnalysisServices.Tabular;

using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;

using static GarbeNix.CarbonFramework.Providers.ProviderExtractBase;
using ObjectType = Microsoft.AnalysisServices.Tabular.ObjectType;

namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularMetadataObject
        : AmoExtractBase
    {

        public static ICarbonObject Read(MetadataObject originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException(nameof(carbonObject));
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularMetadataObject", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }


        private static void ReadIsRemoved(MetadataObject originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        private static void ReadObjectType(MetadataObject originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(MetadataObject originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool readChildren = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularMetadataObject", parent.ObjectName));

            if (!readChildren)
            {
                return nodes;
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }
    }
}
