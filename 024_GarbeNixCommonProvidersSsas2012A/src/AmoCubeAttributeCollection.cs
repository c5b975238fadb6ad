using System.Globalization;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssas2012.AmoExtract;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoCubeAttributeCollection:AmoExtractBase {

		public static ICarbonObject Read(CubeAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null) {
				throw new System.ArgumentNullException("carbonObject");
			}
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : CubeAttributeCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
		private static void ReadCount(CubeAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "Count", () => originalObject.Count , filterProvider);
		}
		private static void ReadIsFixedSize(CubeAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "IsFixedSize", () => originalObject.IsFixedSize , filterProvider);
		}
		private static void ReadIsReadOnly(CubeAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly , filterProvider);
		}
		private static void ReadIsSynchronized(CubeAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider){
			CreateProperty(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized , filterProvider);
		}
		private static void ReadItem(CubeAttributeCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{			
			CreateCollection<CubeAttribute>(originalObject, carbonObject, AmoCubeAttribute.Read, item => item.AttributeID, filterProvider, reporter, referenceResolver);
		}
		public static System.Collections.Generic.IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(CubeAttributeCollection originalObject, DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames)
		{
			var nodes = new System.Collections.Generic.List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : CubeAttributeCollection", parent.ObjectName));
			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
		private static void BrowseItem(CubeAttributeCollection originalObject, DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames, System.Collections.Generic.IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicCollectionNodes<CubeAttribute>(originalObject, parent, nodes, item => item.AttributeID, excludedTypeNames, AmoCubeAttribute.ReadDynamicNodes);
		}
	}
}
