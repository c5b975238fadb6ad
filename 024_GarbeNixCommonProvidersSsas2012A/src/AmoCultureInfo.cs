using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Globalization;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoCultureInfo : AmoExtractBase
    {
        public static ICarbonObject Read(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CultureInfo", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadCalendar(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCultureTypes(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDateTimeFormat(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDisplayName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadEnglishName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIetfLanguageTag(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsNeutralCulture(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadKeyboardLayoutId(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLCID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadNativeName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadNumberFormat(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadTextInfo(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadThreeLetterISOLanguageName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadThreeLetterWindowsLanguageName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTwoLetterISOLanguageName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadUseUserOverride(originalObject, carbonObject, filterProvider));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        private static void ReadCalendar(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<Calendar>(carbonObject, "Calendar", () => originalObject.Calendar, AmoCalendar.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadCultureTypes(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<CultureTypes>(carbonObject, "CultureTypes", () => originalObject.CultureTypes, filterProvider);
        }
        private static void ReadDateTimeFormat(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<DateTimeFormatInfo>(carbonObject, "DateTimeFormat", () => originalObject.DateTimeFormat, AmoDateTimeFormatInfo.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadDisplayName(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "DisplayName", () => originalObject.DisplayName, filterProvider);
        }
        private static void ReadEnglishName(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "EnglishName", () => originalObject.EnglishName, filterProvider);
        }
        private static void ReadIetfLanguageTag(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "IetfLanguageTag", () => originalObject.IetfLanguageTag, filterProvider);
        }
        private static void ReadIsNeutralCulture(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsNeutralCulture", () => originalObject.IsNeutralCulture, filterProvider);
        }
        private static void ReadIsReadOnly(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        private static void ReadKeyboardLayoutId(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Int32>(carbonObject, "KeyboardLayoutId", () => originalObject.KeyboardLayoutId, filterProvider);
        }
        private static void ReadLCID(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Int32>(carbonObject, "LCID", () => originalObject.LCID, filterProvider);
        }
        private static void ReadName(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        private static void ReadNativeName(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "NativeName", () => originalObject.NativeName, filterProvider);
        }
        private static void ReadNumberFormat(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<NumberFormatInfo>(carbonObject, "NumberFormat", () => originalObject.NumberFormat, AmoNumberFormatInfo.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadTextInfo(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject<TextInfo>(carbonObject, "TextInfo", () => originalObject.TextInfo, AmoTextInfo.Read, filterProvider, reporter, referenceResolver);
        }
        private static void ReadThreeLetterISOLanguageName(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "ThreeLetterISOLanguageName", () => originalObject.ThreeLetterISOLanguageName, filterProvider);
        }
        private static void ReadThreeLetterWindowsLanguageName(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "ThreeLetterWindowsLanguageName", () => originalObject.ThreeLetterWindowsLanguageName, filterProvider);
        }
        private static void ReadTwoLetterISOLanguageName(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<String>(carbonObject, "TwoLetterISOLanguageName", () => originalObject.TwoLetterISOLanguageName, filterProvider);
        }
        private static void ReadUseUserOverride(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject, "UseUserOverride", () => originalObject.UseUserOverride, filterProvider);
        }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(CultureInfo originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : CultureInfo", parent.ObjectName));
            Extract(() => BrowseTextInfo(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseNumberFormat(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseDateTimeFormat(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseCalendar(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        private static void BrowseTextInfo(CultureInfo originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<TextInfo>(parent, nodes, "TextInfo", () => originalObject.TextInfo, excludedTypeNames, AmoTextInfo.ReadDynamicNodes);
        }
        private static void BrowseNumberFormat(CultureInfo originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<NumberFormatInfo>(parent, nodes, "NumberFormat", () => originalObject.NumberFormat, excludedTypeNames, AmoNumberFormatInfo.ReadDynamicNodes);
        }
        private static void BrowseDateTimeFormat(CultureInfo originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<DateTimeFormatInfo>(parent, nodes, "DateTimeFormat", () => originalObject.DateTimeFormat, excludedTypeNames, AmoDateTimeFormatInfo.ReadDynamicNodes);
        }
        private static void BrowseCalendar(CultureInfo originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode<Calendar>(parent, nodes, "Calendar", () => originalObject.Calendar, excludedTypeNames, AmoCalendar.ReadDynamicNodes);
        }
    }
}
