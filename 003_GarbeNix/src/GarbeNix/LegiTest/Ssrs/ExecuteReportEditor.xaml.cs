/*
 * Hosts the editing UI for an execute-report action: the constructor builds a view model around
 * the action, binds it as the data context and starts its initialization when the control loads.
 * Changes to report-related view-model properties become commit requests, and committing applies
 * the view model's parameters before reporting success.
 */
using System;
using System.ComponentModel;
using System.Windows;
using GalaSoft.MvvmLight;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Ssrs
{
	public partial class ExecuteReportEditor : ElementEditor
	{
        public ExecuteReportEditor(ExecuteReportAction action)
        {
            this.InitializeComponent();
            DataContext = ViewModel = new ExecuteReportEditorViewModel(Guid.NewGuid(), new DispatcherWrapper(this.Dispatcher), VsDialogProviderFactory.CreateDialogProvider(this, "Execute Report"), action);
            ViewModel.PropertyChanged += ViewModelOnPropertyChanged;
            // Initialization waits for Loaded rather than running in the constructor, and WPF may
            // raise Loaded more than once.
            this.Loaded += (o, e) => ViewModel.Initialize(); 
        }
        private void ViewModelOnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
		{
			string propertyName = propertyChangedEventArgs.PropertyName;

			// Only these property names request a commit, and any other view-model change is
			// ignored; parameter values are matched through a shared name constant.
			if(propertyName == nameof(ViewModel.SelectedItem)
				|| propertyName == nameof(ViewModel.ReportServerAddress) 
				|| propertyName == nameof(ViewModel.UseNegotiate) 
				|| propertyName == nameof(ViewModel.IsSharePoint)
				|| propertyName == ExecuteReportEditorViewModel.ParameterValuePropertyName 
				|| propertyName == nameof(ViewModel.InitialFolder))

            {
				RaiseCommitRequired();
			}
		
		}
		public ExecuteReportEditorViewModel ViewModel { get; }

		/// <summary>
		/// Editable parameters are not used by this editor.
		/// </summary>
		protected override void SetEditableParameters(IOptionGroup editableParameters)
		{
		}

		protected override void Commit(Action<IValidationResult> onComplete)
		{
            ViewModel.UpdateParameters();
			// The result is always reported as valid, since no validation runs here.
			onComplete.Raise(ValidationResult.Valid);
		}
    }
}
