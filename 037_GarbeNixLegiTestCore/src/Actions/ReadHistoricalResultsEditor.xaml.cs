/*
 * A WPF editor and its view model let a user configure a ReadHistoricalResultsAction: the assert
 * value whose history is read, how runs are retrieved, and what default to fall back on. The
 * editor builds the view model, makes it the DataContext, and passes the view model's
 * CommitRequired event to the host through RaiseCommitRequired. Each view-model setter updates its
 * field and raises PropertyChanged. It then writes to the action and raises CommitRequired only if
 * the action holds a different value. Three commands open dialogs: a tree of local assertions, a
 * list of asserts pushed to the server, and a picker of compatible test resources for the default
 * value. Dates are held as DateTime here but stored on the action as invariant-culture UTC
 * strings.
 */
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Enums;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Refactoring;
using GarbeNix.LegiTest.Core.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.HostIntegration.Models;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Windows;
using GarbeNix.UI.VisualStudioExtensibility.Helper;
using GarbeNix.Common.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    /// <summary>
    /// Interaction logic for ReadHistoricalResultsEditor.xaml
    /// </summary>
    public partial class ReadHistoricalResultsEditor : ElementEditor
    {
        /// <summary>
        /// A new Guid is the messenger token, so each editor instance gets its own; the view model
        /// also gets this control's Dispatcher and a dialog provider titled for this editor.
        /// </summary>
        public ReadHistoricalResultsEditor(ReadHistoricalResultsAction action)
        {
            InitializeComponent();

            // Assigning DataContext and ViewModel in one expression keeps the bindings and the
            // code on the same instance.
            DataContext = ViewModel = new ReadHistoricalResultsEditorViewModel(
                Guid.NewGuid(),
                new DispatcherWrapper(Dispatcher),
                VsDialogProviderFactory.CreateDialogProvider(this, Strings.ReadHistoricalResultsEditor_ReadHistoricalResultsEditor_Read_Historical_Results),
                action
            );

            // The view model writes edits into the action itself, so the host only needs this
            // relayed signal to know the action changed.
            ViewModel.CommitRequired += ViewModelOnCommitRequired;
        }

        private void ViewModelOnCommitRequired(object sender, EventArgs eventArgs)
        {
            RaiseCommitRequired();
        }

        public ReadHistoricalResultsEditorViewModel ViewModel { get; }

        /// <summary>
        /// Empty override: this editor takes nothing from the option group.
        /// </summary>
        protected override void SetEditableParameters(GarbeNix.Common.Options.IOptionGroup editableParameters)
        {
        }

        /// <summary>
        /// Reports Valid at once with no checks, since the view-model setters have already written
        /// every edit into the action.
        /// </summary>
        protected override void Commit(Action<GarbeNix.Common.Wrappers.IValidationResult> onComplete)
        {
            onComplete(GarbeNix.Common.Wrappers.ValidationResult.Valid);
        }
    }

    /// <summary>
    /// Each action setting is copied into a field at construction and pushed back to the action
    /// when its property changes.
    /// </summary>
    public class ReadHistoricalResultsEditorViewModel : MessengerViewModel
    {
        public ReadHistoricalResultsEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ReadHistoricalResultsAction action)
            : base(token, dispatcher, dialogProvider)
        {
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            _action = action;

            // Blank or whitespace names show as "Unknown Assertion"; that placeholder lives only
            // in the field and is not written to the action.
            _sourceElementName = string.IsNullOrWhiteSpace(_action.AssertionName) ? "Unknown Assertion" : _action.AssertionName;
            // A missing key gets a default built from the action name, with spaces turned into
            // underscores, plus "_TargetResourceKey". For example, "Read History" becomes
            // "Read_History_TargetResourceKey". The action's own key stays null until the setter
            // runs.
            _targetResourceKey = action.TargetResourceKey ?? $"{action.Name.Replace(' ', '_')}_{TargetResourceKeyPropertyName}";

            // The stored mode is matched against the wrappers from RetrievalModes by Item
            // equality, and an unmatched mode falls back to the last-run wrapper; the setter later
            // compares wrappers by reference.
            _retrievalMode = RetrievalModes.FirstOrDefault(x => x.Item.Equals(_action.RetrievalMode)) ?? ReadHistoricalResultsHelper.LastRunMode;
            // Zero or negative stored counts show as 1, but the action itself is not changed here.
            _numberOfRuns = _action.NumberOfRuns > 0 ? _action.NumberOfRuns : 1;

            DateTime startDate;

            // With AssumeUniversal, a string without a zone is read as UTC and returned as local
            // time, which the StartDate setter turns back with ToUniversalTime. If parsing fails,
            // including on null, the field keeps default(DateTime).
            if (DateTime.TryParse(_action.StartDate, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.AssumeUniversal, out startDate))
            {
                _startDate = startDate;
            }

            DateTime endDate;

            if (DateTime.TryParse(_action.EndDate, DateTimeFormatInfo.InvariantInfo, DateTimeStyles.AssumeUniversal, out endDate))
            {
                _endDate = endDate;
            }

            _selectedDefaultValueSource = _action.DefaultValueSource;
            _defaultResultValue = _action.DefaultResultValue;
            // A null key becomes the empty string here, so later setting it to empty counts as a
            // change, because the setter compares against the action's null.
            _defaultResultSourceKey = action.DefaultValueResourceKey ?? string.Empty;

            // None of the commands has a CanExecute predicate, so they are always enabled.
            SelectSourceElementCommand = new GalaSoft.MvvmLight.Command.RelayCommand(SelectSourceElement);
            SelectServerSourceElementCommand = new GalaSoft.MvvmLight.Command.RelayCommand(SelectServerSource);
            SelectDefaultResultSourceCommand = new GalaSoft.MvvmLight.Command.RelayCommand(SelectDefaultResultSource);
        }

        /// <summary>
        /// Needs an owning suite, and throws if there is none; needs an effective server URL, and
        /// shows an error and stops if that is blank.
        /// </summary>
        private void SelectSourceElement()
        {
            var suite = _action.EffectiveOwningSuite();


            if (suite == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "Unable to locate effective owning suite for action '{0}'", _action.Name));
            }

            if (string.IsNullOrWhiteSpace(suite.EffectiveServerUrl))
            {
                DialogProvider.ShowError("Publish to server not enabled.","In order to use an element from the current suite as a source, you must enable publishing of test results to LegiTest Server.");
                return;
            }


            // The predicate returns true for any node without children. Assertion nodes first get
            // one leaf per emitted assert value, so an assertion counts as childless only when it
            // emits none.
            var treeItem = new TreeItem(_action.EffectiveOwningSuite(), true, false);
            treeItem.Prune(x =>
            {
                var assertion = x.Item as ITestAssertion;
                if (assertion == null)
                {
                    return !x.Children.Any();
                }

                assertion.EmittedAssertValues
                    .Select(value => new TreeItem(value.DescriptiveName, value, Enumerable.Empty<TreeItem>(), System.Windows.Media.Geometry.Empty))
                    .Each(x.Children.Add);

                return !x.Children.Any();
            });

            var title = Strings.ReadHistoricalResultsEditorViewModel_SelectSourceElement_Choose_source_assert_value;
            var description = Strings.ReadHistoricalResultsEditorViewModel_SelectSourceElement_Choose_the_assertion_value_for_which_to_load_historic_values;

            var dialog = new TreeItemSelectorDialog(new[] { treeItem }, title, description, false, false)
            {
                // Only items wrapping an ITestAssertValue can be chosen; the ?. makes a null
                // selection fail instead of throw.
                ItemSelectionValidator = x => x?.Item as ITestAssertValue != null
            };
            var dialogResult = WindowHelper.ShowVsDialog(dialog);

            // A cancelled dialog, or one closed with a null result, leaves the action untouched.
            if (!dialogResult.HasValue || !dialogResult.Value)
            {
                return;
            }
            var assertValue = dialog.SelectedItem.Item as ITestAssertValue;

            if (assertValue == null)
            {
                return;
            }



            // The value type name is later passed to Type.GetType in SelectDefaultResultSource to
            // find compatible default resources.
            _action.AssertUniqueId = assertValue.AssociatedAssertion.UniqueId;
            _action.AssertValueTypeName = assertValue.TypeName;
            // The display text is "assertion name (value name)", for example "Row Check (Actual)";
            // assigning it through SourceElementName also raises PropertyChanged.
            _action.AssertionName = SourceElementName = string.Format(CultureInfo.CurrentCulture, "{0} ({1})", assertValue.AssociatedAssertion.Name, assertValue.DescriptiveName);

            // One CommitRequired is raised after all three action fields are set.
            CommitRequired.Raise(this);
        }

        /// <summary>
        /// Unlike SelectSourceElement, a missing suite returns silently here. The current
        /// AssertUniqueId goes to the dialog along with the suite.
        /// </summary>
        private void SelectServerSource()
        {
            var suite = _action.EffectiveOwningSuite();

            if (suite == null)
            {
                return;
            }

            var title = Strings.ReadHistoricalResultsEditorViewModel_SelectSourceElement_Choose_source_assert_value;
            var description = Strings.ReadHistoricalResultsEditorViewModel_SelectSourceElement_Choose_the_assertion_value_for_which_to_load_historic_values;

            var dialog = new PushedAssertSelectorDialog(title, description, suite, _action.AssertUniqueId)
            {
                ItemSelectionValidator = x => x?.Item as TestAssertModel != null
            };
            var dialogResult = WindowHelper.ShowVsDialog(dialog);

            if (!dialogResult.HasValue || !dialogResult.Value)
            {
                return;
            }



            // The chosen assert's parent must be a TestObjectModel, and the id and name stored are
            // the test object's, not the assert's. So, unlike the local path, AssertionName has no
            // value suffix.
            var testObject = dialog.SelectedItem.Parent?.Item as TestObjectModel;
            if (testObject == null)
            {
                return;
            }

            var assertValue = dialog.SelectedItem.Item as TestAssertModel;
            if (assertValue == null)
            {
                return;
            }


            _action.AssertUniqueId = testObject.TestObjectUniqueId;
            _action.AssertValueTypeName = assertValue.ExpectedObjectType;
            _action.AssertionName = SourceElementName = testObject.TestObjectName;


            CommitRequired.Raise(this);


        }



        private readonly ReadHistoricalResultsAction _action;
        /// <summary>
        /// These names are passed to RaisePropertyChanged by some setters; the others use the
        /// parameterless overload.
        /// </summary>
        private const string TargetResourceKeyPropertyName = "TargetResourceKey";
        private const string RetrievalModePropertyName = "RetrievalMode";
        private const string NumberOfRunsPropertyName = "NumberOfRuns";
        private const string StartDatePropertyName = "StartDate";
        private const string EndDatePropertyName = "EndDate";
        private const string DefaultResultSourceKeyPropertyName = "DefaultResultSourceKey";

        /// <summary>
        /// The fields let each setter compare first with its own previous value and then,
        /// separately, with the action's value.
        /// </summary>
        private string _sourceElementName;
        private string _targetResourceKey;
        private EnumItemWrapper _retrievalMode;
        private int _numberOfRuns;
        private DateTime _startDate;
        private DateTime _endDate;
        private ComparableValueSource _selectedDefaultValueSource;
        private string _defaultResultValue;
        private string _defaultResultSourceKey;

        public GalaSoft.MvvmLight.Command.RelayCommand SelectSourceElementCommand { get; private set; }
        public GalaSoft.MvvmLight.Command.RelayCommand SelectServerSourceElementCommand { get; private set; }
        public GalaSoft.MvvmLight.Command.RelayCommand SelectDefaultResultSourceCommand { get; private set; }

        public event EventHandler<EventArgs> CommitRequired;

        /// <summary>
        /// Static and yielded in a fixed order: last run, previous run, runs between.
        /// </summary>
        public static IEnumerable<EnumItemWrapper> RetrievalModes
        {
            get
            {
                yield return ReadHistoricalResultsHelper.LastRunMode;
                yield return ReadHistoricalResultsHelper.PreviousRunMode;
                yield return ReadHistoricalResultsHelper.RunBetweenMode;
            }
        }

        /// <summary>
        /// This only notifies the UI; the selection methods write AssertionName to the action
        /// themselves.
        /// </summary>
        public string SourceElementName
        {
            get { return _sourceElementName; }
            set
            {
                if (_sourceElementName == value)
                {
                    return;
                }

                _sourceElementName = value;
                RaisePropertyChanged();
            }
        }

        /// <summary>
        /// Every write-through setter follows one pattern: ignore an equal value, update the field
        /// and notify, then commit only if the action differs. A value that already matches the
        /// action therefore updates the UI without asking for a commit.
        /// </summary>
        public string TargetResourceKey
        {
            get { return _targetResourceKey; }
            set
            {
                if (_targetResourceKey == value)
                {
                    return;
                }

                _targetResourceKey = value;
                RaisePropertyChanged(TargetResourceKeyPropertyName);

                if (_targetResourceKey == _action.TargetResourceKey)
                {
                    return;
                }

                _action.TargetResourceKey = _targetResourceKey;
                CommitRequired.Raise(this);
            }
        }

        public EnumItemWrapper RetrievalMode
        {
            get { return _retrievalMode; }
            set
            {
                // Compared by reference, so an equal but separate wrapper instance still counts as
                // a change.
                if (ReferenceEquals(_retrievalMode, value))
                {
                    return;
                }

                _retrievalMode = value;
                RaisePropertyChanged(RetrievalModePropertyName);

                if (_retrievalMode.Item.Equals(_action.RetrievalMode))
                {
                    return;
                }

                // Item is cast to HistoricalResultsMode when it is stored on the action.
                _action.RetrievalMode = (HistoricalResultsMode)_retrievalMode.Item;
                CommitRequired.Raise(this);
            }
        }

        public int NumberOfRuns
        {
            get { return _numberOfRuns; }
            set
            {
                if (value == _numberOfRuns)
                {
                    return;
                }

                // Values are stored as given; the clamp to 1 happens only when the constructor
                // reads the action.
                _numberOfRuns = value;
                RaisePropertyChanged(NumberOfRunsPropertyName);

                if (_numberOfRuns == _action.NumberOfRuns)
                {
                    return;
                }

                _action.NumberOfRuns = _numberOfRuns;
                CommitRequired.Raise(this);
            }
        }

        public DateTime StartDate
        {
            get { return _startDate; }
            set
            {
                if (_startDate == value)
                {
                    return;
                }

                _startDate = value;
                RaisePropertyChanged(StartDatePropertyName);

                // The date is converted to UTC before formatting, so a local 14:00 at UTC+2 is
                // stored as 12:00 in the invariant general pattern. ToUniversalTime treats an
                // Unspecified kind as local.
                string startDateString = _startDate.ToUniversalTime().ToString(CultureInfo.InvariantCulture);
                if (startDateString == _action.StartDate)
                {
                    return;
                }

                _action.StartDate = startDateString;
                CommitRequired.Raise(this);
            }
        }

        public DateTime EndDate
        {
            get { return _endDate; }
            set
            {
                if (_endDate == value)
                {
                    return;
                }

                _endDate = value;
                RaisePropertyChanged(EndDatePropertyName);

                // Same conversion as StartDate, so both bounds are stored in UTC.
                string endDateString = _endDate.ToUniversalTime().ToString(CultureInfo.InvariantCulture);
                if (endDateString == _action.EndDate)
                {
                    return;
                }

                _action.EndDate = endDateString;
                CommitRequired.Raise(this);
            }
        }

        public ComparableValueSource SelectedDefaultValueSource
        {
            get
            {
                return _selectedDefaultValueSource;
            }

            set
            {
                // Compared with ==, so only a different source value goes on to notify and write
                // through.
                if (_selectedDefaultValueSource == value)
                {
                    return;
                }

                _selectedDefaultValueSource = value;
                RaisePropertyChanged();

                if (_action.DefaultValueSource == _selectedDefaultValueSource)
                {
                    return;
                }

                _action.DefaultValueSource = _selectedDefaultValueSource;
                CommitRequired.Raise(this);
            }
        }

        public string DefaultResultValue
        {
            get
            {
                return _defaultResultValue;
            }

            set
            {
                // String == is ordinal, so a change that only alters case still notifies and
                // commits.
                if (_defaultResultValue == value)
                {
                    return;
                }

                _defaultResultValue = value;
                RaisePropertyChanged();

                if (_action.DefaultResultValue == _defaultResultValue)
                {
                    return;
                }

                _action.DefaultResultValue = _defaultResultValue;
                CommitRequired.Raise(this);
            }
        }

        public string DefaultResultSourceKey
        {
            get
            {
                return _defaultResultSourceKey;
            }
            // Set both by binding and by SelectDefaultResultSource, and either way it goes through
            // the same commit check.
            set
            {
                if (_defaultResultSourceKey == value)
                {
                    return;
                }

                _defaultResultSourceKey = value;
                RaisePropertyChanged(DefaultResultSourceKeyPropertyName);

                if (_action.DefaultValueResourceKey == _defaultResultSourceKey)
                {
                    return;
                }

                _action.DefaultValueResourceKey = _defaultResultSourceKey;
                CommitRequired.Raise(this);
            }
        }

        /// <summary>
        /// Lists the suite's resources that fit the assert value type and preselects the one whose
        /// key matches the current key. With no suite, or a type name that does not resolve, the
        /// picker opens empty.
        /// </summary>
        private void SelectDefaultResultSource()
        {
            var suite = _action.EffectiveOwningSuite();

            var items = new List<PickableItem>();
            PickableItem selectedItem = null;

            if (suite != null)
            {
                // Passing false makes Type.GetType return null instead of throwing for an
                // unresolvable name, which leaves the list empty.
                var type = _action.AssertValueTypeName == null ? null : Type.GetType(_action.AssertValueTypeName, false);
                if (type != null)
                {
                    var compatibleTestResources = suite.GetCompatibleTestResources(new List<Type> { type })
                        .Where(x => x.EmittingElement.UniqueId != _action.UniqueId)
                        .ToList();

                    items.AddRange(compatibleTestResources
                        .Select(x => new PickableItem(x.ToString(), x.GetDescriptivePath(), x)));

                    var existingItem = compatibleTestResources.FirstOrDefault(x => x.ResourceKey == DefaultResultSourceKey);

                    // The preselection is found by matching ToString text, not by reference, so
                    // when two resources share a text the first one is chosen.
                    selectedItem = existingItem == null ? null : items.FirstOrDefault(x => x.ItemText == existingItem.ToString());
                }
            }

            var dialog = new ItemPickerDialog(Guid.NewGuid(), items, selectedItem, Strings.ReadHistoricalResultsEditorViewModel_SelectDefaultResultSource_Select_a_test_resource);
            
            var dialogResult = WindowHelper.ShowVsDialog(dialog);
            if (!dialogResult.HasValue || !dialogResult.Value)
            {
                return;
            }

            // A pick that is not an ITestResource changes nothing. Otherwise the key goes through
            // the setter, which handles the notify and commit.
            var testResource = dialog.ViewModel.SelectedItem.Item as ITestResource;
            if (testResource == null)
            {
                return;
            }

            DefaultResultSourceKey = testResource.ResourceKey;
        }
    }
}
