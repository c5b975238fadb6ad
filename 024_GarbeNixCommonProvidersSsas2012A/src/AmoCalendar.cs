namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	using System;
	using System.CodeDom.Compiler;
	using System.Collections.Generic;
	using System.Globalization;

	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;

	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoCalendar : AmoExtractBase
	{
		public static GarbeNix.CarbonFramework.ICarbonObject Read(
			System.Globalization.Calendar originalObject, 
			GarbeNix.CarbonFramework.ICarbonObject carbonObject, 
			GarbeNix.CarbonFramework.IFilterProvider filterProvider, 
			GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, 
			GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, 
			int itemIndex, 
			int itemsCount)
		{
			if (carbonObject == null) 
				throw new ArgumentNullException("carbonObject");
				
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Calendar", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			Extract(delegate()
			{
				ReadAlgorithmType(originalObject, carbonObject, filterProvider);
			});
			Extract(delegate()
			{
				ReadIsReadOnly(originalObject, carbonObject, filterProvider);
			});
			Extract(delegate()
			{
				ReadMaxSupportedDateTime(originalObject, carbonObject, filterProvider);
			});
			Extract(delegate()
			{
				ReadMinSupportedDateTime(originalObject, carbonObject, filterProvider);
			});
			Extract(delegate()
			{
				ReadTwoDigitYearMax(originalObject, carbonObject, filterProvider);
			});
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject; 
		}
		
		private static void ReadAlgorithmType(System.Globalization.Calendar originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(
				carbonObject, 
				"AlgorithmType", 
				delegate() { return originalObject.AlgorithmType; }, 
				filterProvider);
		}
		
		private static void ReadIsReadOnly(System.Globalization.Calendar originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(
				carbonObject, 
				"IsReadOnly", 
				delegate() { return originalObject.IsReadOnly; }, 
				filterProvider);
		}
		
		private static void ReadMaxSupportedDateTime(System.Globalization.Calendar originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(
				carbonObject, 
				"MaxSupportedDateTime", 
				delegate() { return originalObject.MaxSupportedDateTime; }, 
				filterProvider);
		}
		
		private static void ReadMinSupportedDateTime(System.Globalization.Calendar originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(
				carbonObject, 
				"MinSupportedDateTime", 
				delegate() { return originalObject.MinSupportedDateTime; }, 
				filterProvider);
		}
		
		private static void ReadTwoDigitYearMax(System.Globalization.Calendar originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty(
				carbonObject, 
				"TwoDigitYearMax", 
				delegate() { return originalObject.TwoDigitYearMax; }, 
				filterProvider);
		}
		
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
			System.Globalization.Calendar originalObject, 
			DynamicCarbonObjectNode parent, 
			ISet<string> excludedTypeNames)
		{
			var nodes = new List<DynamicCarbonObjectNode>();
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Calendar", parent.ObjectName));
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
		
		
	}
}
