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
	public class AmoConstraint : AmoExtractBase
	{
		static void PreProcessCarbonObject(ref global::System.Data.Constraint originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider,ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemCount, ref bool cancel)
		{			
			global::System.Data.Constraint localObject = originalObject;
			CreateProperty<global::System.String>(carbonObject, "ConstraintName", () => { return localObject.ConstraintName; }, filterProvider);			
			CreateDeferredReference<global::System.Data.DataTable>(() => { return localObject.Table; }, "Table", "Direct", carbonObject, referenceResolver);			
			CreateObject(carbonObject, "ExtendedProperties", () => { return localObject.ExtendedProperties; }, AmoPropertyCollection.Read, filterProvider, reporter, referenceResolver);						
			cancel = true;
		}
		public static ICarbonObject Read(global::System.Data.Constraint originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			// Validate input
			if (carbonObject == null)
				throw new ArgumentNullException("carbonObject");

			Logger.Info(String.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Constraint", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
			// Create pre processing
			bool cancel = false;
			PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);

			if (cancel)
			{
				Logger.Info(String.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			
				return carbonObject;
			}
			// Create properties, children

			Extract(() => { ReadConstraintName(originalObject, carbonObject, filterProvider); });
			
			Extract(() => { ReadExtendedProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
			
			Extract(() => { ReadTable(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });


			Logger.Info(String.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

			return carbonObject;
			
		}

		private static void ReadConstraintName(global::System.Data.Constraint originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			// Create property
			CreateProperty<global::System.String>(carbonObject, "ConstraintName", () => { return originalObject.ConstraintName; }, filterProvider);
		}

		private static void ReadExtendedProperties(global::System.Data.Constraint originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			// Create child
			CreateObject(carbonObject, "ExtendedProperties", () => { return originalObject.ExtendedProperties; }, AmoPropertyCollection.Read, filterProvider, reporter, referenceResolver);
		}
		private static void ReadTable(global::System.Data.Constraint originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			// Create child
			CreateObject(carbonObject, "Table", () => { return originalObject.Table; }, AmoDataTable.Read, filterProvider, reporter, referenceResolver);
		}
		
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(global::System.Data.Constraint originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
		{
			bool doChildren = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			
			Logger.Info(String.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Constraint", parent.ObjectName));

			if (!doChildren)
			{
				return nodes;
			}
		
			// Add children
			Extract(() => { BrowseTable(originalObject, parent, excludedTypeNames, nodes); });
	
			Extract(() => { BrowseExtendedProperties(originalObject, parent, excludedTypeNames, nodes); });

					
			Logger.Info(String.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			
			return nodes;
		}
		private static void BrowseTable(global::System.Data.Constraint originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Table", () => { return originalObject.Table; }, excludedTypeNames, AmoDataTable.ReadDynamicNodes);
		}
		private static void BrowseExtendedProperties(global::System.Data.Constraint originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "ExtendedProperties", () => { return originalObject.ExtendedProperties; }, excludedTypeNames, AmoPropertyCollection.ReadDynamicNodes);
		}
	}
}
#pragma warning restore 1591
