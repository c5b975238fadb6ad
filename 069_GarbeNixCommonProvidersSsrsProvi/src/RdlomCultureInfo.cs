namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using System;
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Globalization;
    using System.Linq.Expressions;
    using System.Runtime.CompilerServices;
    using log4net;
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.Common;
    using GarbeNix.Common.Providers;
    using GarbeNix.Common.Providers.Ssrs;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using MASTER = GarbeNix.Common.Providers.Ssrs;

    /// <summary>
    ///	This class extracts data to a SIFCultureInfo
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomCultureInfo : RdlomExtractBase
    {
        /// <summary>
        ///	Reads all properties of object CultureInfo, into a SIFCultureInfo
        /// </summary>
        /// <param name="originalObject">The strogly typed object being parsed</param>
        /// <param name="carbonObject">The parent SIF object</param>
        /// <param name="filterProvider">Contains rules about what to include in the results</param>
        /// <param name="reporter">Reporting for progress UI</param>
        /// <param name="referenceResolver">Allows for linking of outside tables</param>
        public static ICarbonObject Read(CultureInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CultureInfo", (carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName), ((ICarbonObjectNameTree)carbonObject).ObjectName));

            ProviderExtractBase.CreateObject<Calendar>(carbonObject, "Calendar", () => originalObject.Calendar, RdlomCalendar.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateProperty<CultureTypes>(carbonObject, "CultureTypes", () => originalObject.CultureTypes, filterProvider);

            ProviderExtractBase.CreateObject<DateTimeFormatInfo>(carbonObject, "DateTimeFormat", () => originalObject.DateTimeFormat, RdlomDateTimeFormatInfo.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "DisplayName", () => originalObject.DisplayName, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "EnglishName", () => originalObject.EnglishName, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "IetfLanguageTag", () => originalObject.IetfLanguageTag, filterProvider);

            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsNeutralCulture", () => originalObject.IsNeutralCulture, filterProvider);

            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);

            ProviderExtractBase.CreateProperty<Int32>(carbonObject, "KeyboardLayoutId", () => originalObject.KeyboardLayoutId, filterProvider);

            ProviderExtractBase.CreateProperty<Int32>(carbonObject, "LCID", () => originalObject.LCID, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "NativeName", () => originalObject.NativeName, filterProvider);

            ProviderExtractBase.CreateObject<NumberFormatInfo>(carbonObject, "NumberFormat", () => originalObject.NumberFormat, RdlomNumberFormatInfo.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateObject<TextInfo>(carbonObject, "TextInfo", () => originalObject.TextInfo, RdlomTextInfo.Read, filterProvider, reporter, referenceResolver);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "ThreeLetterISOLanguageName", () => originalObject.ThreeLetterISOLanguageName, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "ThreeLetterWindowsLanguageName", () => originalObject.ThreeLetterWindowsLanguageName, filterProvider);

            ProviderExtractBase.CreateProperty<string>(carbonObject, "TwoLetterISOLanguageName", () => originalObject.TwoLetterISOLanguageName, filterProvider);

            ProviderExtractBase.CreateProperty<Boolean>(carbonObject, "UseUserOverride", () => originalObject.UseUserOverride, filterProvider);


            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));
            return carbonObject;
        }
    }
}
