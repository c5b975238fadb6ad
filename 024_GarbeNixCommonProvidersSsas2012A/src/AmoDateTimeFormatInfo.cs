namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDateTimeFormatInfo : AmoExtractBase
    {
        public static ICarbonObject Read(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DateTimeFormatInfo", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadAMDesignator(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCalendar(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCalendarWeekRule(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDateSeparator(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFirstDayOfWeek(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFullDateTimePattern(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLongDatePattern(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLongTimePattern(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMonthDayPattern(originalObject, carbonObject, filterProvider));
            Extract(() => ReadNativeCalendarName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadPMDesignator(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRFC1123Pattern(originalObject, carbonObject, filterProvider));
            Extract(() => ReadShortDatePattern(originalObject, carbonObject, filterProvider));
            Extract(() => ReadShortTimePattern(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSortableDateTimePattern(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTimeSeparator(originalObject, carbonObject, filterProvider));
            Extract(() => ReadUniversalSortableDateTimePattern(originalObject, carbonObject, filterProvider));
            Extract(() => ReadYearMonthPattern(originalObject, carbonObject, filterProvider));

            ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadAMDesignator(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "AMDesignator", () => originalObject.AMDesignator, filterProvider);
        }

        private static void ReadCalendar(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<System.Globalization.Calendar>(carbonObject, "Calendar", () => originalObject.Calendar, AmoCalendar.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadCalendarWeekRule(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "CalendarWeekRule", () => originalObject.CalendarWeekRule, filterProvider);
        }

        private static void ReadDateSeparator(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "DateSeparator", () => originalObject.DateSeparator, filterProvider);
        }

        private static void ReadFirstDayOfWeek(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "FirstDayOfWeek", () => originalObject.FirstDayOfWeek, filterProvider);
        }

        private static void ReadFullDateTimePattern(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "FullDateTimePattern", () => originalObject.FullDateTimePattern, filterProvider);
        }

        private static void ReadIsReadOnly(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }

        private static void ReadLongDatePattern(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "LongDatePattern", () => originalObject.LongDatePattern, filterProvider);
        }

        private static void ReadLongTimePattern(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "LongTimePattern", () => originalObject.LongTimePattern, filterProvider);
        }

        private static void ReadMonthDayPattern(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "MonthDayPattern", () => originalObject.MonthDayPattern, filterProvider);
        }

        private static void ReadNativeCalendarName(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "NativeCalendarName", () => originalObject.NativeCalendarName, filterProvider);
        }

        private static void ReadPMDesignator(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "PMDesignator", () => originalObject.PMDesignator, filterProvider);
        }

        private static void ReadRFC1123Pattern(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "RFC1123Pattern", () => originalObject.RFC1123Pattern, filterProvider);
        }

        private static void ReadShortDatePattern(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "ShortDatePattern", () => originalObject.ShortDatePattern, filterProvider);
        }

        private static void ReadShortTimePattern(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "ShortTimePattern", () => originalObject.ShortTimePattern, filterProvider);
        }

        private static void ReadSortableDateTimePattern(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "SortableDateTimePattern", () => originalObject.SortableDateTimePattern, filterProvider);
        }

        private static void ReadTimeSeparator(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "TimeSeparator", () => originalObject.TimeSeparator, filterProvider);
        }

        private static void ReadUniversalSortableDateTimePattern(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "UniversalSortableDateTimePattern", () => originalObject.UniversalSortableDateTimePattern, filterProvider);
        }

        private static void ReadYearMonthPattern(System.Globalization.DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "YearMonthPattern", () => originalObject.YearMonthPattern, filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(System.Globalization.DateTimeFormatInfo originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            bool includeAll = true;

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DateTimeFormatInfo", parent.ObjectName));

            if (!includeAll)
            {
                return nodes;
            }

            Extract(() => BrowseCalendar(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseCalendar(System.Globalization.DateTimeFormatInfo originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<System.Globalization.Calendar>(parent, nodes, "Calendar", () => originalObject.Calendar, excludedTypeNames, AmoCalendar.ReadDynamicNodes);
        }
    }
}
