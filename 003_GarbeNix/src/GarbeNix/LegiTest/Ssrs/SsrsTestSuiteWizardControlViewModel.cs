using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Linq.Expressions;
using System.Xml;
using System.Xml.XPath;
using GalaSoft.MvvmLight;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.Common.Providers.Ssrs.Models;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Ssrs
{
    /// <summary>
    /// Wizard wrapper around an ExecuteReportEditorViewModel: it forwards the connection, catalog
    /// and parameter properties, and adds forward validators that decide when each step may
    /// advance. The report-value settings belong to this class alone.
    /// </summary>
    public class SsrsTestSuiteWizardControlViewModel : WizardEditorViewModel<SsrsTestSuiteWizardStep>
    {
        private readonly ExecuteReportEditorViewModel _targetViewModel;
        private const string ValidateReportValuePropertyName = "ValidateReportValue";
        private const string ReportValuePathPropertyName = "ReportValuePath";
        private string _reportValuePath;
        private const string ReportValueExpectedPropertyName = "ReportValueExpected";
        private string _reportValueExpected;
        /// <summary>
        /// Defaults to true, so a new wizard requires an XPath path unless the user turns this test
        /// off.
        /// </summary>
        private bool _validateReportValue = true;

        /// <summary>
        /// Initializes a new instance of the <see cref="SsrsTestSuiteWizardControlViewModel"/> class.
        /// </summary>
        /// <param name="dispatcher">
        /// The dispatcher.
        /// </param>
        /// <param name="dialogProvider">
        /// The dialog provider.
        /// </param>
        /// <param name="targetSuite">
        /// The target test suite.
        /// </param>
        /// <param name="targetGroup">
        /// The target test group
        /// </param>
        /// <param name="targetTest">
        /// The target test.
        /// </param>
        public SsrsTestSuiteWizardControlViewModel(IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest)
            : base(dispatcher, dialogProvider, targetSuite, targetGroup, targetTest)
        {
            //Create the action used by the wizard.
            Action = new ExecuteReportAction();

            //Create a new ExecuteReportEditorViewModel.
            _targetViewModel = new ExecuteReportEditorViewModel(Guid.Empty, dispatcher, dialogProvider, Action);
            // Every property change of the wrapped view model is re-raised under the same name, so
            // the wrapper properties below stay in sync with bindings without their own change
            // notifications.
            _targetViewModel.PropertyChanged += HandlePropertyChanged;
            // Parameters are loaded explicitly once a report is confirmed in OnReportChosen,
            // rather than on every selection change.
            _targetViewModel.SuppressAutomaticParameterLoading = true;

            //Register validators for our steps.
            RegisterForwardValidator(SsrsTestSuiteWizardStep.ConnectToServer, OnConnectToServer);
            RegisterForwardValidator(SsrsTestSuiteWizardStep.ChooseReport, OnReportChosen);
            RegisterForwardValidator(SsrsTestSuiteWizardStep.EnterParameters, OnParametersEntered);
            RegisterForwardValidator(SsrsTestSuiteWizardStep.SelectTests, OnTestsSelected);
        }

        /// <summary>
        /// Gets the action used by the wizard.
        /// </summary>
        public ExecuteReportAction Action { get; private set; }

        /// <summary>
        /// Called when tests are selected in the wizard.
        /// </summary>
        /// <param name="onComplete">The action to perform on completion.</param>
        private void OnTestsSelected(Action onComplete)
        {

            //Check the report value if neccesary
            if (ValidateReportValue)
            {
                // Whitespace-only paths are rejected before compiling so the user gets the "no
                // path" message rather than the "invalid path" one.
                if (string.IsNullOrWhiteSpace(ReportValuePath))
                {
                    DialogProvider.ShowError( StringResources.SsrsTestSuiteWizardControlViewModel_OnTestsSelected_No_path_specified, StringResources.SsrsTestSuiteWizardControlViewModel_OnTestsSelected_In_order_to_validate_a_report_value__you_must_enter_a_valid_XPath_expression_that_extracts_the_value_to_test_from_the_report_XML);
                    return;
                }

                // An empty document is enough here: the navigator exists only to compile the
                // expression and check its syntax, not to evaluate it against report output.
                var navigator = new XmlDocument().CreateNavigator();
                try
                {
                    // Compile throws XPathException on malformed syntax; the result is discarded
                    // because only validity matters at this step.
                    navigator.Compile(ReportValuePath);
                }
                catch (XPathException)
                {
                    DialogProvider.ShowError( StringResources.SsrsTestSuiteWizardControlViewModel_OnTestsSelected_The_specified_path_is_not_valid, StringResources.SsrsTestSuiteWizardControlViewModel_OnTestsSelected_In_order_to_validate_a_report_value__you_must_enter_a_valid_XPath_expression_that_extracts_the_value_to_test_from_the_report_XML);
                    return;
                }
            }

            //Check that at least one test has been selected.
            if (!ValidateReportValue && !ValidateExecutionTime)
            {
                DialogProvider.ShowError(StringResources.SsrsTestSuiteWizardControlViewModel_OnTestsSelected_No_test_specified, StringResources.SsrsTestSuiteWizardControlViewModel_OnTestsSelected_You_need_to_specify_at_least_one_test_to_perform);
                return;
            }

            //Raise the complete.
            onComplete.Raise();
        }

        /// <summary>
        /// Called when parameters are entered in the wizard.
        /// </summary>
        /// <param name="onComplete">The action to perform on completion.</param>
        private void OnParametersEntered(Action onComplete)
        {
            // Pushes the entered parameter values into the action before the wizard moves to test
            // selection; this step has no validation and always completes.
            _targetViewModel.UpdateParameters();

            onComplete.Raise();
        }

        /// <summary>
        /// Called when the report is chosen.
        /// </summary>
        /// <param name="onComplete">The action to perform on complete.</param>
        private void OnReportChosen(Action onComplete)
        {
            // Read once so both checks below test the same selection.
            var selectedItem = _targetViewModel.SelectedItem;

            //Check that something is selected.
            if (selectedItem == null)
            {
                DialogProvider.ShowError( StringResources.SsrsTestSuiteWizardControlViewModel_OnReportChosen_No_item_selected, StringResources.SsrsTestSuiteWizardControlViewModel_OnReportChosen_Please_select_a_report_to_execute);
                return;
            }

            //Check that the selection is a report.
            if (selectedItem.ItemType != SsrsItemType.Report)
            {
                DialogProvider.ShowError( StringResources.SsrsTestSuiteWizardControlViewModel_OnReportChosen_Item_selected_is_not_a_report, StringResources.SsrsTestSuiteWizardControlViewModel_OnReportChosen_Please_select_a_report_to_execute);
                return;
            }

            //Wait for parameters to be loaded.
            _targetViewModel.OnParameterLoadingComplete = () =>
            {
                if (_targetViewModel.ParametersLoaded)
                {
                    onComplete.Raise();
                }
            };

            // Parameter loading is triggered here by hand because
            // SuppressAutomaticParameterLoading is set on the wrapped view model.
            _targetViewModel.PopulateReportParameters();
        }

        /// <summary>
        /// Called when the user wants to connect to the server.
        /// </summary>
        /// <param name="onComplete">The action to perform on completion.</param>
        private void OnConnectToServer(Action onComplete)
        {
            //Basic validation
            if (string.IsNullOrWhiteSpace(_targetViewModel.ReportServerAddress))
            {
                DialogProvider.ShowError( StringResources.SsrsTestSuiteWizardControlViewModel_OnConnectToServer_No_server_address_entered, StringResources.SsrsTestSuiteWizardControlViewModel_OnConnectToServer_Please_enter_the_address_for_a_report_server);
                return;
            }

            //Connect and set up.
            _targetViewModel.OnConnectComplete = () =>
            {
                if (_targetViewModel.RootItems.Any())
                {
                    onComplete.Raise();
                }
            };

            // The callback must be set before executing the command, since the command may finish
            // and invoke OnConnectComplete.
            _targetViewModel.ConnectCommand.Execute(null);
        }

        /// <summary>
        /// Handles the PropertyChanged event of the _targetViewModel control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="PropertyChangedEventArgs" /> instance containing the event data.</param>
        private void HandlePropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // IsBusy is copied because this class keeps its own IsBusy value; the wrapper
            // properties only forward, so they need no copying.
            if (e.PropertyName == PropertyHelper.GetPropertyName(() => IsBusy))
            {
                IsBusy = _targetViewModel.IsBusy;
            }
            // Raised for every property name, including IsBusy, which may notify twice if the
            // IsBusy setter also raises.
            RaisePropertyChanged(e.PropertyName);
        }

        #region Wrapper properties

        /// <summary>
        /// Gets/sets the report server address.
        /// </summary>
        public string ReportServerAddress
        {
            get
            {
                return _targetViewModel.ReportServerAddress;
            }
            set
            {
                _targetViewModel.ReportServerAddress = value;
            }
        }

        /// <summary>
        /// Gets/sets the initial folder.
        /// </summary>
        public string InitialFolder
        {
            get
            {
                return _targetViewModel.InitialFolder;
            }
            set
            {
                _targetViewModel.InitialFolder = value;
            }
        }

        /// <summary>
        /// Gets/sets a value indicating whether or not to use Negotiate authentication.
        /// </summary>
        public bool UseNegotiate
        {
            get
            {
                return _targetViewModel.UseNegotiate;
            }
            set
            {
                _targetViewModel.UseNegotiate = value;
            }
        }

        /// <summary>
        /// Gets/sets a value indicating whether or not the report is on SharePoint.
        /// </summary>
        public bool IsSharePoint
        {
            get
            {
                return _targetViewModel.IsSharePoint;
            }
            set
            {
                _targetViewModel.IsSharePoint = value;
            }
        }

        /// <summary>
        /// Gets the parameters.
        /// </summary>
        public ObservableCollection<SsrsReportParameterModel> Parameters
        {
            get
            {
                return _targetViewModel.Parameters;
            }
        }

        /// <summary>
        /// Gets/sets the selected item.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Required for binding.")]
        public SsrsCatalogItem SelectedItem
        {
            get
            {
                return _targetViewModel.SelectedItem;
            }
            set
            {
                _targetViewModel.SelectedItem = value;
            }
        }

        /// <summary>
        /// Gets the root items.
        /// </summary>
        public ObservableCollection<SsrsCatalogItem> RootItems
        {
            get
            {
                return _targetViewModel.RootItems;
            }
        }

        /// <summary>
        /// Gets the value that indicates whether or not parameters are present or
        /// not.
        /// </summary>
        public bool HasParameters
        {
            get
            {
                return _targetViewModel.HasParameters;
            }
        }

        /// <summary>
        /// Gets the selected item's path.
        /// </summary>
        public string SelectedItemText
        {
            get
            {
                return _targetViewModel.SelectedItemText;
            }
        }

        #endregion

        /// <summary>
        /// Gets or sets a value indicating whether or not to validate a report
        /// value as a pass or fail condition. The specific value can be set
        /// using the <see cref="ReportValueExpected"/> property.
        /// </summary>
        public bool ValidateReportValue
        {
            get
            {
                return _validateReportValue;
            }
            set
            {
                // Setters skip unchanged values to avoid redundant change notifications to
                // bindings.
                if (_validateReportValue == value)
                {
                    return;
                }

                _validateReportValue = value;
                RaisePropertyChanged(ValidateReportValuePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the path in the report used to locate the element containing
        /// the value to test.
        /// </summary>
        public string ReportValuePath
        {
            get
            {
                return _reportValuePath;
            }
            set
            {
                if (_reportValuePath == value)
                {
                    return;
                }

                _reportValuePath = value;
                RaisePropertyChanged(ReportValuePathPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the expected report value to use as a positive test result.
        /// </summary>
        public string ReportValueExpected
        {
            get
            {
                return _reportValueExpected;
            }
            set
            {
                if (_reportValueExpected == value)
                {
                    return;
                }

                _reportValueExpected = value;
                RaisePropertyChanged(ReportValueExpectedPropertyName);
            }
        }
    }
}
