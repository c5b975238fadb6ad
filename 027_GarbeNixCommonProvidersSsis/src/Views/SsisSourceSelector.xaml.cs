/*
 * A WPF user control for choosing an SSIS source location, with selection state, validation and
 * location creation all handled by a view model that SetDataContext builds. SetDataContext must
 * run before FullyValid, Validate, CreateSelectedLocation or the OK button are used, since they
 * call the view model directly. OK raises OnOk only after the view model's validation callback
 * reports completion, while Cancel raises OnCancel at once.
 */
using System;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Wrappers;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Providers.Ssis.Properties;
using GarbeNix.Common.Providers.Ssis.ViewModels;
using GarbeNix.Common.Providers.Ssis.Interfaces;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using Telerik.Windows.Controls;
using GarbeNix.UI.Sql.Controls;
using System.Diagnostics.CodeAnalysis;
using Telerik.Windows.Controls.GridView;
using System.Windows.Controls;

namespace GarbeNix.Common.Providers.Ssis.Views
{
    public partial class SsisSourceSelector : UserControl
    {
        private SsisSourceSelectorViewModel _viewModel;

        // The controls (AddFile ... PasswordGridView) are declared by SsisSourceSelector.xaml.

        /// <summary>
        /// Sets up the UserControl and the default theme
        /// </summary>
        public SsisSourceSelector()
        {
            // A theme is applied only when none is set, so an application-wide theme chosen
            // elsewhere is kept, and it is set before InitializeComponent builds the XAML
            // controls.
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }
            InitializeComponent();
        }

        public FileSystemObject SelectedLocation
        {
            get
            {
                // Before SetDataContext this reads null and the setter silently ignores the value.
                return _viewModel?.SelectedLocation;
            }
            set
            {
                _viewModel?.SetSelectedLocation(value);
            }
        }

        public bool FullyValid
        {
            get
            {
                return _viewModel.FullyValid;
            }
        }

        public void SetDataContext(ISsisSourceProvider sourceProvider, bool filteringAvailable,
            bool dialogButtonsAvailable, Action<FileSystemObject, ISsisSourceProvider> setValidationConstraints, IPackageHelper packageHelper)
        {
            var sqlLocationEditor = SqlServerLocationEditor;
            // The view model receives a dialog provider tied to this control and a wrapper around
            // this control's dispatcher.
            var dataCont = _viewModel = new SsisSourceSelectorViewModel(sourceProvider,
                                                   DialogProviderFactory.ForWpfObject(this, Strings.SsisSourceSelector_SSIS_Source_Selector),
                                                   new DispatcherWrapper(Dispatcher),
                                                   filteringAvailable,
                                                   dialogButtonsAvailable,
                                                   setValidationConstraints,
                                                   packageHelper);
            DataContext = dataCont;
            // The SQL Server editor is given the same view model explicitly, so both views share
            // one selection state.
            sqlLocationEditor.DataContext = dataCont;
        }

        public Action OnOk { get; set; }

        public Action OnCancel { get; set; }

        private void OnOkClick(object sender, System.Windows.RoutedEventArgs e)
        {
            // Validation reports through a callback; a false result raises nothing and leaves the
            // selector open.
            _viewModel.Validate(complete =>
            {
                if (complete)
                {
                    OnOk.Raise();
                }
            });
        }

        private void OnCancelClick(object sender, System.Windows.RoutedEventArgs e)
        {
            OnCancel.Raise();
        }

        public void Validate(Action<bool> onComplete)
        {
            _viewModel.Validate(onComplete);
        }

        /// <summary>
        /// Passes the flag through to the view model and returns its success result.
        /// </summary>
        public bool CreateSelectedLocation(bool suppressDialogs)
        {
            return _viewModel.CreateSelectedLocation(suppressDialogs);
        }
    }
}
