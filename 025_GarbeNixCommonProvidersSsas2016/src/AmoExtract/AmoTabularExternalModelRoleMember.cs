namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices.Tabular;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularExternalModelRoleMember : AmoExtractBase
    {
        public static ICarbonObject Read(ExternalModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) { throw new ArgumentNullException("carbonObject"); }
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularExternalModelRoleMember", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)(carbonObject.Parent)).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));
            Extract(() => ReadIdentityProvider(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMemberID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMemberName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMemberType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRole(originalObject, carbonObject, referenceResolver));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }

        private static void ReadIdentityProvider(ExternalModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "IdentityProvider", () => originalObject.IdentityProvider, filterProvider);
        }

        private static void ReadIsRemoved(ExternalModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
        }

        private static void ReadMemberID(ExternalModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "MemberID", () => originalObject.MemberID, filterProvider);
        }

        private static void ReadMemberName(ExternalModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "MemberName", () => originalObject.MemberName, filterProvider);
        }

        private static void ReadMemberType(ExternalModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<RoleMemberType>(carbonObject, "MemberType", () => originalObject.MemberType, filterProvider);
        }

        private static void ReadModifiedTime(ExternalModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
        }

        private static void ReadName(ExternalModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        private static void ReadObjectType(ExternalModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
        }

        private static void ReadRole(ExternalModelRoleMember originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<ModelRole>(() => originalObject.Role, "Role", "Direct", carbonObject, referenceResolver);
        }


        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ExternalModelRoleMember originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var children = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularExternalModelRoleMember", parent.ObjectName));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return children;
        }
    }
}
