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
    public class AmoTabularModelRoleMember
        : AmoExtractBase
    {
        private static void PreProcessCarbonObject(ref ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
        {
            if (originalObject is ExternalModelRoleMember externalModelRoleMember)
            {
                AmoTabularExternalModelRoleMember.Read(externalModelRoleMember, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);
                cancel = true;
                return;
            }

            if (originalObject is WindowsModelRoleMember windowsModelRoleMember)
            {
                AmoTabularWindowsModelRoleMember.Read(windowsModelRoleMember, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);
                cancel = true;
                return;
            }
        }


        public static ICarbonObject Read(ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException(nameof(carbonObject));
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularModelRoleMember", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            bool cancel = false;

            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);

            if (cancel)
            {
                Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

                return carbonObject;
            }
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMemberID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMemberName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRole(originalObject, carbonObject, referenceResolver));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }


        private static void ReadIsRemoved(ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        private static void ReadMemberID(ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "MemberID", () => originalObject.MemberID, filterProvider);
        }

        private static void ReadMemberName(ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "MemberName", () => originalObject.MemberName, filterProvider);
        }

        private static void ReadModifiedTime(ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }

        private static void ReadName(ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        private static void ReadObjectType(ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }

        private static void ReadRole(ModelRoleMember originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(() => originalObject.Role, "Role", "Direct", carbonObject, referenceResolver);
        }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ModelRoleMember originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool readChildren = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularModelRoleMember", parent.ObjectName));

            if (!readChildren)
            {
                return nodes;
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }
    }
}
