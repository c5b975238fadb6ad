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
    public class AmoNumberFormatInfo : AmoExtractBase
    {
        public static ICarbonObject Read(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if(carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            
            ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : NumberFormatInfo", (carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName), carbonObject.ObjectName));
            
            Extract(() => ReadCurrencyDecimalDigits(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadCurrencyDecimalSeparator(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadCurrencyGroupSeparator(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadCurrencyNegativePattern(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadCurrencyPositivePattern(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadCurrencySymbol(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadDigitSubstitution(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadNaNSymbol(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadNegativeInfinitySymbol(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadNegativeSign(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadNumberDecimalDigits(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadNumberDecimalSeparator(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadNumberGroupSeparator(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadNumberNegativePattern(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadPercentDecimalDigits(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadPercentDecimalSeparator(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadPercentGroupSeparator(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadPercentNegativePattern(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadPercentPositivePattern(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadPercentSymbol(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadPerMilleSymbol(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadPositiveInfinitySymbol(originalObject, carbonObject,  filterProvider));
            Extract(() => ReadPositiveSign(originalObject, carbonObject,  filterProvider));
            
            ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        private static void ReadCurrencyDecimalDigits(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "CurrencyDecimalDigits", () => originalObject.CurrencyDecimalDigits, filterProvider);
        }
        private static void ReadCurrencyDecimalSeparator(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "CurrencyDecimalSeparator", () => originalObject.CurrencyDecimalSeparator, filterProvider);
        }
        private static void ReadCurrencyGroupSeparator(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "CurrencyGroupSeparator", () => originalObject.CurrencyGroupSeparator, filterProvider);
        }
        private static void ReadCurrencyNegativePattern(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "CurrencyNegativePattern", () => originalObject.CurrencyNegativePattern, filterProvider);
        }
        private static void ReadCurrencyPositivePattern(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "CurrencyPositivePattern", () => originalObject.CurrencyPositivePattern, filterProvider);
        }
        private static void ReadCurrencySymbol(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "CurrencySymbol", () => originalObject.CurrencySymbol, filterProvider);
        }
        private static void ReadDigitSubstitution(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "DigitSubstitution", () => originalObject.DigitSubstitution, filterProvider);
        }
        private static void ReadIsReadOnly(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
        }
        private static void ReadNaNSymbol(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "NaNSymbol", () => originalObject.NaNSymbol, filterProvider);
        }
        private static void ReadNegativeInfinitySymbol(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "NegativeInfinitySymbol", () => originalObject.NegativeInfinitySymbol, filterProvider);
        }
        private static void ReadNegativeSign(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "NegativeSign", () => originalObject.NegativeSign, filterProvider);
        }
        private static void ReadNumberDecimalDigits(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "NumberDecimalDigits", () => originalObject.NumberDecimalDigits, filterProvider);
        }
        private static void ReadNumberDecimalSeparator(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "NumberDecimalSeparator", () => originalObject.NumberDecimalSeparator, filterProvider);
        }
        private static void ReadNumberGroupSeparator(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "NumberGroupSeparator", () => originalObject.NumberGroupSeparator, filterProvider);
        }
        private static void ReadNumberNegativePattern(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "NumberNegativePattern", () => originalObject.NumberNegativePattern, filterProvider);
        }
        private static void ReadPercentDecimalDigits(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "PercentDecimalDigits", () => originalObject.PercentDecimalDigits, filterProvider);
        }
        private static void ReadPercentDecimalSeparator(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "PercentDecimalSeparator", () => originalObject.PercentDecimalSeparator, filterProvider);
        }
        private static void ReadPercentGroupSeparator(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "PercentGroupSeparator", () => originalObject.PercentGroupSeparator, filterProvider);
        }
        private static void ReadPercentNegativePattern(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "PercentNegativePattern", () => originalObject.PercentNegativePattern, filterProvider);
        }
        private static void ReadPercentPositivePattern(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "PercentPositivePattern", () => originalObject.PercentPositivePattern, filterProvider);
        }
        private static void ReadPercentSymbol(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "PercentSymbol", () => originalObject.PercentSymbol, filterProvider);
        }
        private static void ReadPerMilleSymbol(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "PerMilleSymbol", () => originalObject.PerMilleSymbol, filterProvider);
        }
        private static void ReadPositiveInfinitySymbol(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "PositiveInfinitySymbol", () => originalObject.PositiveInfinitySymbol, filterProvider);
        }
        private static void ReadPositiveSign(NumberFormatInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(carbonObject, "PositiveSign", () => originalObject.PositiveSign, filterProvider);
        }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(NumberFormatInfo originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> retVal = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : NumberFormatInfo", parent.ObjectName));
            
            ProviderExtractBase.Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return retVal;
        }
    }
}
#pragma warning restore 1591
