using System;
using System.Collections;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Security;
using Microsoft.AnalysisServices.Core;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssas;
using GarbeNix.Common.Sql;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	
	public class AmoICollection: AmoExtractBase {
		public static ICarbonObject Read(System.Collections.ICollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
			if(carbonObject == null) {
				throw new ArgumentNullException("carbonObject");
			}
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ICollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			Extract(()=>ReadCount(originalObject, carbonObject, filterProvider));
			Extract(()=>ReadIsSynchronized(originalObject, carbonObject, filterProvider));
			
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
		
		private static void ReadCount(System.Collections.ICollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}

		private static void ReadIsSynchronized(System.Collections.ICollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			ProviderExtractBase.CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
		}

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(System.Collections.ICollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
			bool skip_all_the_methods = false;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : ICollection", parent.ObjectName));
			if (skip_all_the_methods) {
				return nodes;
			}			
			
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
		
	}
}
