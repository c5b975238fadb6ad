using System;
using System.Windows.Controls;
using GarbeNix.Common.Options;

namespace GarbeNix.CarbonFramework
{
	using GarbeNix.UI.Dialog;

	/// <summary>
	/// Provides a base implementation for <see cref="ICarbonProviderEditor"/>.
	/// </summary>
	public abstract class CarbonProviderEditor : UserControl, ICarbonProviderEditor
	{
		/// <summary>
		/// Instantiates a new CarbonProviderEditor.
		/// </summary>
		protected CarbonProviderEditor()
		{
			DialogProvider = DialogProviderFactory.ForWpfObject(this);
		}

		/// <summary>
		/// Gets the dialog provider to use for displaying modal dialogs in a WPF application.
		/// </summary>
		protected GarbeNix.UI.Dialog.IDialogProvider DialogProvider { get; private set; }

		/// <summary>
		/// Sets the parameter group that contains the parameters that can be edited by the editor.
		/// </summary>
		/// <param name="editableParameters">The parameters that can be edited and will be set when the dialog is
		/// accepted.</param>
		public abstract void SetEditableParameters(IOptionGroup editableParameters);

		/// <summary>
		/// Attempts to finalize the parameter edits.
		/// </summary>
		/// <param name="onComplete">Action that is invoked with the result of the attempted edits.
		/// If the indicated result is true, the edits were committed.  If the indicated result is false, the
		/// edits were not committed and the editor remains open.</param>
		public abstract void TryCommit(Action<Boolean> onComplete);
	}
}
