using System;
using System.Linq;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
	public partial class CarbonObjectWrapper
	{
		/// <summary>
		/// Wraps a comparison pair as an object row; its children and the properties that the
		/// visibility mask and the filter let through are built when the row is expanded.
		/// </summary>
		public CarbonObjectWrapper(ICarbonComparisonPair node, ChildContentStates visibilityMask, IFilterProvider filterProvider)
			: this(node != null ? node.LeftObjectName : string.Empty, node != null ? node.RightObjectName : string.Empty, node != null ? node.State : PairState.Equal, node != null ? node.ObjectTypeName : string.Empty)
		{
			if(node == null)
			{
				throw new ArgumentNullException("node");
			}

			if(filterProvider == null)
			{
				throw new ArgumentNullException("filterProvider");
			}

			_node = node;
			_visibilityMask = visibilityMask;
			_filterProvider = filterProvider;
			Key = node.ObjectName;
			HasChildren = node.Count > 0 || node.Properties.Any(x => (x.State.ToChildContentState() & visibilityMask) > ChildContentStates.None);
			IsEqualButIncludesNotEqualChildren = node.State == PairState.NotEqual && node.ExclusiveState == PairState.Equal;
		}
	}
}
