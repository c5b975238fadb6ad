/*
 * Edits a Guid option by letting the user pick a test asset in a dialog. SetAssociatedTestElement
 * must run before ShowEditor or GetShownValue, because both read that element. ShowEditor finds
 * the element's effective owning suite and runs PickAsset with the configured asset group ids. It
 * turns the outcome into either the asset's unique id or an invalid result with a reason.
 * GetShownValue renders a stored id as the asset name plus its type name.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Options
{
	public class TestAssetPickerOptionEditor : GuidOptionEditor, ITestElementOptionEditor
	{
		private readonly List<Guid> _assetGroupIds;
		private readonly string _optionName;

		/// <summary>
		/// Stays null until SetAssociatedTestElement is called.
		/// </summary>
		private ITestElement _associatedTestElement;

		/// <summary>
		/// Ctor.
		/// </summary>
		/// <param name="assetGroupIds">The asset groups to use</param>
		/// <param name="optionName">The name of the option</param>
		public TestAssetPickerOptionEditor(IEnumerable<Guid> assetGroupIds, string optionName)
		{
			// The ids are copied into a new list, so later changes to the passed sequence do not
			// affect this editor.
			_assetGroupIds = new List<Guid>(assetGroupIds);
			_optionName = optionName;
		}

		public void SetAssociatedTestElement(ITestElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException("element");
			}

			_associatedTestElement = element;
		}

		/// <summary>
		/// Shows the picker window for the pick suite.
		/// </summary>
		/// <param name="owningSuite">The owning suite.</param>
		/// <param name="element">The owning test element.</param>
		/// <param name="optionName">The name of the option.</param>
		/// <param name="assetGroupOrUniqueIds">The test asset groups to use.</param>
		/// <param name="asset">The asset.</param>
		/// <returns>True if successful.</returns>
		/// <exception cref="System.ArgumentNullException">
		/// owningSuite
		/// or
		/// assetGroupOrUniqueIds
		/// </exception>
		public static bool PickAsset(ITestSuite owningSuite, ITestElement element, string optionName, IList<Guid> assetGroupOrUniqueIds, out ITestAsset asset)
		{
			if (owningSuite == null)
			{
				throw new ArgumentNullException("owningSuite");
			}

			if (assetGroupOrUniqueIds == null)
			{
				throw new ArgumentNullException("assetGroupOrUniqueIds");
			}

			// The out value stays null on every path that returns false.
			asset = null;

			var dialog = new AssetPickerDialog(Guid.NewGuid(), owningSuite, assetGroupOrUniqueIds, element, optionName);
			bool? dlgResult = WindowHelper.ShowVsDialog(dialog);

			// Only an explicit true result counts as success; false and null are both treated as a
			// cancel.
			if (dlgResult != null && dlgResult.Value)
			{
				asset = dialog.ViewModel.SelectedItem;
				return true;
			}

			return false;
		}

		public override ComposedEditorResult<Guid> ShowEditor(Guid value, nint owner)
		{
			var owningSuite = _associatedTestElement.EffectiveOwningSuite();
			if (owningSuite == null)
			{
				return ComposedEditorResult<Guid>.Invalid("No associated test");
			}

			ITestAsset asset;
			if (PickAsset(owningSuite, _associatedTestElement, _optionName, _assetGroupIds, out asset))
			{
				// A confirmed dialog with no selected item gives an invalid result rather than an
				// empty id.
				if (asset == null)
				{
					return ComposedEditorResult<Guid>.Invalid("No item selected");
				}
				return ComposedEditorResult<Guid>.Valid(asset.UniqueId);
			}

			return ComposedEditorResult<Guid>.Invalid("Cancelled");
		}

		public override string GetShownValue(Guid value)
		{
			var sele = _associatedTestElement.GetAsset(value);
			if (sele != null)
			{
				return string.Format(CultureInfo.CurrentCulture, "{0} ({1})", sele.Name, GetAssetType(sele));
			}

			// An empty id means nothing was chosen. Any other id that the element cannot resolve
			// is reported as unavailable.
			return value != Guid.Empty ? "Selected asset not available" : "No asset selected";
		}

		private static string GetAssetType(IInstantiableComponent sele)
		{
			// The type name comes from the first registered asset factory whose type id matches,
			// or "Not available" when none does.
			var factory = ElementManager.Assets.FirstOrDefault(x => x.UniqueTypeId == sele.UniqueTypeId);
			return factory == null ? "Not available" : factory.Name;
		}
	}
}
