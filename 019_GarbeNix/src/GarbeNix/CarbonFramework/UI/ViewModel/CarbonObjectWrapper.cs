/*
 * Wraps one entry of a comparison tree for display: either a child object pair or a single
 * property pair of an object, with left and right names and a PairState. Children load lazily.
 * Setting IsExpanded to true builds wrappers for the node's child pairs and for the properties
 * that pass both the visibility mask and the filter provider, merged and sorted by name. Setting
 * it to false discards them again.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using ComparisonDocumentation;
using GarbeNix.Common.Helper;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
	public partial class CarbonObjectWrapper : ICarbonObjectWrapper
	{
		private readonly IFilterProvider _filterProvider;
		private readonly ICarbonComparisonPair _node;
		/// <summary>
		/// Holds the registry key for the object type name; ObjectTypeName turns it back into a
		/// name on each read.
		/// </summary>
		private readonly int _objectTypeKey;
		private readonly ChildContentStates _visibilityMask;
		private bool _isExpanded;

		/// <summary>
		/// The chained call runs before the null checks in the body, so it picks names with
		/// null-tolerant conditionals; an absent side gives an empty name and a missing property
		/// reads as Equal.
		/// </summary>
		public CarbonObjectWrapper(ICarbonComparisonPair node, ICarbonPropertyComparisonPair property)
			: this(property != null && property.LeftProperty != null ? property.LeftProperty.PropertyKey : string.Empty, property != null && property.RightProperty != null ? property.RightProperty.PropertyKey : string.Empty, property != null ? property.State : PairState.Equal, node != null ? node.ObjectTypeName : string.Empty)
		{
			if(node == null)
			{
				throw new ArgumentNullException("node");
			}

			if(property == null)
			{
				throw new ArgumentNullException("property");
			}

			Property = property;
		}

		private CarbonObjectWrapper(string leftName, string rightName, PairState state, string objectTypeName)
		{
			LeftName = leftName;
			RightName = rightName;
			State = state;
			Children = new ObservableCollection<ICarbonObjectWrapper>();

			_objectTypeKey = TypeNameRegistry.GetByName(objectTypeName);
		}

		public ObservableCollection<ICarbonObjectWrapper> Children { get; private set; }

		public bool HasChildren { get; private set; }

		public bool IsEqualButIncludesNotEqualChildren { get; private set; }

		[Localizable(false)]
		public bool IsExpanded
		{
			get
			{
				return _isExpanded;
			}
			set
			{
				// Returning on an unchanged value keeps a repeated true from loading the children
				// a second time, since LoadChildren appends to Children without clearing it.
				if(_isExpanded == value)
				{
					return;
				}

				_isExpanded = value;

				if(_isExpanded)
				{
					LoadChildren();
				}
				else
				{
					Children.Clear();
				}
			}
		}

		public string Key { get; private set; }

		public string LeftName { get; private set; }

		public string ObjectTypeName
		{
			get
			{
				return TypeNameRegistry.GetByKey(_objectTypeKey);
			}
		}

		public ICarbonPropertyComparisonPair Property { get; private set; }

		public string PropertyKey
		{
			get
			{
				if(Property == null)
				{
					return string.Empty;
				}

				return Property.PropertyKey;
			}
		}

		public string RightName { get; private set; }

		public PairState State { get; private set; }

		public void LoadChildren()
		{
			// A wrapper with no node has nothing to expand, so Children stays empty.
			if(_node == null)
			{
				return;
			}

			var childNodes = _node.Select(x => new CarbonObjectWrapper(x, _visibilityMask, _filterProvider));

			// A property is kept only when its state, mapped to a ChildContentStates flag,
			// overlaps the visibility mask and the filter provider accepts it; the left object and
			// property are preferred, falling back to the right side when the left is null.
			var childProperties =
				_node.Properties.Where(
							x =>
							(x.State.ToChildContentState() & _visibilityMask) > ChildContentStates.None &&
							_filterProvider.ShouldInclude(_node.LeftObject ?? _node.RightObject, x.LeftProperty ?? x.RightProperty))
						.Select(x => new CarbonObjectWrapper(_node, x));

			// Object and property children are merged into one list ordered by name; RightName is
			// used only when LeftName is null, and property wrappers from the public constructor
			// hold an empty string for a missing side, which sorts first.
			childNodes.Concat(childProperties).OrderBy(x => x.LeftName ?? x.RightName).Each(Children.Add);
		}
	}
}
