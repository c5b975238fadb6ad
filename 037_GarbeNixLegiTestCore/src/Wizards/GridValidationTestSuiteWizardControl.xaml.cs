namespace GarbeNix.LegiTest.Core.Wizards
{
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using JetBrains.Annotations;

    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Core.Properties;

    using GarbeNix.UI.VisualStudioExtensibility.Helper;

    /// <summary>
    /// Represents a UI for a wizard that provides assistance with creating a grid validation test.
    /// </summary>
    [UsedImplicitly]
    public partial class GridValidationTestSuiteWizardControl
    {
        /// <summary>
        /// The view model instance, for typed access.
        /// </summary>
        private readonly GridValidationTestSuiteWizardControlViewModel _editorViewModel;

        /// <summary>
        /// Initializes a new instance of the <see cref="GridValidationTestSuiteWizardControl"/> class.
        /// </summary>
        /// <param name="targetSuite">
        /// The target suite.
        /// </param>
        /// <param name="targetGroup">
        /// The target group.
        /// </param>
        /// <param name="targetTest">
        /// The target test.
        /// </param>
        [UsedImplicitly]
        public GridValidationTestSuiteWizardControl(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest)
            : base(() => LoadPages())
        {
            InitializeComponent();

            // The view model is kept in a typed field as well as in ViewModel, so the focus
            // handler can read the provider and connection string without casting.
            _editorViewModel = new GridValidationTestSuiteWizardControlViewModel(
                DispatcherWrapper,
                VsDialogProviderFactory.CreateDialogProvider(
                    this,
                    Strings.GridValidationTestSuiteWizardControl_GridValidationTestSuiteWizardControl_Grid_Validation_Test_Wizard),
                targetSuite,
                targetGroup,
                targetTest);

            ViewModel = _editorViewModel;

            // The data context is set after construction so every XAML binding sees the finished
            // view model.
            DataContext = ViewModel;
        }

        /// <summary>
        /// Load the set of pages to be displayed in the wizard.
        /// </summary>
        /// <returns>
        /// Returns an enumerable of wizard pages.
        /// </returns>
        private static IEnumerable<IWizardPage<GridValidationTestSuiteWizardStep>> LoadPages()
        {
            // Pages are yielded in display order: the data set must be chosen before the columns
            // and aggregates that depend on it.
            yield return new WizardPage<GridValidationTestSuiteWizardStep>(
                Strings.GridValidationTestSuiteWizardControl_LoadPages_Data_Set,
                Strings.GridValidationTestSuiteWizardControl_LoadPages_Specify_the_connection_and_query_for_the_data_set_to_validate, 
                GridValidationTestSuiteWizardStep.QueryDetails);
            yield return new WizardPage<GridValidationTestSuiteWizardStep>(
                Strings.GridValidationTestSuiteWizardControl_LoadPages_Configuration,
                Strings.GridValidationTestSuiteWizardControl_LoadPages_Specify_the_columns_and_aggregates_to_validate, 
                GridValidationTestSuiteWizardStep.Configuration);
        }

        /// <summary>
        /// Handles the Control.GotFocus event for the sql editor control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The event data.</param>
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Xaml event handler.")]
        private void Editor_OnGotFocus(object sender, RoutedEventArgs e)
        {
            // if the sql editor is being used, only update the schema when the editor gets focus. if we try to
            // update it on every change to the connection string then we fire off hundreds to load the AST
            // on every keypress change.
            if (string.Equals(
                _editorViewModel.EffectiveProvider, 
                "System.Data.SqlClient", 
                System.StringComparison.OrdinalIgnoreCase))
            {
                // The schema is loaded only for the SqlClient provider, because the editor's
                // schema broker is given a SQL Server connection string.
                var connectionString = _editorViewModel.EffectiveConnectionString;
                // An empty connection string skips the load, so focusing the editor before a
                // connection is entered does nothing.
                if (!string.IsNullOrEmpty(connectionString))
                {
                    // The second argument is passed as false on every focus; each focus triggers a
                    // load for the current connection string, so a changed string is picked up on
                    // the next focus.
                    sqlEditor.Broker.LoadSchema(connectionString, false);
                }
            }
        }
    }
}
