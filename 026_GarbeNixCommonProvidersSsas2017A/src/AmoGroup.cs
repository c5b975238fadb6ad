using System;
using System.Collections.Generic;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Globalization;
using System.CodeDom.Compiler;

namespace GarbeNix.Common.Providers.Ssas2017.AmoExtract
{
    // -----------------------------------------------------------------------------------------------------------------
    // Class: AmoGroup
    // Provider type: GarbeNix.Common.Providers.Ssas2017
    // Object type: Group
    // -----------------------------------------------------------------------------------------------------------------
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoGroup : AmoExtractBase
    {
        public static ICarbonObject Read(Group originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new System.ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Group", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            Extract(() => ReadMembers(originalObject, carbonObject, filterProvider, reporter, referenceResolver) );
            Extract(() => ReadName(originalObject, carbonObject, filterProvider) );

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        private static void ReadMembers(Group originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<System.Collections.Specialized.StringCollection>(carbonObject, "Members", () => originalObject.Members, AmoStringCollection.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadName(Group originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Group originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Group", parent.ObjectName));

            Extract(() => BrowseMembers(originalObject, parent, excludedTypeNames, nodes) );

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        private static void BrowseMembers(Group originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<System.Collections.Specialized.StringCollection>(parent, nodes, "Members", () => originalObject.Members, excludedTypeNames, AmoStringCollection.ReadDynamicNodes);
        }
    }
}
