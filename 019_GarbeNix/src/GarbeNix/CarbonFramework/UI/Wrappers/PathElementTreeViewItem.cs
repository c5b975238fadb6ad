/*
 * Defines the fixed palette of path-expression fragments shown in the path builder tree: quote,
 * parenthesis and condition brackets, logical and comparison operators, and object and property
 * selectors. Each item holds the fragment text, an optional description and a padding rule.
 * Grouped entries are header items with drag and drop turned off, whose Children hold the
 * draggable fragments. HeaderString gives the tree label and DragDropString the text inserted on a
 * drop, padded with spaces as the item's padding requires.
 */
using System;
using System.Collections.Generic;

using GarbeNix.CarbonFramework.UI.Enums;
using GarbeNix.CarbonFramework.UI.Properties;

namespace GarbeNix.CarbonFramework.UI.Wrappers
{
    public class PathElementTreeViewItem
    {
        /// <summary>
        /// Placed with a space on each side between fragment and description in the tree label.
        /// </summary>
        private const string ElementDescriptionSeparator = "-";
        private const PathElementPadding ElementPaddingDefault = PathElementPadding.None;
        /// <summary>
        /// Defaults for every item; the object initializers in the factory methods override them
        /// per item.
        /// </summary>
        private const bool IncludeDescriptionInDisplayStringDefault = true;
        private const bool IsDragDropableDefault = true;
        /// <summary>
        /// Padding character added by BuildDragDropString around operator fragments.
        /// </summary>
        private const string Whitespace = " ";
        private readonly string _elementDescription;
        private readonly PathElementPadding _elementPadding;
        private readonly string _elementString;
        
        #region Constructor(s)

        /// <summary>
        /// Base of the constructor chain; the longer overloads call it first and then overwrite the
        /// description or padding, so all defaults are set exactly once here.
        /// </summary>
        private PathElementTreeViewItem(string elementString)
        {
            _elementString = elementString;
            _elementDescription = String.Empty;
            _elementPadding = ElementPaddingDefault;
            IsDragDroppable = IsDragDropableDefault;
            IncludeDescriptionInDisplayString = IncludeDescriptionInDisplayStringDefault;
        }

        private PathElementTreeViewItem(string elementString, string elementDescription)
            : this(elementString)
        {
            _elementDescription = elementDescription;
        }

        private PathElementTreeViewItem(string elementString, string elementDescription, PathElementPadding elementPadding)
            : this(elementString, elementDescription)
        {
            _elementPadding = elementPadding;
        }

        #endregion Constructor(s)

        #region Properties

        /// <summary>
        /// Each access builds new item instances, so callers get a separate list every time.
        /// </summary>
        public static IEnumerable<PathElementTreeViewItem> Miscellaneous
        {
            get
            {
                return new List<PathElementTreeViewItem>
                       {
                           new PathElementTreeViewItem("\"\"", Strings.PathBuilderDialog_DoubleQuoteElementTooltip, PathElementPadding.None),
                           new PathElementTreeViewItem("()", Strings.PathBuilderDialog_ParenElementTooltip, PathElementPadding.None),
                           new PathElementTreeViewItem("[]", Strings.PathBuilderDialog_ConditionalElementTooltip, PathElementPadding.None)
                       };
            }
        }
        
        /// <summary>
        /// Returns two group headers, logical then comparison operators, whose fragments are in
        /// their Children.
        /// </summary>
        public static IEnumerable<PathElementTreeViewItem> Operators
        {
            get
            {
                return new List<PathElementTreeViewItem>
                       {
                           LogicalOperators(),
                           ComparisonOperators()
                       };
            }
        }

        /// <summary>
        /// Returns two group headers, object selectors then property selectors.
        /// </summary>
        public static IEnumerable<PathElementTreeViewItem> Selectors
        {
            get
            {
                return new List<PathElementTreeViewItem>
                       {
                           ObjectSelectors(),
                           PropertySelectors()
                       };
            }
        }

        /// <summary>
        /// Null for leaf items and for the Miscellaneous items, since only the group factories
        /// assign it.
        /// </summary>
        public IEnumerable<PathElementTreeViewItem> Children { get; private set; }

        /// <summary>
        /// Computed on every read from the current IsDragDroppable and padding values.
        /// </summary>
        public string DragDropString
        {
            get { return BuildDragDropString(); }
        }

        public string HeaderString
        {
            get { return BuildHeaderString(); }
        }

        /// <summary>
        /// When false, HeaderString shows the fragment text without its description.
        /// </summary>
        public bool IncludeDescriptionInDisplayString { get; set; }

        public bool IsDragDroppable { get; set; }

        #endregion Properties

        #region Method(s) (private)

        private static PathElementTreeViewItem ComparisonOperators()
        {
            // The header text is passed as the element string with no description, so its
            // HeaderString is just that text; drag and drop is off, so its DragDropString is
            // empty.
            return new PathElementTreeViewItem(Strings.PathBuilderDialog_ComparisonOperatorsHeader)
                   {
                       IsDragDroppable = false,
                       Children = new List<PathElementTreeViewItem>
                                  {
                                      new PathElementTreeViewItem("==", Strings.PathBuilderDialog_EqualOperatorTooltip, PathElementPadding.Both),
                                      new PathElementTreeViewItem("!=", Strings.PathBuilderDialog_NotEqualOperatorTooltip, PathElementPadding.Both),
                                      new PathElementTreeViewItem("-> \"\"", Strings.PathBuilderDialog_MatchesOperatorTooltip, PathElementPadding.Left),
                                      new PathElementTreeViewItem(".contains(\"\")", Strings.PathBuilderDialog_ContainsOperatorTooltip, PathElementPadding.None)
                                  }
                   };
        }

