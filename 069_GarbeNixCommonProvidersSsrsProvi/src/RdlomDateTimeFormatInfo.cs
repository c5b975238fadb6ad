namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.Globalization;
    using System.Linq;
    
    using log4net;
    
    using Microsoft.ReportingServices.RdlObjectModel;
    
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common;
    using GarbeNix.Common.Providers.Ssrs;
    using GarbeNix.UI;
    
    
    
    /// <summary>
    /// <para>Extracts the data from the RDL object model.</para>
    /// <para>System.Globalization.DateTimeFormatInfo (Class)</para>
    /// <para>Contains culturally dependent, read-only information about how to format and parse dates and times.</para>
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomDateTimeFormatInfo : RdlomExtractBase
    {
        /// <summary>
        /// Creates a Carbon object from the original object.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The Carbon object to populate within this method.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <param name="reporter">The reporter to provide feedback.</param>
        /// <param name="referenceResolver">The reference resolver to find references on the fly.</param>
        /// <param name="itemIndex">Index number of the current item, 0-based.</param>
        /// <param name="itemsCount">Total number of items.</param>
        /// <returns>A Carbon object.</returns>
        public static ICarbonObject Read(DateTimeFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DateTimeFormatInfo", (carbonObject.Parent != null) ? carbonObject.Parent.ObjectName : string.Empty, carbonObject.ObjectName));

            ProviderExtractBase.CreateProperty<string>(carbonObject, "AMDesignator",
                () => { return originalObject.AMDesignator; }, filterProvider);

            ProviderExtractBase.CreateObject<Calendar>(carbonObject, "Calendar",
                () => { return originalObject.Calendar; }, RdlomCalendar.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateProperty<CalendarWeekRule>(carbonObject, "CalendarWeekRule",
                () => { return originalObject.CalendarWeekRule; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "DateSeparator",
                () => { return originalObject.DateSeparator; }, filterProvider);

            ProviderExtractBase.CreateProperty<DayOfWeek>(carbonObject, "FirstDayOfWeek",
                () => { return originalObject.FirstDayOfWeek; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "FullDateTimePattern",
                () => { return originalObject.FullDateTimePattern; }, filterProvider);

            ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsReadOnly",
                () => { return originalObject.IsReadOnly; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "LongDatePattern",
                () => { return originalObject.LongDatePattern; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "LongTimePattern",
                () => { return originalObject.LongTimePattern; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "MonthDayPattern",
                () => { return originalObject.MonthDayPattern; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "NativeCalendarName",
                () => { return originalObject.NativeCalendarName; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "PMDesignator",
                () => { return originalObject.PMDesignator; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "RFC1123Pattern",
                () => { return originalObject.RFC1123Pattern; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "ShortDatePattern",
                () => { return originalObject.ShortDatePattern; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "ShortTimePattern",
                () => { return originalObject.ShortTimePattern; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "SortableDateTimePattern",
                () => { return originalObject.SortableDateTimePattern; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "TimeSeparator",
                () => { return originalObject.TimeSeparator; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "UniversalSortableDateTimePattern",
                () => { return originalObject.UniversalSortableDateTimePattern; }, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "YearMonthPattern",
                () => { return originalObject.YearMonthPattern; }, filterProvider);

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
