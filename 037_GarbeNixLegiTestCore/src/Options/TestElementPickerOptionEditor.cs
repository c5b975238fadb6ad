namespace GarbeNix.LegiTest.Core.Options
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Windows;
    using GarbeNix.Common.Options;
    using Composition;
    using Contracts.Core;
    using Helper;
    using Refactoring;
    using UI.VisualStudioExtensibility.Helper;

    /// <summary>
    ///     For options that have associated test asset elements.
    /// </summary>
    public class TestElementPickerOptionEditor : GuidOptionEditor, ITestElementOptionEditor
    {
        /// <summary>
        ///     Filter by which tree items are show in selector only if the tree item is an ITestElement
        /// </summary>
        private readonly Func<ITestElement, bool> _treeFilter;

        /// <summary>
        ///     Prompt that appears on the combo box when picking a related element.
        /// </summary>
        private readonly string _prompt;

        /// <summary>
        ///     The element that has code with id variables.
        /// </summary>
        private ITestElement _associatedElement;

        /// <summary>
        ///     Initializes a new instance of the <see cref="TestElementPickerOptionEditor" /> class.
        /// </summary>
        /// <param name="selector">The selector filter.</param>
        /// <param name="prompt">The prompt.</param>
        public TestElementPickerOptionEditor(Func<ITestElement, bool> selector, string prompt)
        {
            // A whitespace-only prompt is rejected as well as null, because it is shown in the
            // dialog.
            if (string.IsNullOrWhiteSpace(prompt))
                throw new ArgumentNullException("prompt");

            // A null selector means every element is allowed.
            _treeFilter = selector ?? (c => true);
            _prompt = prompt;
        }

        /// <summary>
        ///     Sets the associated element to find ids from.  This can't be null.
        /// </summary>
        /// <param name="element">The owning element to get preceding assets from</param>
        public void SetAssociatedTestElement(ITestElement element)
        {
            if (element == null)
                throw new ArgumentNullException("element");

            _associatedElement = element;
        }

        /// <summary>
        ///     Pick an asset within the specified test suite.  This filters based on what unique ids
        ///     can be selected.
        /// </summary>
        /// <param name="owningSuite">The suite to search for assets</param>
        /// <param name="selector">Overrides the controls configuration to only select what has been specified.</param>
        /// <param name="relatedElement">Selected asset</param>
        public bool PickAsset(ITestSuite owningSuite, Func<ITestElement, bool> selector, out ITestElement relatedElement)
        {
            if (owningSuite == null)
                throw new ArgumentNullException("owningSuite");

            if (selector == null)
                throw new ArgumentNullException("selector");

            // Overrides possible id list from this.  In PickAsset(ITestSuite) we use GetPreceding...
            var possibleIds =
                new HashSet<Guid>(
                    owningSuite.GetAllElements().Where(selector).Select(x => x.UniqueId)
                    );

            // Then we run a select from the test-suite down as its effectively the same.
            return PickAsset(owningSuite, out relatedElement, possibleIds);
        }

        /// <summary>
        ///     Pick an asset within the specified test suite.  The element at which we should look
        ///     for preceeding assets should be set with SetAssociatedtestElement.  This is the default
        ///     way to select elements for test actions
        /// </summary>
        /// <param name="owningSuite">The suite to search for assets</param>
        /// <param name="relatedElement">Selected asset</param>
        public bool PickAsset(ITestSuite owningSuite, out ITestElement relatedElement)
        {
            if (owningSuite == null)
                throw new ArgumentNullException("owningSuite");

            // Only elements that precede the associated element and pass the configured filter can
            // be picked. SetAssociatedTestElement must have been called first, because
            // _associatedElement is dereferenced here without a check.
            var possibleIds = new HashSet<Guid>(
                _associatedElement.GetPrecedingElements()
                .Where(_treeFilter)
                .Select(x => x.UniqueId)
                );

            return PickAsset(owningSuite, out relatedElement, possibleIds);
        }

        /// <summary>
        ///     Pick an asset within the specified test suite.  The element at which we should look
        ///     for preceeding assets should be set with SetAssociatedtestElement.  This is the default
        ///     way to select elements for test actions
        /// </summary>
        /// <param name="owningSuite">The suite to search for assets</param>
        /// <param name="relatedElement">Selected asset</param>
        /// <param name="uniqueIds">Any ids we are allowed to return</param>
        public bool PickAsset(ITestSuite owningSuite, out ITestElement relatedElement,
            HashSet<Guid> uniqueIds)
        {
            if (owningSuite == null)
                throw new ArgumentNullException("owningSuite");

            if (uniqueIds == null)
                throw new ArgumentNullException("uniqueIds");

            // The out parameter must be assigned on every path, including cancel.
            relatedElement = null;
            var tree = new TreeItem(owningSuite, true, false);
            // Trimming happens before the dialog opens, so the user never sees an element whose id
            // is outside uniqueIds. Containers survive only if some descendant element is kept.
            TrimTreeItems(tree, uniqueIds);

            var selector = new TreeItemSelectorDialog(new[] { tree }, "Choose the related element", _prompt, false, false)
            {
                // The dialog uses this validator on the selected item, so the configured filter
                // still applies here. Nodes that are not ITestElement cannot be confirmed.
                ItemSelectionValidator = ValidateSelectedItem
            };

            var result = selector.ShowVsDialog();
            // ShowVsDialog returns a nullable bool. Null and false are both treated as a cancel.
            if (result.HasValue && result.Value)
            {
                // The cast gives null if the selected item is not an ITestElement. Callers still
                // receive true in that case.
                relatedElement = selector.SelectedItem.Item as ITestElement;
                return true;
            }

            return false;
        }

        /// <summary>
        ///     Validates the selected item.
        /// </summary>
        /// <param name="x">The x.</param>
        /// <returns>
        ///     <c>true</c> if [is selectable item] [the specified x]; otherwise, <c>false</c>.
        /// </returns>
        private bool ValidateSelectedItem(TreeItem x)
        {
            if (x == null) return false;

            var element = x.Item as ITestElement;
            if (element == null) return false;

            // This always uses the constructor filter, not the selector passed to
            // PickAsset(owningSuite, selector, ...). An element must pass both to be picked
            // through that overload.
            return _treeFilter(element);
        }

        /// <summary>
        ///     Trims the tree items.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="uniqueIds">The unique ids.</param>
        private static void TrimTreeItems(TreeItem parent, ICollection<Guid> uniqueIds)
        {
            // the copy of a list here solves the InvalidOperation exception that arises when
            // a collection is being modified inside a foreach loop
            foreach (var item in new List<TreeItem>(parent.Children))
            {
                var element = item.Item as ITestElement;
                // is valid to be seen
                if (element != null)
                {
                    // An allowed ITestElement is kept and its children are trimmed in turn. A
                    // disallowed one is removed with its children, even if they are allowed.
                    if (!uniqueIds.Contains(element.UniqueId)) parent.Children.Remove(item);
                    else TrimTreeItems(item, uniqueIds);
                }
                else
                {
                    TrimTreeItems(item, uniqueIds);
                    // A non-element node is removed once trimming leaves it childless. This also
                    // removes containers that started with no children.
                    if (item.Children.Count == 0) parent.Children.Remove(item);
                }
            }
        }

        /// <summary>
        ///     Raised by the option editor when to show it's custom ui editor.
        /// </summary>
        public override ComposedEditorResult<Guid> ShowEditor(Guid value, IntPtr owner)
        {
            // A null suite means there is no suite to search, so no dialog is shown.
            var suite = _associatedElement.EffectiveOwningSuite();
            if (suite == null)
            {
                return ComposedEditorResult<Guid>.Invalid("No associated test");
            }

            // Return what it chose
            ITestElement relatedElement;
            if (PickAsset(suite, out relatedElement))
            {
                // PickAsset can return true with a null element when the selected node is not an
                // ITestElement. That case is reported separately from a cancel.
                if (relatedElement == null)
                    return ComposedEditorResult<Guid>.Invalid("No item selected");

                return ComposedEditorResult<Guid>.Valid(relatedElement.UniqueId);
            }

            return ComposedEditorResult<Guid>.Invalid("Cancelled");
        }

        /// <summary>
        ///     Converts the value into a string value.  This could mean displaying names of
        ///     items instead of guids for dramatically better user understanding.
        /// </summary>
        /// <param name="value">Value type to convert to equated string value</param>
        /// <returns>String value that matches the guid typed value</returns>
        public override string GetShownValue(Guid value)
        {
            // The lookup only covers preceding elements. A stored id whose element now follows the
            // associated element, or was deleted, shows as not available.
            var element = _associatedElement.GetPrecedingElements().FirstOrDefault(
                x => x.UniqueId == value);

            if (element != null)
            {
                return string.Format(CultureInfo.CurrentCulture, "{0} ({1})",
                    element.Name, GetActionOrAssertionName(element));
            }

            // Guid.Empty is treated as "nothing chosen yet", as opposed to a stale id.
            return value == Guid.Empty ? "No element selected" : "Selected element not available";
        }

        private static string GetActionOrAssertionName(IInstantiableComponent instantiableComponent)
        {
            // Test steps are searched before assertions. If both share a UniqueTypeId, the step
            // name wins.
            var action = ElementManager.TestSteps.FirstOrDefault(
                            x => x.UniqueTypeId == instantiableComponent.UniqueTypeId);

            if (action != null)
                return action.Name;

            var assertion = ElementManager.Assertions
                .FirstOrDefault(x => x.UniqueTypeId == instantiableComponent.UniqueTypeId);

            return assertion == null ? "Not available" : assertion.Name;
        }
    }
}
