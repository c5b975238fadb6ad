/*
 * Edits a string option that holds a test resource key, and stores values unchanged. ShowEditor
 * lets the user pick from the associated element's available resources in a dialog. GetShownValue
 * shows a key together with its resource type's friendly name. SetAssociatedTestElement must run
 * first, because both methods read that element.
 */
using System;
using System.Globalization;
using System.Linq;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Options
{
	public class TestResourceOptionEditor : IComposedOptionEditor<string>, ITestElementOptionEditor
	{
		private readonly string[] _allowedResourceTypes;

		private ITestElement _associatedTestElement;

		/// <summary>
		/// A null type list is treated as empty. An empty list lets every resource type pass the
		/// filter in ShowEditor.
		/// </summary>
		public TestResourceOptionEditor(string[] allowedResourceTypes)
		{
			if (allowedResourceTypes == null)
			{
				allowedResourceTypes = new string[0];
			}

			_allowedResourceTypes = allowedResourceTypes;
		}

		public void SetAssociatedTestElement(ITestElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException("element");
			}

			_associatedTestElement = element;
		}

		public string Serialize(string value)
		{
			return value;
		}

		public string Deserialize(string value)
		{
			return value;
		}

		public ComposedEditorResult<string> ShowEditor(string value, nint owner)
		{
			var filteredResources = _associatedTestElement.GetAvailableTestResources()
				.Where(x => _allowedResourceTypes.Any(typeName => x.TypeName == typeName) || _allowedResourceTypes.Length == 0)
				.ToList();

			// The current value is matched to a resource by ordinal key comparison, then to a
			// dialog entry by display text, so the dialog can preselect it. When there is no
			// match, nothing is preselected.
			var selected = filteredResources.FirstOrDefault(x => string.Equals(value, x.ResourceKey, StringComparison.Ordinal));

			var itemEntries = filteredResources
				.Select(x => new PickableItem(x.ToString(), x.GetDescriptivePath(), x))
				.ToList();

			var currentItem = selected == null ? null : itemEntries.FirstOrDefault(x => x.ItemText == selected.ToString());

			var dialog = new ItemPickerDialog(Guid.NewGuid(), itemEntries, currentItem, Strings.TestResourceOptionEditor_ShowEditor_Select_test_resource);
			bool? dlgResult = WindowHelper.ShowVsDialog(dialog);

			// A confirmed dialog gives a valid result only when the chosen entry wraps a test
			// resource. In every other case, including a cancel, the result is invalid.
			if (dlgResult == true)
			{
				PickableItem sel = dialog.ViewModel.SelectedItem;

				if (sel != null)
				{
					var se = sel.Item as ITestResource;

					if (se != null)
					{
						return ComposedEditorResult<string>.Valid(se.ResourceKey);
					}
				}

				return ComposedEditorResult<string>.Invalid("No item selected");
			}

			return ComposedEditorResult<string>.Invalid("Cancelled");
		}

		public string GetShownValue(string value)
		{
			var resource = _associatedTestElement.GetAvailableTestResources().FirstOrDefault(x => (x.ResourceKey == value));
			// A key with no matching available resource is shown as the raw value.
			return resource == null ? value : string.Format(CultureInfo.CurrentCulture, "{0} ({1})", resource.ResourceKey, resource.TypeFriendlyName);
		}
	}
}
