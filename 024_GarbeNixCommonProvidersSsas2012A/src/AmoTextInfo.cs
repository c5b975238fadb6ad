#pragma warning disable 1591
namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
        using System;
        using System.Collections.Generic;
        using System.Dynamic;
        using System.Globalization;
        using System.Linq;
        using GarbeNix.CarbonFramework;
        using GarbeNix.CarbonFramework.Providers;
        using GarbeNix.Common.Providers.Ssas;
        using GarbeNix.Common.Sql;
        using GarbeNix.Common;
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTextInfo : AmoExtractBase
    {
        public static ICarbonObject Read(TextInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if(carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            
            ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TextInfo", (carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));
            
            Extract(() => ReadANSICodePage(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadCultureName(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadEBCDICCodePage(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadIsRightToLeft(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadLCID(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadListSeparator(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadMacCodePage(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadOEMCodePage(originalObject, carbonObject,  filterProvider));
            
            ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        private static void ReadANSICodePage(TextInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "ANSICodePage", () => originalObject.ANSICodePage, filterProvider);
        }
        private static void ReadCultureName(TextInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "CultureName", () => originalObject.CultureName, filterProvider);
        }
        private static void ReadEBCDICCodePage(TextInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "EBCDICCodePage", () => originalObject.EBCDICCodePage, filterProvider);
        }
        private static void ReadIsReadOnly(TextInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        private static void ReadIsRightToLeft(TextInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "IsRightToLeft", () => originalObject.IsRightToLeft, filterProvider);
        }
        private static void ReadLCID(TextInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "LCID", () => originalObject.LCID, filterProvider);
        }
        private static void ReadListSeparator(TextInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "ListSeparator", () => originalObject.ListSeparator, filterProvider);
        }
        private static void ReadMacCodePage(TextInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "MacCodePage", () => originalObject.MacCodePage, filterProvider);
        }
        private static void ReadOEMCodePage(TextInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "OEMCodePage", () => originalObject.OEMCodePage, filterProvider);
        }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(TextInfo originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> retVal = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TextInfo", parent.ObjectName));
            
            ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return retVal;
        }
    }
}
#pragma warning restore 1591
