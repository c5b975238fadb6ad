namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	using GarbeNix.CarbonFramework;
	using System;
	using System.Collections.Generic;
	using System.ComponentModel.Composition;
	using System.Linq;
	using System.Globalization;
	using GarbeNix.CarbonFramework.Providers;
	
	/// <summary>
	/// AmoExtract for Analysis Services Object Model Microsoft.AnalysisServices.TimeBinding
	/// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTimeBinding : AmoExtractBase
	{
	    /// <summary>
		/// Processes an AMO object and generates CarbonObjectProperties based on the object's properties
		/// and a Carbon ObjectSchema.
		/// </summary>
		/// <param name="originalObject">An AMO object</param>
		/// <param name="carbonObject">A Carbon object</param>
		/// <param name="filterProvider">Filter Provider used for filtering properties</param>
		/// <param name="reporter">The IProgressReporter.</param>
		/// <param name="referenceResolver">The IReferenceResolver.</param>
		/// <returns>The given Carbon object with its properties filled in</returns>
		public static ICarbonObject Read(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			IProgressReporter reporter,
			IReferenceResolver referenceResolver,
			int itemIndex,
			int itemsCount)
		{			
		    if (carbonObject == null) { throw new ArgumentNullException("carbonObject"); }
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, 
				"Began Processing Object {0}.{1} : TimeBinding", 
				 carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
            AmoExtractBase.Extract(() => ReadCalendarEndDate(originalObject, carbonObject, filterProvider)); // original:CalendarEndDate; target:CalendarEndDate
            AmoExtractBase.Extract(() => ReadCalendarLanguage(originalObject, carbonObject, filterProvider)); // original:CalendarLanguage; target:CalendarLanguage
            AmoExtractBase.Extract(() => ReadCalendarStartDate(originalObject, carbonObject, filterProvider)); // original:CalendarStartDate; target:CalendarStartDate
            AmoExtractBase.Extract(() => ReadFirstDayOfWeek(originalObject, carbonObject, filterProvider)); // original:FirstDayOfWeek; target:FirstDayOfWeek
            AmoExtractBase.Extract(() => ReadFiscalFirstDayOfMonth(originalObject, carbonObject, filterProvider)); // original:FiscalFirstDayOfMonth; target:FiscalFirstDayOfMonth
            AmoExtractBase.Extract(() => ReadFiscalFirstMonth(originalObject, carbonObject, filterProvider)); // original:FiscalFirstMonth; target:FiscalFirstMonth
            AmoExtractBase.Extract(() => ReadFiscalYearName(originalObject, carbonObject, filterProvider)); // original:FiscalYearName; target:FiscalYearName
            AmoExtractBase.Extract(() => ReadManufacturingExtraMonthQuarter(originalObject, carbonObject, filterProvider)); // original:ManufacturingExtraMonthQuarter; target:ManufacturingExtraMonthQuarter
            AmoExtractBase.Extract(() => ReadManufacturingFirstMonth(originalObject, carbonObject, filterProvider)); // original:ManufacturingFirstMonth; target:ManufacturingFirstMonth
            AmoExtractBase.Extract(() => ReadManufacturingFirstWeekOfMonth(originalObject, carbonObject, filterProvider)); // original:ManufacturingFirstWeekOfMonth; target:ManufacturingFirstWeekOfMonth
            AmoExtractBase.Extract(() => ReadReportingFirstMonth(originalObject, carbonObject, filterProvider)); // original:ReportingFirstMonth; target:ReportingFirstMonth
            AmoExtractBase.Extract(() => ReadReportingFirstWeekOfMonth(originalObject, carbonObject, filterProvider)); // original:ReportingFirstWeekOfMonth; target:ReportingFirstWeekOfMonth
            AmoExtractBase.Extract(() => ReadReportingWeekToMonthPattern(originalObject, carbonObject, filterProvider)); // original:ReportingWeekToMonthPattern; target:ReportingWeekToMonthPattern
			
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
		    return carbonObject;
		}
		
		private static void ReadCalendarEndDate(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.DateTime>(carbonObject, 
				"CalendarEndDate",
				() => originalObject.CalendarEndDate, 
				filterProvider);
		}
		
		private static void ReadCalendarLanguage(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Int32>(carbonObject, 
				"CalendarLanguage",
				() => originalObject.CalendarLanguage, 
				filterProvider);
		}
		
		private static void ReadCalendarStartDate(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.DateTime>(carbonObject, 
				"CalendarStartDate",
				() => originalObject.CalendarStartDate, 
				filterProvider);
		}
		
		private static void ReadFirstDayOfWeek(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Int32>(carbonObject, 
				"FirstDayOfWeek",
				() => originalObject.FirstDayOfWeek, 
				filterProvider);
		}
		
		private static void ReadFiscalFirstDayOfMonth(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Int32>(carbonObject, 
				"FiscalFirstDayOfMonth",
				() => originalObject.FiscalFirstDayOfMonth, 
				filterProvider);
		}
		
		private static void ReadFiscalFirstMonth(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Int32>(carbonObject, 
				"FiscalFirstMonth",
				() => originalObject.FiscalFirstMonth, 
				filterProvider);
		}
		
		private static void ReadFiscalYearName(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<Microsoft.AnalysisServices.FiscalYearName>(carbonObject, 
				"FiscalYearName",
				() => originalObject.FiscalYearName, 
				filterProvider);
		}
		
		private static void ReadManufacturingExtraMonthQuarter(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Int32>(carbonObject, 
				"ManufacturingExtraMonthQuarter",
				() => originalObject.ManufacturingExtraMonthQuarter, 
				filterProvider);
		}
		
		private static void ReadManufacturingFirstMonth(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Int32>(carbonObject, 
				"ManufacturingFirstMonth",
				() => originalObject.ManufacturingFirstMonth, 
				filterProvider);
		}
		
		private static void ReadManufacturingFirstWeekOfMonth(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Int32>(carbonObject, 
				"ManufacturingFirstWeekOfMonth",
				() => originalObject.ManufacturingFirstWeekOfMonth, 
				filterProvider);
		}
		
		private static void ReadReportingFirstMonth(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Int32>(carbonObject, 
				"ReportingFirstMonth",
				() => originalObject.ReportingFirstMonth, 
				filterProvider);
		}
		
		private static void ReadReportingFirstWeekOfMonth(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Int32>(carbonObject, 
				"ReportingFirstWeekOfMonth",
				() => originalObject.ReportingFirstWeekOfMonth, 
				filterProvider);
		}
		
		private static void ReadReportingWeekToMonthPattern(
			Microsoft.AnalysisServices.TimeBinding originalObject, 
			ICarbonObject carbonObject, 
			IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<Microsoft.AnalysisServices.ReportingWeekToMonthPattern>(carbonObject, 
				"ReportingWeekToMonthPattern",
				() => originalObject.ReportingWeekToMonthPattern, 
				filterProvider);
		}
		
	    /// <summary>
		/// Looks at the dynamic properties of the given parent for children nodes.
		/// This allows for custom handling of adding dynamic children into the source tree.
		/// </summary>
		/// <param name="originalObject">An AMO object</param>
		/// <param name="parent">The parent DynamicCarbonObjectNode</param>
		/// <param name="excludedTypeNames">Types that should be filtered or excluded from the returned collection</param>
		/// <returns>An IEnumerable of DynamicCarbonObjectNodes to insert into the tree</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
		    Microsoft.AnalysisServices.TimeBinding originalObject,
		    DynamicCarbonObjectNode parent, 
			ISet<string> excludedTypeNames)
		{
		    bool ssasExtractTimeBinding = true;
		    List<DynamicCarbonObjectNode> dynamicNodes = new List<DynamicCarbonObjectNode>();
		    
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, 
				"Began reading dynamic children for object {0} : TimeBinding", parent.ObjectName));		    
		    
		    if (!ssasExtractTimeBinding) {
                return dynamicNodes;
            }
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, 
				"Finished loading from dynamic object {0}", parent.ObjectName));

		    return dynamicNodes;
		}
	}
}
