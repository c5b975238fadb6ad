#pragma warning disable 1591
using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Data;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoDataRowView : AmoExtractBase
	{
		public static ICarbonObject Read(global::System.Data.DataRowView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			// Validate input
			if (carbonObject == null)
				throw new ArgumentNullException("carbonObject");

			Logger.Info(String.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataRowView", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));			
			
			// Create properties, children

			Extract(() => { ReadDataView(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
						
			Extract(() => { ReadIsEdit(originalObject, carbonObject, filterProvider); });
			
			Extract(() => { ReadIsNew(originalObject, carbonObject, filterProvider); });
			
			Extract(() => { ReadRow(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
			
			Extract(() => { ReadRowVersion(originalObject, carbonObject, filterProvider); });


			Logger.Info(String.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

			return carbonObject;
			
		}

		private static void ReadDataView(global::System.Data.DataRowView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			// Create child
			CreateObject(carbonObject, "DataView", () => { return originalObject.DataView; }, AmoDataView.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadIsEdit(global::System.Data.DataRowView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			// Create property
			CreateProperty<bool>(carbonObject, "IsEdit", () => { return originalObject.IsEdit; }, filterProvider);
		}

		private static void ReadIsNew(global::System.Data.DataRowView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			// Create property
			CreateProperty<bool>(carbonObject, "IsNew", () => { return originalObject.IsNew; }, filterProvider);
		}

		private static void ReadRow(global::System.Data.DataRowView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			// Create child
			CreateObject(carbonObject, "Row", () => { return originalObject.Row; }, AmoDataRow.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadRowVersion(global::System.Data.DataRowView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			// Create property
			CreateProperty<DataRowVersion>(carbonObject, "RowVersion", () => { return originalObject.RowVersion; }, filterProvider);
		}
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(global::System.Data.DataRowView originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
		{
			bool doChildren = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			
			Logger.Info(String.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataRowView", parent.ObjectName));

			if (!doChildren)
			{
				return nodes;
			}
		
			// Add children
			Extract(() => { BrowseDataView(originalObject, parent, excludedTypeNames, nodes); });
	
			Extract(() => { BrowseRow(originalObject, parent, excludedTypeNames, nodes); });

					
			Logger.Info(String.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			
			return nodes;
		}
		private static void BrowseDataView(global::System.Data.DataRowView originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "DataView", () => { return originalObject.DataView; }, excludedTypeNames, AmoDataView.ReadDynamicNodes);
		}
		private static void BrowseRow(global::System.Data.DataRowView originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Row", () => { return originalObject.Row; }, excludedTypeNames, AmoDataRow.ReadDynamicNodes);
		}
	}
}
#pragma warning restore 1591
