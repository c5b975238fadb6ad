/*
 * Backs the filter step's editor. It copies the action's three settings at construction, and each
 * property setter ignores an unchanged value. When a value changes, the setter writes it through
 * to the action, raises CommitRequired and then raises PropertyChanged. SelectGridCommand shows a
 * picker of the IGrid resources available to the action and assigns the chosen key through the
 * GridResourceKey setter, so the same write path runs.
 */
using System;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Contracts.Core;
using System.Windows;
using System.Linq;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class GridFilterActionEditorViewModel : ViewModelBase
    {
        private readonly GridFilterAction _action;

        public GridFilterActionEditorViewModel(GridFilterAction action)
        {
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            _action = action;

            // The fields are seeded directly, not through the setters, so construction raises
            // neither CommitRequired nor PropertyChanged.
            _gridResourceKey = _action.GridResourceKey;
            _diskBased = _action.DiskBased;
            _filterExpression = _action.FilterExpression;

            SelectGridCommand = new RelayCommand(SelectGrid);
        }

        /// <summary>
        /// Raised after each accepted change, once the action already holds the new value, so a
        /// handler that persists the action sees the update.
        /// </summary>
        public event EventHandler<EventArgs> CommitRequired;

        private string _filterExpression;
        public string FilterExpression
        {
            get { return _filterExpression; }

            set
            {
                // String == compares values ordinally, so a binding that writes back identical
                // text raises nothing and writes nothing to the action.
                if (_filterExpression == value)
                {
                    return;
                }

                _filterExpression = value;
                _action.FilterExpression = value;

                CommitRequired.Raise(this);

                RaisePropertyChanged("FilterExpression");
            }
        }

        private string _gridResourceKey;
        public string GridResourceKey
        {
            get
            {
                return _gridResourceKey;
            }
            set
            {
                if (_gridResourceKey == value)
                {
                    return;
                }

                _gridResourceKey = value;
                _action.GridResourceKey = value;

                CommitRequired.Raise(this);

                RaisePropertyChanged("GridResourceKey");
            }
        }

        private bool _diskBased;
        public bool DiskBased
        {
            get
            {
                return _diskBased;
            }
            set
            {
                if (_diskBased == value)
                {
                    return;
                }

                _diskBased = value;
                _action.DiskBased = value;

                CommitRequired.Raise(this);

                RaisePropertyChanged("DiskBased");
            }
        }

        public RelayCommand SelectGridCommand { get; private set; }

        /// <summary>
        /// Opens the dialog to select the target.
        /// </summary>
        private void SelectGrid()
        {
            // With no owning suite the picker is never shown and the key stays as it is.
            var owningSuite = _action.EffectiveOwningSuite();

            if (owningSuite == null)
            {
                return;
            }

            string typeName = typeof(IGrid).FullName;

            // Offers only resources whose TypeName equals IGrid's full name, the same test
            // ValidateParameters applies.
            var availableTargets = _action.GetAvailableTestResources().Where(x => x.TypeName == typeName).ToList();
            var pickerItems = availableTargets.Select(x => new PickableItem(x.ToString(), x.GetDescriptivePath(), x)).ToList();

            var existingItem = availableTargets.FirstOrDefault(x => x.ResourceKey == GridResourceKey);
            // The current key is matched back to a picker item by display text, so if two
            // resources share a ToString result, the first one is preselected.
            var existingPickerItem = existingItem == null ? null : pickerItems.FirstOrDefault(x => x.ItemText == existingItem.ToString());

            var window = new ItemPickerDialog(Guid.NewGuid(), pickerItems, existingPickerItem, LegiTest.Core.Properties.Strings.GridFilterActionEditorViewModel_EditFilter_Select_the_grid_to_filter);

            bool? dialogResult = window.ShowVsDialog();

            // Only an explicit true result continues; a null or false result leaves the key
            // unchanged.
            if (!dialogResult.HasValue || !dialogResult.Value)
            {
                return;
            }

            // Each picker item carries its ITestResource as the third constructor argument; if the
            // cast yields null, nothing is changed.
            var item = window.ViewModel.SelectedItem.Item as ITestResource;

            if (item == null)
            {
                return;
            }

            // Assigning through the property instead of the field runs the setter, so the action
            // is updated and CommitRequired fires unless the same key was chosen again.
            this.GridResourceKey = item.ResourceKey;
        }
    }
}
