/*
 * Placeholder editor shown when nothing is selected or no editor could be loaded. It displays a
 * prompt text and has no parameters to edit.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Options
{
	/// <summary>
	/// Interaction logic for ElementEditorDefaultContentControl.xaml
	/// </summary>
	public partial class ElementEditorDefaultContentControl : ElementEditor
	{
		string _text;

		public ElementEditorDefaultContentControl()
		{
			InitializeComponent();
			promptBlock.Text = Strings
				.ElementEditorDefaultContentControl_Please_select_an_element_to_configure;
		}

		public string Text
		{
			get
			{
				return _text;
			}
			set
			{
				_text = value;
				// A null or empty value restores the stock prompt.
				promptBlock.Text = !string.IsNullOrEmpty( _text )
					? _text
					: Strings.ElementEditorDefaultContentControl_Please_select_an_element_to_configure;
			}
		}

		/// <summary>
		/// Ignores the parameters, since this control edits nothing.
		/// </summary>
		protected override void SetEditableParameters( IOptionGroup editableParameters )
		{
		}

		/// <summary>
		/// Nothing here is editable, so commit reports a valid result immediately.
		/// </summary>
		protected override void Commit( Action<IValidationResult> onComplete )
		{
			onComplete( ValidationResult.Valid );
		}
	}
}
