#region Using Directives

using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Helper;

#endregion

namespace CarbonComparison
{
	/// <summary>
	/// One node of the comparison tree, pairing an object from the left tree with its counterpart
	/// from the right. At least one side is always present.
	/// </summary>
	internal class ObjectComparisonPair : Tree<ICarbonComparisonPair>, ICarbonComparisonPair
	{
		private ChildContentStates _visibilityMask = ChildContentStates.None;

		/// <summary>
		/// Initializes a new instance of the <see cref="ObjectComparisonPair"/> class.
		/// </summary>
		/// <param name="leftObject">The left object.</param>
		/// <param name="rightObject">The right object.</param>
		/// <param name="properties">The properties.</param>
		/// <param name="references">The references.</param>
		[SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "rightObject", Justification = "Correct.")]
		[SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "leftObject", Justification = "Correct.")]
		public ObjectComparisonPair(ICarbonObject leftObject, ICarbonObject rightObject, IEnumerable<ICarbonPropertyComparisonPair> properties, IEnumerable<ICarbonReferenceComparisonPair> references)
		{
			if (properties == null)
				throw new ArgumentNullException("properties");
			if (references == null)
				throw new ArgumentNullException("references");
			// A pair with neither side has no name or type to report, so ObjectName and
			// ObjectTypeName would fail.
			if (leftObject == null && rightObject == null)
				throw new InvalidOperationException("leftObject and rightObject cannot both be null.");

			ContentState = ChildContentStates.None;
			// The default filter shows every child, ordered by name. SetVisibilityMask replaces it
			// with one that also filters.
			VisibilityFilter = collection => collection
				.OrderBy(x => x.ObjectName);

			RightObject = rightObject;
			LeftObject = leftObject;
			// Copying the sequences evaluates them once here. The lazy Select from CreateFromLeft
			// and CreateFromRight would otherwise build fresh pairs on every enumeration.
			Properties = new List<ICarbonPropertyComparisonPair>(properties);
			References = new List<ICarbonReferenceComparisonPair>(references);

			// A one-sided pair never looks at its properties or references; its state comes only
			// from which side is missing.
			if (leftObject == null)
			{
				State = PairState.RightOnly;
				// ExclusiveState keeps the state of this object alone. State may later become
				// NotEqual through Add when a child differs.
				ExclusiveState = State;
				return;
			}

			if (rightObject == null)
			{
				State = PairState.LeftOnly;
				ExclusiveState = State;
				return;
			}

			bool objTypesEqual = leftObject.ObjectType == rightObject.ObjectType;
			bool attributesEqual = Properties.All(x => x.State == PairState.Equal);
			bool referencesAttributesEqual = References.All(x => x.State == PairState.Equal);

			// Properties and references that are empty count as equal, so objects of the same type
			// with no properties or references compare Equal.
			State = objTypesEqual && attributesEqual && referencesAttributesEqual ? PairState.Equal : PairState.NotEqual;
			ExclusiveState = State;
		}

		public ChildContentStates ContentState { get; set; }

		public PairState ExclusiveState { get; private set; }

		#region ICarbonComparisonPair Members

		/// <summary>
		/// Gets the left item.
		/// </summary>
		/// <value>The left item.</value>
		public ICarbonObject LeftObject { get; private set; }

		/// <summary>
		/// Gets the name of the left item.
		/// </summary>
		/// <value>The name of the left item.</value>
		public string LeftObjectName
		{
			get { return LeftObject == null ? String.Empty : LeftObject.ObjectName; }
		}

		/// <summary>
		/// Gets the name of the object.
		/// </summary>
		/// <value>The name of the object.</value>
		public string ObjectName
		{
			// This is safe because the constructor rejects the case where both sides are null.
			get { return LeftObject == null ? RightObject.ObjectName : LeftObject.ObjectName; }
		}

		/// <summary>
		/// Gets the type of the object.
		/// </summary>
		/// <value>The type of the object.</value>
		public string ObjectTypeName
		{
			get { return LeftObject == null ? RightObject.ObjectType : LeftObject.ObjectType; }
		}

		/// <summary>
		/// Gets or sets the parent.
		/// </summary>
		/// <value>The parent.</value>
		public ICarbonComparisonPair Parent { get; set; }

		/// <summary>
		/// Gets the properties.
		/// </summary>
		/// <value>The properties.</value>
		public IEnumerable<ICarbonPropertyComparisonPair> Properties { get; private set; }

		/// <summary>
		/// Gets the references.
		/// </summary>
		/// <value>The references.</value>
		public IEnumerable<ICarbonReferenceComparisonPair> References { get; private set; }

		/// <summary>
		/// Gets the right item.
		/// </summary>
		/// <value>The right item.</value>
		public ICarbonObject RightObject { get; private set; }

		/// <summary>
		/// Gets the name of the right item.
		/// </summary>
		/// <value>The name of the right item.</value>
		public string RightObjectName
		{
			get { return RightObject == null ? String.Empty : RightObject.ObjectName; }
		}

		/// <summary>
		/// Gets the state.
		/// </summary>
		/// <value>The state.</value>
		public PairState State { get; private set; }

		/// <summary>
		/// Gets the visibility mask.
		/// </summary>
		/// <value>The visibility mask.</value>
		public ChildContentStates VisibilityMask
		{
			get { return _visibilityMask; }
			set
			{
				// Skipping an unchanged mask avoids walking the whole subtree again.
				if (_visibilityMask != value)
				{
					SetVisibilityMask(value);
					_visibilityMask = value;
				}
			}
		}

		/// <summary>
		/// Creates a comparison pair that only has a left object.
		/// </summary>
		/// <param name="leftObject">The left item.</param>
		/// <returns>A <see cref="ObjectComparisonPair"/>.</returns>
		public static ObjectComparisonPair CreateFromLeft(ICarbonObject leftObject)
		{
			if (leftObject == null)
				throw new ArgumentNullException("leftObject");

			var leftProperties = leftObject.Properties.Select(x => new PropertyComparisonPair(x, null));
			var leftReferences = leftObject.References
				.Select(x => new CarbonReferenceComparisonPair(x, null));

			return new ObjectComparisonPair(leftObject, null, leftProperties, leftReferences);
		}

		/// <summary>
		/// Creates a comparison pair that only has a right object.
		/// </summary>
		/// <param name="rightObject">The right item.</param>
		/// <returns>A <see cref="ObjectComparisonPair"/>.</returns>
		public static ObjectComparisonPair CreateFromRight(ICarbonObject rightObject)
		{
			if (rightObject == null)
				throw new ArgumentNullException("rightObject");

			IEnumerable<PropertyComparisonPair> rightProperties =
				rightObject.Properties.Select(x => new PropertyComparisonPair(null, x));
			IEnumerable<CarbonReferenceComparisonPair> rightReferences =
				rightObject.References.Select(x => new CarbonReferenceComparisonPair(null, x));

			return new ObjectComparisonPair(null, rightObject, rightProperties, rightReferences);
		}

		public override void Add(ICarbonComparisonPair item)
		{
			if (item == null)
				throw new ArgumentNullException("item");

			base.Add(item);
			// Parent is set before ModifyContentState so that the walk up the ancestors reaches
			// the root.
			item.Parent = this;

			// state may have changed, modify state accordingly...
			ModifyContentState(item.State, item.ContentState);
			// Only a change from Equal to NotEqual is made. One-sided states are never overwritten
			// by children.
			if (State == PairState.Equal && item.State != PairState.Equal)
				State = PairState.NotEqual;
		}

		public ICarbonComparisonPair FindRoot()
		{
			ICarbonComparisonPair parent = Parent;
			if (parent == null)
				return this;

			while (parent.Parent != null)
				parent = parent.Parent;

			return parent;
		}

		#endregion

		/// <summary>
		/// Merges the child's state and content flags into this node and each ancestor. The walk
		/// stops at the first node that already holds every new flag, because everything above it
		/// already has them too.
		/// </summary>
		private void ModifyContentState(PairState pairState, ChildContentStates contentState)
		{
			ChildContentStates newContentState = pairState.ToChildContentState() | contentState;

			for (ICarbonComparisonPair item = this;
				item != null && (item.ContentState & newContentState) != newContentState;
				item = item.Parent)
			{
				item.ContentState = item.ContentState | newContentState;
			}
		}

		private void SetVisibilityMask(ChildContentStates visibilityMask)
		{
			// Every descendant gets its own filter. The recursive call writes the field directly
			// and skips the property's change check.
			AllChildren().OfType<ObjectComparisonPair>().Each(x => x.SetVisibilityMask(visibilityMask));

			// A child stays visible if its own state or any state in its subtree matches the mask.
			// For example, an Equal parent with one NotEqual grandchild still shows under a
			// NotEqual mask.
			VisibilityFilter = collection => collection.Where(pair => (((pair.State.ToChildContentState() & visibilityMask)
																	   | (pair.ContentState & visibilityMask)) > ChildContentStates.None)).OrderBy(pair => pair.ObjectName);

			this._visibilityMask = visibilityMask;
		}
	}
}
