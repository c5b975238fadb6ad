/*
 * Code-behind for a parameter picker that hands its work to ParameterSelectorViewModel. The caller
 * builds the view, then calls SetDataContext with a provider, which creates the view model from
 * the stored message, validator and dispatcher. On the first Loaded event the view model's Load
 * runs. OK and Cancel clicks only raise the actions the caller supplied, and the caller then reads
 * SelectedParameter.
 */
using GarbeNix.Common.Helper;
using GarbeNix.Common.Parameterization;
using GarbeNix.UI.Sql.ViewModels;
using System;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.Sql.Views
{
    public partial class ParameterSelector
    {
        private readonly IDispatcher _dispatcher;
        private readonly string _message;
        private readonly Func<IParameter, bool> _validator;
        private ParameterSelectorViewModel _viewModel;

        public ParameterSelector(string message, Func<IParameter, bool> validator, IDispatcher dispatcher)
        {
            if (dispatcher == null)
                throw new ArgumentNullException("dispatcher");

            // The theme is set before InitializeComponent, so it is in place when the XAML
            // controls are created; an existing application theme is left alone.
            if (StyleManager.ApplicationTheme == null)
                StyleManager.ApplicationTheme = new Windows8Theme();

            // A missing validator becomes one that accepts every parameter, and a blank or
            // whitespace message falls back to a fixed prompt.
            _validator = validator ?? (x => true);
            _message = string.IsNullOrWhiteSpace(message) ? "Please select a parameter" : message;
            _dispatcher = dispatcher;

            InitializeComponent();

            Loaded += OnLoaded;
        }

        public Action OnCancel { get; set; }

        public Action OnOk { get; set; }

        public IParameter SelectedParameter
        {
            // Stays null until SetDataContext has created a view model.
            get { return _viewModel == null ? null : _viewModel.SelectedParameter; }
        }

        public void SetDataContext(IParameterizationProvider parameterizationProvider)
        {
            _viewModel = new ParameterSelectorViewModel(_message, parameterizationProvider, _validator, _dispatcher);
            DataContext = _viewModel;
        }

        private void OnCancelClick(object sender, RoutedEventArgs e)
        {
            OnCancel.Raise();
        }

        private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            // Unsubscribing first makes Load run only once; SetDataContext must have been called
            // before loading, or _viewModel is null here and this throws.
            Loaded -= OnLoaded;
            _viewModel.Load();
        }

        private void OnOkClick(object sender, RoutedEventArgs e)
        {
            OnOk.Raise();
        }
    }
}
