/*
 * Provides a WPF editor for choosing an SSRS location, and optionally its filter, for a provider's
 * option group. Every action is sent as an MvvmLight message, using the view model's InstanceId as
 * the token. A validation request carries a callback, and the control moves each callback back
 * onto its own Dispatcher. SetEditableParameters must run first: it takes the location and filter
 * options from the group and seeds the view model. TryCommit and the filter editor both validate
 * before they write anything to those options.
 */
using System;
using System.Linq;
using System.ServiceModel;
using System.Windows;
using System.Windows.Controls;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.UI;
using GarbeNix.CarbonFramework.UI.Views;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.ResourceLocations;
using GarbeNix.UI.Controls;
using GarbeNix.UI.Dialog;
using Telerik.Windows.Controls;

namespace GarbeNix.Common.Providers.Ssrs.Editor
{
    /// <summary>
    /// Interaction logic for SelectSsrsLocationControl.xaml
    /// </summary>
    public partial class SelectSsrsLocationControl : CarbonProviderEditor
    {
        private readonly SelectSsrsLocationViewModel _viewModel;
        private FilterProviderOption _filterProviderOption;
        private ComposedOption<Location> _locationOption;

        public SelectSsrsLocationControl()
        {
            // The theme is set only when none is set yet, so a theme the host application already
            // chose is kept.
            if (StyleManager.ApplicationTheme == null)
                StyleManager.ApplicationTheme = new Windows8Theme();

            InitializeComponent();
            // The view model is both the binding source and the backing store for the properties
            // below.
            DataContext = _viewModel = new SelectSsrsLocationViewModel();
        }

        /// <summary>
        /// Gets or sets a value indicating whether this control should display its own dialog buttons.
        /// If <see langword="false"/>, the owning window is assumed to provide them.
        /// </summary>
        public bool DialogButtonsAvailable
        {
            get { return _viewModel.DialogButtonsAvailable; }
            set { _viewModel.DialogButtonsAvailable = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether filtering is currently supported by this control.
        /// </summary>
        public bool FilteringAvailable
        {
            get { return _viewModel.FilteringAvailable; }
            set { _viewModel.FilteringAvailable = value; }
        }

        /// <summary>
        /// Gets the ID used to address messages to, or accept messages from, this control's view model.
        /// </summary>
        public Guid ViewModelInstanceId
        {
            get { return _viewModel.InstanceId; }
        }

        private void AddFileSystem_OnClick(object sender, RoutedEventArgs e)
        {
            string path;

            // A false result means no file was picked, so nothing is sent and the view model stays
            // as it was.
            if (!FileHandler.GetOpenFileName(out path, @"*.rdl", Properties.Strings.SelectSsrsLocationControl_AllItemsFilter,
                                             Properties.Strings.SelectSsrsItem, string.Empty, DialogProviderFactory.GetWinFormsHandle(this)))
                return;

            // Using the instance id as the token keeps the message to recipients registered for
            // this control's view model, so several editors can exist at once.
            Messenger.Default.Send(new SsrsFileLocationSelectedMessage(path), ViewModelInstanceId);
        }

        private void AddFolder_OnClick(object sender, RoutedEventArgs e)
        {
            string path;

            if (!FileHandler.GetFolder(out path, Properties.Strings.SelectAFolderOfSsrsItems,
                                       string.Empty, DialogProviderFactory.GetWinFormsHandle(this)))
                return;

            Messenger.Default.Send(new SsrsDirectoryLocationSelectedMessage(path), ViewModelInstanceId);
        }

        private void Ok_OnClick(object sender, RoutedEventArgs e)
        {
            // Reading the property into a local means the null check and the message use the same
            // delegate.
            var okAction = OkAction;
            if (okAction != null)
                Messenger.Default.Send(new ValidateSsrsLocationMessage(okAction), ViewModelInstanceId);
        }

        private void EditFilterClick(object sender, RoutedEventArgs e)
        {
            // While a web-service validation is running, the click is ignored so two requests do
            // not overlap.
            if (_viewModel.IsWebServiceValidationBusy)
                return;

            if (SsrsLocation == null)
            {
                DialogProvider.ShowError(Properties.Strings.SelectSsrsLocationControl_Source_not_set, Properties.Strings.SelectSsrsLocationControl_Please_set_the_source_before_editing_the_filter_);
                return;
            }

            // The location is captured now, so the filter editor gets the location that was
            // current at click time.
            var initialLocation = SsrsLocation;

            // The validation callback may not come on the UI thread, and StartFiltering opens a
            // modal window, so BeginInvoke moves it onto this control's Dispatcher.
            var notifyPage = new Action<bool>(x => Dispatcher.BeginInvoke(new Action(() => StartFiltering(x, initialLocation))));

            Messenger.Default.Send(new ValidateSsrsLocationMessage(notifyPage), ViewModelInstanceId);
        }

        private void StartFiltering(bool valid, Location location)
        {
            if (!valid)
                return;

            // Only the pending DirtyValue is set here; the committed Value changes only when
            // TryCommit succeeds.
            _locationOption.DirtyValue = location;
            ProviderFilterWindow managerDialog = _filterProviderOption.CreateFilterEditor();
            var result = managerDialog.ShowDialog();
            // ShowDialog returns a nullable bool, so only an explicit true keeps the edited
            // filter; false or null discards it.
            if (result.HasValue && result.Value)
                _filterProviderOption.DirtyValue = managerDialog.ViewModel.FilterProvider;
        }

        /// <summary>
        /// Gets or sets the <see cref="Action{T}"/> that receives the validation result when the OK button is clicked.
        /// </summary>
        public Action<bool> OkAction { get; set; }

        public override void TryCommit(Action<bool> onComplete)
        {
            // If the options were never set, this reports failure at once and sends no validation
            // request.
            if (_locationOption == null || _filterProviderOption == null)
            {
                onComplete.Raise(false);
                return;
            }

            var notifyPage = new Action<bool>(x => Dispatcher.BeginInvoke(new Action(() => ValidationComplete(x, onComplete))));

            Messenger.Default.Send(new ValidateSsrsLocationMessage(notifyPage), ViewModelInstanceId);
        }

        private void ValidationComplete(bool succeeded, Action<bool> onComplete)
        {
            if (succeeded)
            {
                // Value and DirtyValue both take the view model's current location, so they agree
                // after a commit.
                _locationOption.Value = _locationOption.DirtyValue = _viewModel.SsrsLocation;
                _filterProviderOption.Value = _filterProviderOption.DirtyValue;
            }

            // onComplete is called on both success and failure, so the caller always gets a
            // result.
            onComplete.Raise(succeeded);
        }


        public override void SetEditableParameters(IOptionGroup editableParameters)
        {
            // Only the first option of each type is used, and a null group leaves both fields null
            // so the check below throws.
            _locationOption = editableParameters != null ? editableParameters.OfType<ComposedOption<Location>>().FirstOrDefault() : null;
            _filterProviderOption = editableParameters != null ? editableParameters.OfType<FilterProviderOption>().FirstOrDefault() : null;

            if (_locationOption == null || _filterProviderOption == null)
                throw new InvalidOperationException(Properties.Strings.SelectSsrsLocationControl_Editable_parameters_set_from_option_group_without_expected_parameters_);

            // The view model with this control's id is seeded with the stored location.
            SelectSsrsLocationViewModel.InitializeFromLocation(_locationOption.Value, ViewModelInstanceId);
        }

        public Location SsrsLocation
        {
            get { return _viewModel.SsrsLocation; }
        }
    }
}
