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
    // Class: AmoTabularAnnotation
    // Provider type: GarbeNix.Common.Providers.Ssas2017
    // Object type: TabularAnnotation
    // -----------------------------------------------------------------------------------------------------------------
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularAnnotation : AmoExtractBase
    {
        public static ICarbonObject Read(Annotation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new System.ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularAnnotation", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider) );
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider) );
            Extract(() => ReadName(originalObject, carbonObject, filterProvider) );
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider) );
            Extract(() => ReadValue(originalObject, carbonObject, filterProvider) );

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        private static void ReadIsRemoved(Annotation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }
        private static void ReadModifiedTime(Annotation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }
        private static void ReadName(Annotation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        private static void ReadObjectType(Annotation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }
        private static void ReadValue(Annotation originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "Value", () => originalObject.Value, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Annotation originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularAnnotation", parent.ObjectName));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
    }
}
