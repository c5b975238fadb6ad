/*
 * Turns an AMO StringCollection into carbon metadata. Read records Count, IsReadOnly and
 * IsSynchronized as typed properties, then adds one child object named "Item" that holds every
 * string as a numbered property. Each step runs through the inherited Extract helper.
 * ReadDynamicNodes offers that same "Item" child as a single browsable node whose loader returns
 * no further children.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.Linq;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	/*
	 * Utility Class for Reading Metadata from StringCollection using AMO
	 */
	
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoStringCollection : AmoExtractBase
	    {
		#region Read

		public static ICarbonObject Read(StringCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			// This runs before logging because the log line reads carbonObject's name and parent.
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : StringCollection",
				carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
				((ICarbonObjectNameTree)carbonObject).ObjectName));

			// The scalar properties are set on carbonObject itself, while the strings go to a
			// separate child object added last.
			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem(originalObject, carbonObject));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
				((ICarbonObjectNameTree)carbonObject).ObjectName));

			return carbonObject;
		}

		private static void ReadCount(StringCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			// The getter is passed as a lambda, so Count is read inside CreateProperty rather than
			// here.
			ProviderExtractBase.CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider);
		}

		private static void ReadIsReadOnly(StringCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
		}

		private static void ReadIsSynchronized(StringCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsSynchronized", () => originalObject.IsSynchronized, filterProvider);
		}

		private static void ReadItem(StringCollection originalObject, ICarbonObject carbonObject)
		{
			// index is incremented before use, so property names are 1-based: for {"a", "b"} the
			// child gets "Item Value 1" = "a" and "Item Value 2" = "b".
			int index = 0;
			// The child is attached before the loop, so an empty collection still yields an "Item"
			// object that simply has no properties.
			CarbonObject itemObject = new CarbonObject("Item", typeof(string));
			((ICollection<ICarbonObject>)carbonObject).Add(itemObject);

			foreach (string value in originalObject)
			{
				index++;
				// Names come from the position, not the value, so repeated strings each get their
				// own property. For a string argument Convert.ToString returns the value
				// unchanged, so a null entry stays null.
				itemObject.Properties.Set(new CarbonProperty(
					string.Format(CultureInfo.CurrentCulture, "Item Value {0}", index),
					typeof(string),
					Convert.ToString(value, CultureInfo.CurrentCulture)));
			}
		}

		#endregion

		#region Dynamic Nodes

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(StringCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : StringCollection", parent.ObjectName));

			// "Item" is the only child kind, so the list holds at most that one node.
			Extract(() => BrowseItem(parent, nodes));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

			return nodes;
		}

		private static void BrowseItem(DynamicCarbonObjectNode parent, IList<DynamicCarbonObjectNode> nodes)
		{
			// The loader ignores its arguments and returns an empty sequence, so expanding this
			// node shows no deeper children.
			nodes.Add(new DynamicCarbonObjectNode("Item", typeof(string), parent, false,
				new DynamicChildLoader((node, types) => Enumerable.Empty<DynamicCarbonObjectNode>())));
		}

		#endregion
	}
}
