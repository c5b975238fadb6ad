namespace GarbeNix.LegiTest.VsExtension.ViewModels
{
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;
    using GalaSoft.MvvmLight;
    using System.Runtime.InteropServices;
    using Contracts.Core;
    using Contracts.Generation;
    using Core.Composition;
    using UI.Dialog;
    using UI.Helper;
    using GarbeNix.LegiTest.Core.Wizards;
    using System;

    /// <summary>
    /// Class that represents a new test suite dialog view model.
    /// </summary>
    [ComVisible(false)]
    public class NewTestSuiteDialogViewModel : DialogViewModel
    {
        private const string SelectedFrameworkTypePropertyName = "SelectedFrameworkType";
        private TestFrameworkType _selectedFrameworkType;
        private const string SelectedWizardPropertyName = "SelectedWizard";
        private ITestSuiteWizardFactory _selectedWizard;

        /// <summary>
        /// Initializes a new instance of the <see cref="NewTestSuiteDialogViewModel"/> class.
        /// </summary>
        /// <param name="dispatcher">The dispatcher.</param>
        /// <param name="dialogProvider">The dialog provider.</param>
        /// <param name="defaultType">The default Test Framework Type.</param>
        public NewTestSuiteDialogViewModel(IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, TestFrameworkType defaultType)
            : base(dispatcher, dialogProvider)
        {
            // The "Read Historical Results" wizard is excluded by a case-insensitive name match.
            // The rest are sorted by name for display.
            this.AvailableWizards = ElementManager.TestSuiteWizards
                .Where(x => !String.Equals(x.Name, "Read Historical Results", StringComparison.OrdinalIgnoreCase))
                .OrderBy(x => x.Name)
                .ToList();
            // Every value of the enum is offered, in declaration order.
            this.AvailableTestFrameworkTypes = new ObservableCollection<TestFrameworkType>(Enum.GetValues(typeof(TestFrameworkType)).OfType<TestFrameworkType>());
            // The blank wizard is preselected when present. If none is available, the selection
            // starts as null and OK stays disabled.
            _selectedWizard = this.AvailableWizards.OfType<BlankTestSuiteWizardFactory>().FirstOrDefault();
            // The backing fields are set directly, so no change notifications are raised during
            // construction.
            _selectedFrameworkType = defaultType;
        }

        /// <summary>
        /// Gets or sets the available test framework types.
        /// </summary>
        /// <value>The available test framework types.</value>
        #pragma warning disable 1591
        public ObservableCollection<TestFrameworkType> AvailableTestFrameworkTypes { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets or sets the available wizards.
        /// </summary>
        /// <value>The available wizards.</value>
        #pragma warning disable 1591
        public IEnumerable<ITestSuiteWizardFactory> AvailableWizards { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets or sets the type of the selected framework.
        /// </summary>
        /// <value>The type of the selected framework.</value>
        #pragma warning disable 1591
        public TestFrameworkType SelectedFrameworkType
        #pragma warning restore 1591
        {
            get
            {
                return _selectedFrameworkType;
            }

            set
            {
                // Notification is raised only when the selected framework type actually changes.
                if (_selectedFrameworkType == value)
                {
                    return;
                }

                _selectedFrameworkType = value;
                this.RaisePropertyChanged(SelectedFrameworkTypePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the selected wizard.
        /// </summary>
        /// <value>The selected wizard.</value>
        #pragma warning disable 1591
        public ITestSuiteWizardFactory SelectedWizard
        #pragma warning restore 1591
        {
            get
            {
                return _selectedWizard;
            }

            set
            {
                // Notification is raised only when the selected wizard actually changes.
                if (_selectedWizard == value)
                {
                    return;
                }

                _selectedWizard = value;
                this.RaisePropertyChanged(SelectedWizardPropertyName);
            }
        }

        /// <summary>
        /// Okays the valid.
        /// </summary>
        /// <returns>A value indicating whether this instance is ok valid.</returns>
        protected override bool OkValid()
        {
            return this.SelectedWizard != null;
        }
    }
}
