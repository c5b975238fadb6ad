/*
 * View model for a dialog that binds properties of test elements to named suite parameters.
 * Construction builds a tree rooted at the suite or at one test object, adds a leaf for each
 * parameterizable property, and prunes branches left without leaves. Each leaf holds a fresh
 * mapping copy, collected in EffectiveMappings. Selecting a mapping leaf syncs SelectedParameter
 * to its bound parameter, and changing SelectedParameter while a mapping is selected rewrites or
 * clears that binding. An add mode collects the name, type and value of a new suite parameter,
 * validated on every edit; OK and Cancel only set DialogResult.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Media;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.Refactoring
{
    public class ParameterizationDialogViewModel : MessengerViewModel
    {
        /// <summary>
        /// Shared setup for both public constructors. It wires every command and creates
        /// EffectiveMappings, which the public constructor bodies then fill through
        /// PrepareParameterMappingTree.
        /// </summary>
        private ParameterizationDialogViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ITestSuite testSuite)
            : base(token, dispatcher, dialogProvider)
        {
            if (testSuite == null)
            {
                throw new ArgumentNullException("testSuite");
            }
            TestSuite = testSuite;
            OkCommand = new RelayCommand(OK, OkValid);
            CancelCommand = new RelayCommand(Cancel);
            AddParameterCommand = new RelayCommand(() => InAddMode = true);
            AddParameterOkCommand = new RelayCommand(AddParameter, AddParameterIsValid);
            AddParameterCancelCommand = new RelayCommand(() => InAddMode = false);
            // Unbinding clears SelectedParameter, whose setter clears the selected mapping's name
            // and removes that mapping; the command is enabled only while a parameter is selected.
            RemoveParameterBindingCommand = new RelayCommand(() => SelectedParameter = null, () => SelectedParameter != null);
            EffectiveMappings = new List<ITestSuiteParameterMapping>();
        }

        public ParameterizationDialogViewModel(IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ITestSuite testSuite)
            : this(Guid.NewGuid(), dispatcher, dialogProvider, testSuite)
        {
            RootItems = new List<TreeItem> { PrepareParameterMappingTree(new TreeItem(testSuite, true, true), testSuite, EffectiveMappings) };
        }

        public ParameterizationDialogViewModel(IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ITestSuite testSuite, ITestObject testObject)
            : this(Guid.NewGuid(), dispatcher, dialogProvider, testSuite)
        {
            // Only testObject's subtree is offered, but existing bindings are still looked up in
            // testSuite.
            RootItems = new List<TreeItem> { PrepareParameterMappingTree(new TreeItem(testObject), testSuite, EffectiveMappings) };
        }

        public RelayCommand OkCommand { get; }
        public RelayCommand CancelCommand { get; private set; }
        public RelayCommand AddParameterCommand { get; private set; }
        public RelayCommand RemoveParameterBindingCommand { get; private set; }
        public RelayCommand AddParameterOkCommand { get; }
        public RelayCommand AddParameterCancelCommand { get; private set; }

        public ITestSuite TestSuite { get; }
        public IList<TreeItem> RootItems { get; private set; }

        /// <summary>
        /// One mapping copy per parameterizable property in the tree, including unbound ones with a
        /// null ParameterName.
        /// </summary>
        public IList<ITestSuiteParameterMapping> EffectiveMappings { get; }

        private const string SelectedItemPropertyName = "SelectedItem";
        private TreeItem _selectedItem;
        public TreeItem SelectedItem
        {
            get { return _selectedItem; }
            set
            {
                if (_selectedItem == value) { return; }
                // Remembered before the swap so that leaving a mapping can reset SelectedParameter
                // even when the new item has no parameter.
                var selectedParameter = _selectedItem != null && _selectedItem.Item is TestSuiteParameterMapping;
                // Cleared first so that the SelectedParameter assignment below sees no selected
                // mapping and only changes the displayed parameter, leaving both mappings'
                // ParameterName untouched.
                _selectedItem = null;
                // if the new item is a mapping, attempt to find the correct parameter for it
                var mapping = value == null ? null : value.Item as TestSuiteParameterMapping;
                // Case-insensitive match; a mapping with no name, or with a name not among the
                // suite parameters, gives null.
                var parameter = mapping == null ? null : TestSuite.Parameters.Parameters.FirstOrDefault(x => string.Equals(x.Name, mapping.ParameterName, StringComparison.OrdinalIgnoreCase));
                // Example: moving from a mapping leaf to a plain node gives a null parameter but a
                // true flag, so SelectedParameter becomes null; moving between two plain nodes
                // leaves the last parameter selected.
                if (parameter != null | selectedParameter)
                {
                    SelectedParameter = parameter;
                }
                _selectedItem = value;
                OkCommand.RaiseCanExecuteChanged();
                RaisePropertyChanged(SelectedItemPropertyName);
            }
        }

        private const string SelectedParameterPropertyName = "SelectedParameter";
        private ITestSuiteParameter _selectedParameter;
        public ITestSuiteParameter SelectedParameter
        {
            get { return _selectedParameter; }
            set
            {
                if (_selectedParameter == value) { return; }
                // if the currently selected thing is a mapping, make the change
                var mapping = (SelectedItem != null ? SelectedItem.Item : null) as TestSuiteParameterMapping;
                if (mapping != null && value != null)
                {
                    mapping.ParameterName = value.Name;
                }
                else if (mapping != null)
                {
                    mapping.ParameterName = null;
                    // toDelete is the same object as mapping. It is removed from the suite's
                    // mapping collection but stays in EffectiveMappings with a null ParameterName.
                    var toDelete = SelectedItem.Item as TestSuiteParameterMapping;
                    if (toDelete != null)
                    {
                        TestSuite.Parameters.Mappings.Remove(toDelete);
                    }
                }
                _selectedParameter = value;
                RaisePropertyChanged(SelectedParameterPropertyName);
            }
        }

        private static TreeItem PrepareParameterMappingTree(TreeItem tree, ITestSuite testSuite, ICollection<ITestSuiteParameterMapping> mappings)
        {
            // ToList snapshots the flattened items before the loop adds leaves to their Children.
            foreach (TreeItem item in tree.Flatten(x => x.Children).ToList())
            {
                var parameterizableObject = item.Item as IParameterizableObject;
                if (parameterizableObject != null)
                {
                    foreach (var propertyName in parameterizableObject.ParameterizablePropertyNames)
                    {
                        // Only the bound parameter name is copied from the suite's mapping, so
                        // dialog edits change the new copy, not the suite's mapping object.
                        var currentMapping = testSuite.Parameters.GetMappingFor(parameterizableObject.UniqueId, propertyName);
                        var currentParameterName = currentMapping == null ? null : currentMapping.ParameterName;
                        var mapping = new TestSuiteParameterMapping
                        {
                            TargetElementId = parameterizableObject.UniqueId,
                            TargetPropertyName = propertyName,
                            ParameterName = currentParameterName
                        };
                        mappings.Add(mapping);
                        item.Children.Add(new TreeItem(propertyName, mapping, Enumerable.Empty<TreeItem>(), Geometry.Empty) { Parent = item });
                    }
                }
            }
            // Pruning runs after every leaf exists, so nodes that received mapping leaves are
            // kept.
            TrimTreeItems(tree);
            return tree;
        }

        private static void TrimTreeItems(TreeItem parent)
        {
            // prune any tree items that don't support parameterization, recursively in order to remove
            // parents that have no interesting children as well
            foreach (var child in new List<TreeItem>(parent.Children))
            {
                // Element and asset nodes are not descended into and are kept whenever they have
                // any child: an element with two property leaves stays, one with none is removed.
                if (child.Item is ITestElement || child.Item is ITestAsset)
                {
                    if (child.Children.Count == 0)
                    {
                        parent.Children.Remove(child);
                    }
                }
                else if (!(child.Item is TestSuiteParameterMapping))
                {
                    // Other non-mapping nodes are trimmed bottom-up first, so a group whose only
                    // child was an empty element becomes empty and is removed too.
                    TrimTreeItems(child);
                    if (child.Children.Count == 0)
                    {
                        parent.Children.Remove(child);
                    }
                }
            }
        }

        public static IEnumerable<Type> ParameterTypes
        {
            get { return TestSuiteParameterSet.SupportedParameterTypes; }
        }

        private const string InAddModePropertyName = "InAddMode";
        private bool _inAddMode;
        public bool InAddMode
        {
            get { return _inAddMode; }
            set
            {
                if (_inAddMode == value) { return; }
                _inAddMode = value;
                // Entering and leaving add mode both reset the entry fields, and each setter
                // re-queries AddParameterOkCommand.
                ParameterName = string.Empty;
                ParameterType = null;
                ParameterValue = string.Empty;
                RaisePropertyChanged(InAddModePropertyName);
            }
        }

        private const string ParameterNamePropertyName = "ParameterName";
        private string _parameterName;
        public string ParameterName
        {
            get { return _parameterName; }
            set
            {
                if (_parameterName == value) { return; }
                _parameterName = value;
                AddParameterOkCommand.RaiseCanExecuteChanged();
                RaisePropertyChanged(ParameterNamePropertyName);
            }
        }

        private const string ParameterTypePropertyName = "ParameterType";
        private Type _parameterType;
        public Type ParameterType
        {
            get { return _parameterType; }
            set
            {
                if (_parameterType == value) { return; }
                _parameterType = value;
                AddParameterOkCommand.RaiseCanExecuteChanged();
                RaisePropertyChanged(ParameterTypePropertyName);
            }
        }

        private const string ParameterValuePropertyName = "ParameterValue";
        private string _parameterValue;
        public string ParameterValue
        {
            get { return _parameterValue; }
            set
            {
                if (_parameterValue == value) { return; }
                _parameterValue = value;
                AddParameterOkCommand.RaiseCanExecuteChanged();
                RaisePropertyChanged(ParameterValuePropertyName);
            }
        }

        private const string ParameterNameIsInvalidPropertyName = "ParameterNameIsInvalid";
        private bool _parameterNameIsInvalid;
        public bool ParameterNameIsInvalid
        {
            get { return _parameterNameIsInvalid; }
            set
            {
                if (_parameterNameIsInvalid == value) { return; }
                _parameterNameIsInvalid = value;
                RaisePropertyChanged(ParameterNameIsInvalidPropertyName);
            }
        }

        private const string ParameterValueIsInvalidPropertyName = "ParameterValueIsInvalid";
        private bool _parameterValueIsInvalid;
        public bool ParameterValueIsInvalid
        {
            get { return _parameterValueIsInvalid; }
            set
            {
                if (_parameterValueIsInvalid == value) { return; }
                _parameterValueIsInvalid = value;
                RaisePropertyChanged(ParameterValueIsInvalidPropertyName);
            }
        }

        private void AddParameter()
        {
            // Value stays the raw text; AddParameterIsValid has already checked that it converts
            // to ParameterType.
            var newParameter = new TestSuiteParameter
            {
                Type = ParameterType,
                Name = ParameterName,
                Value = ParameterValue
            };
            TestSuite.Parameters.Parameters.Add(newParameter);
            // The new parameter goes straight into the suite, and assigning it here binds it to
            // the selected mapping leaf if one is selected.
            SelectedParameter = newParameter;
            InAddMode = false;
        }

        /// <summary>
        /// A CanExecute check with side effects: it also sets the two invalid flags for binding,
        /// and runs again whenever the name, type or value changes.
        /// </summary>
        private bool AddParameterIsValid()
        {
            // Example: with an existing parameter named Url, typing url marks the name invalid
            // because the comparison ignores case.
            ParameterNameIsInvalid = TestSuite.Parameters.Parameters.Any(x => string.Equals(x.Name, ParameterName, StringComparison.OrdinalIgnoreCase));
            // Without a type the value cannot be checked, so its flag is cleared but the command
            // stays disabled.
            if (ParameterType == null)
            {
                ParameterValueIsInvalid = false;
                return false;
            }
            object ignored;
            // Only whether the text converts to the chosen type matters; the converted value is
            // discarded.
            ParameterValueIsInvalid = !TestSuiteParameter.ConvertValue(ParameterValue, ParameterType, out ignored);
            return !ParameterNameIsInvalid && !ParameterValueIsInvalid;
        }

        private static bool OkValid()
        {
            return true;
        }

        /// <summary>
        /// Set only by OK and Cancel; neither reverts parameters added to the suite or mappings
        /// removed from it while the dialog was open.
        /// </summary>
        private bool? _dialogResult;
        [Localizable(false)]
        public bool? DialogResult
        {
            get { return _dialogResult; }
            private set
            {
                if (_dialogResult == value) { return; }
                _dialogResult = value;
                RaisePropertyChanged("DialogResult");
            }
        }

        private void Cancel()
        {
            DialogResult = false;
        }

        private void OK()
        {
            DialogResult = true;
        }
    }
}