        /// <summary>
        /// Both binary operators are padded on each side, while the unary "!" is not, so it can sit
        /// directly before its operand.
        /// </summary>
        private static PathElementTreeViewItem LogicalOperators()
        {
            return new PathElementTreeViewItem(Strings.PathBuilderDialog_LogicalOperatorsHeader)
                   {
                       IsDragDroppable = false,
                       Children = new List<PathElementTreeViewItem>
                                  {
                                      new PathElementTreeViewItem("&&", Strings.PathBuilderDialog_AndOperatorTooltip, PathElementPadding.Both) { IsDragDroppable = true },
                                      new PathElementTreeViewItem("||", Strings.PathBuilderDialog_OrOperatorTooltip, PathElementPadding.Both) { IsDragDroppable = true },
                                      new PathElementTreeViewItem("!", Strings.PathBuilderDialog_NotOperatorTooltip, PathElementPadding.None) { IsDragDroppable = true }
                                  }
                   };
        }

        /// <summary>
        /// Selector fragments are inserted unpadded so they join directly to adjacent path text,
        /// e.g. "/" followed by a name.
        /// </summary>
        private static PathElementTreeViewItem ObjectSelectors()
        {
            return new PathElementTreeViewItem(Strings.PathBuilderDialog_ObjectSelectorsHeader)
                   {
                       IsDragDroppable = false,
                       Children = new List<PathElementTreeViewItem>
                                  {
                                      new PathElementTreeViewItem("*", Strings.PathBuilderDialog_AnyObjectSelectorTooltip, PathElementPadding.None),
                                      new PathElementTreeViewItem(".", Strings.PathBuilderDialog_CurrentObjectSelectorTooltip, PathElementPadding.None),
                                      new PathElementTreeViewItem("..", Strings.PathBuilderDialog_ParentObjectSelectorTooltip, PathElementPadding.None),
                                      new PathElementTreeViewItem("/", Strings.PathBuilderDialog_AllChildrenObjectSelectorTooltip, PathElementPadding.None),
                                      new PathElementTreeViewItem("//", Strings.PathBuilderDialog_AllDescendantsObjectSelectorTooltip, PathElementPadding.None),
                                      new PathElementTreeViewItem("name()", Strings.PathBuilderDialog_ObjectNameSelectorTooltip, PathElementPadding.None),
                                      new PathElementTreeViewItem("type()", Strings.PathBuilderDialog_ObjectTypeSelectorTooltip, PathElementPadding.None)
                                  }
                   };
        }

        /// <summary>
        /// Property selectors begin with "." so they chain onto the preceding object selector.
        /// </summary>
        private static PathElementTreeViewItem PropertySelectors()
        {
            return new PathElementTreeViewItem(Strings.PathBuilderDialog_PropertySelectorsHeader)
                   {
                       IsDragDroppable = false,
                       Children = new List<PathElementTreeViewItem>
                                  {
                                      new PathElementTreeViewItem(".name()", Strings.PathBuilderDialog_PropertyNameSelectorTooltip, PathElementPadding.None),
                                      new PathElementTreeViewItem(".type()", Strings.PathBuilderDialog_PropertyTypeSelectorTooltip, PathElementPadding.None),
                                      new PathElementTreeViewItem(".value()", Strings.PathBuilderDialog_PropertyValueSelectorTooltip, PathElementPadding.None)
                                  }
                   };
        }

        /// <summary>
        /// An empty string is returned for non-draggable items such as group headers.
        /// </summary>
        private string BuildDragDropString()
        {
            if (!IsDragDroppable)
            {
                return String.Empty;
            }
            // Example: "==" with Both gives " == "; the matches fragment with Left gives " ->
            // \"\"" with only a leading space.
            switch (_elementPadding)
            {
                case PathElementPadding.None:
                    return _elementString;
                case PathElementPadding.Both:
                    return Whitespace + _elementString + Whitespace;
                case PathElementPadding.Left:
                    return Whitespace + _elementString;
                case PathElementPadding.Right:
                    return _elementString + Whitespace;
                // Any other padding value falls back to the unpadded fragment.
                default:
                    return _elementString;
            }
        }

        /// <summary>
        /// The description is used only when it is enabled and has non-whitespace text; a null
        /// description also falls through to the plain fragment.
        /// </summary>
        private string BuildHeaderString()
        {
            // Note: Elements may not always have descriptions
            if (IncludeDescriptionInDisplayString)
            {
                if (!String.IsNullOrWhiteSpace(_elementDescription))
                {
                    // Example: "==" with a description d yields "== - d".
                    return String.Format("{0} {1} {2}", _elementString, ElementDescriptionSeparator, _elementDescription);
                }
            }

            // Otherwise, just return the element string
            return _elementString;
        }

        #endregion Method(s) (private)
    }
}
