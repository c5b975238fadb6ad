using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Sql.Properties;
using GarbeNix.UI.Sql.ViewModels;
using Telerik.Windows.Controls;

namespace GarbeNix.UI.Sql.Views
{
    /// <summary>
    /// Interaction logic for SsisSourceSelector.xaml
    /// </summary>
    public partial class SsisSourceSelector : UserControl
    {
        SsisSourceSelectorViewModel _viewModel;
        public SsisSourceSelector()
        {
            // Only sets a theme when none is set, so a host application's theme choice is kept;
            // must precede InitializeComponent so the controls pick it up.
            if (StyleManager.ApplicationTheme == null)
                StyleManager.ApplicationTheme = new Telerik.Windows.Controls.Windows8Theme();

            InitializeComponent();
        }
        public FileSystemObject SelectedLocation
        {
            get { return (_viewModel == null) ? null : _viewModel.SelectedLocation; }
            // Assignments made before SetDataContext are dropped silently, not queued.
            set { if (_viewModel != null) _viewModel.SetSelectedLocation(value); }
        }

        public bool FullyValid
        {
            // Unlike SelectedLocation, this has no null guard and throws if SetDataContext has not
            // run.
            get { return _viewModel.FullyValid; }
        }

        public void SetDataContext(ISsisSourceProvider sourceProvider, bool filteringAvailable, 
            bool dialogButtonsAvailable, Action<FileSystemObject, ISsisSourceProvider> setValidationConstraints)
        {
            var editor = SqlServerLocationEditor;
            _viewModel = new SsisSourceSelectorViewModel(
                sourceProvider, DialogProviderFactory.ForWpfObject(this, Strings.SsisSourceSelector_SSIS_Source_Selector),
                new DispatcherWrapper(Dispatcher), filteringAvailable, dialogButtonsAvailable, setValidationConstraints);
            // The editor is named in XAML and does not inherit the new context by itself here, so
            // both it and this control get the same view model; the host must call this before any
            // other member.
            editor.DataContext = DataContext = _viewModel;
        }

        /// <summary>
        /// Action called after the Ok button has been clicked and valid has been set on the current
        /// object in the (optional) associated data context.
        /// </summary>
        public Action OnOk { get; set; }
        
        /// <summary>
        /// Action called after the Cancel button has been clicked.
        /// </summary>
        public Action OnCancel { get; set; }

        /// <summary>
        /// Validate the buttons, ensuring that the user has selected a provider which has SSIS packages, and
        /// that one of those is specified in the location.
        /// </summary>
        /// <param name="onComplete">Action called on complete</param>
        public void Validate(Action<bool> onComplete)
        {
            _viewModel.Validate(onComplete);
        }
        
        /// <summary>
        /// Create the currently specified location.  For Integration Services UI, this typically
        /// only creates a location for SQL Server connection managers, as the other sources don't require
        /// any server component..
        /// </summary>
        /// <param name="suppressDialogs">Suppress dialogs during creation.  If false, a number of dialogs
        /// may appear alerting the user of certain behaviors.</param>
        /// <returns>true if the location is complete and valid.  Should be called after Validate succeeds.</returns>
        public bool CreateSelectedLocation(bool suppressDialogs)
        {
            // Call only after Validate has reported success.
            return _viewModel.CreateSelectedLocation(suppressDialogs);
        }

        void OnOkClick(object sender, RoutedEventArgs e)
        {
            // Validation completes through a callback, so OnOk fires only after it reports
            // success; on failure nothing is raised and the panel stays open.
            _viewModel.Validate(complete =>
                                {
                                    if (complete)
                                        OnOk.Raise();
                                });
        }

        void OnCancelClick(object sender, RoutedEventArgs e)
        {
            // Cancel skips validation entirely.
            OnCancel.Raise();
        }
    }
}
