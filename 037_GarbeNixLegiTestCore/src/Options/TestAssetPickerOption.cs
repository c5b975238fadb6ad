using System;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Options
{
	/// <summary>
	/// Guid option whose value is the unique id of a test asset picked from the given asset groups.
	/// </summary>
	public class TestAssetPickerOption : ComposedOption<Guid>, ITestElementOption
	{
		/// <summary>
		/// Ctor.
		/// </summary>
		/// <param name="elementName">The name of the element.</param>
		/// <param name="title">The title of the control.</param>
		/// <param name="description">The description.</param>
		/// <param name="assetGroupIds">The asset group ids used to determine which type of test asset is selected</param>
		public TestAssetPickerOption(string elementName, string title, string description, params Guid[] assetGroupIds)
			: base(elementName, title, description, Guid.Empty, new TestAssetPickerOptionEditor(assetGroupIds, title))
		{
		}

		/// <summary>
		/// Passes the element through only when the editor supports it. Otherwise the call does
		/// nothing.
		/// </summary>
		public void SetAssociatedTestElement(ITestElement element)
		{
			var editor = Editor as ITestElementOptionEditor;
			if (editor != null)
			{
				editor.SetAssociatedTestElement(element);
			}
		}
	}
}
