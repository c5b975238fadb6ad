/*
 * Picks a row style for each ICarbonObjectWrapper by remembering which node keys are expanded.
 * MainWindow's row-expansion handler calls NodeExpanded or NodeCollapsed to add or remove a key in
 * one shared set. SelectStyle checks that set before looking at the kind of node.
 */
namespace ComparisonDocumentation
{
    using System.Collections.Generic;
    using System.Windows;
    using System.Windows.Controls;

    using GarbeNix.CarbonFramework.UI.ViewModel;
    using GarbeNix.Common.Helper;

    /// <summary>
    /// Compares a <see cref="ICarbonObjectWrapper"/> to pick a style based on
    /// the type of node - object vs. property - and whether it is expanded.
    /// </summary>
    internal class TreeRowStyleSelector : StyleSelector
    {
        /// <summary>
        /// Holds the keys of expanded nodes. Items with a null Key are never added, so they can
        /// never get ExpandedStyle.
        /// </summary>
        private readonly HashSet<string> _expandedNodes = new HashSet<string>();

        public Style ExpandedStyle { get; set; }

        public Style ObjectStyle { get; set; }

        public Style PropertyStyle { get; set; }

        public void NodeCollapsed(ICarbonObjectWrapper pair)
        {
            if (pair.Key != null)
            {
                this._expandedNodes.Remove(pair.Key);
            }
        }

        public void NodeExpanded(ICarbonObjectWrapper pair)
        {
            if (pair.Key != null)
            {
                this._expandedNodes.AddIfNotExists(pair.Key);
            }
        }

        public override Style SelectStyle(object item, DependencyObject container)
        {
            var pair = item as ICarbonObjectWrapper;
            if (pair != null)
            {
                // Expansion is checked before node kind, so an expanded property row gets
                // ExpandedStyle rather than PropertyStyle.
                if (pair.Key != null && this._expandedNodes.Contains(pair.Key))
                {
                    return this.ExpandedStyle;
                }

                if (pair.Property != null)
                {
                    return this.PropertyStyle;
                }

                return this.ObjectStyle;
            }

            // Items that are not ICarbonObjectWrapper get no style from this selector.
            return null;
        }
    }
}
