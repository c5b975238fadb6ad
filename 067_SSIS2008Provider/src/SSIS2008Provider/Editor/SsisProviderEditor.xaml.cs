/*
 * Hosts the editor for picking package locations and a filter for a source provider. The
 * constructor hands the provider an EditFilter callback and gives it to SourceSelector along with
 * SetValidationConstraints. SetEditableParameters must run before editing or committing, because
 * it pulls the locations option and the filter option out of the option group. Edits go into each
 * option's DirtyValue. TryCommit copies them into Value only after the selector reports that
 * validation succeeded.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using log4net;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.UI;
using GarbeNix.CarbonFramework.UI.Views;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Sql.Helper;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;
using SSIS2008Provider;

namespace Ssis2008Provider.Editor
{
    public partial class SsisProviderEditor : CarbonProviderEditor
    {
        private static readonly ILog Logger = LogManager.GetLogger(typeof(SsisProviderEditor).FullName);

        /// <summary>
        /// Both fields are filled only by SetEditableParameters. Until then they are null, and
        /// TryCommit reports failure.
        /// </summary>
        private FilterProviderOption _filterProviderOption;
        private ComposedOption<IList<FileSystemObject>> _locationsParameter;

        public SsisProviderEditor(SsisSourceProviderBase sourceProvider)
        {
            if (sourceProvider == null)
            {
                throw new ArgumentNullException("sourceProvider");
            }

            InitializeComponent();
            // The provider can now ask for filter editing, which runs through the dispatcher and
            // does not happen inline.
            sourceProvider.EditFilter = EditFilter;
            SourceSelector.SetDataContext(sourceProvider, true, false, SetValidationConstraints);
        }

        private void SetValidationConstraints(FileSystemObject location, ISsisSourceProvider targetSourceProvider)
        {
            // If no filter option has been set or no dirty filter exists, the existing constraint
            // list is left as it is.
            var providerToValidate = _filterProviderOption?.DirtyValue;
            if (providerToValidate == null)
            {
                return;
            }

            // The list is cleared first so it holds only packages readable under the current
            // filter at this location, not entries left from earlier calls.
            targetSourceProvider.PackagesToCheckProtectionLevel.Clear();
            foreach (var x in SsisReader.GetReadableFileSystemObjects(providerToValidate, new[] { location }))
                targetSourceProvider.PackagesToCheckProtectionLevel.Add(x);

            Logger.InfoFormat("Validation constraints set, {0} packages included.",
                targetSourceProvider.PackagesToCheckProtectionLevel.Count);
        }

        private void EditFilter()
        {
            Dispatch(
                () =>
                {
                    // Passing true means the validation gate in EditValidatedFilter always passes
                    // on this path.
                    EditValidatedFilter(true);
                });
        }

        private void Dispatch(System.Action action)
        {
            // BeginInvoke queues the action and returns at once, so EditFilter finishes before the
            // dialog opens.
            Dispatcher.BeginInvoke(action);
        }

        private void EditValidatedFilter(bool validateSucceeded)
        {
            if (!validateSucceeded)
                return;

            if (SourceSelector.SelectedLocation == null)
            {
                // With no location selected, the method tries to create one and gives up quietly
                // if that fails.
                if (!SourceSelector.CreateSelectedLocation(false))
                {
                    return;
                }
            }

            // The dirty location list becomes just the selected location before the filter editor
            // is built.
            _locationsParameter.DirtyValue = new List<FileSystemObject> { SourceSelector.SelectedLocation };

            var editor = _filterProviderOption.CreateFilterEditor();
            // ShowDialog returns a nullable bool. Only an explicit true replaces the dirty filter,
            // so cancel or close keeps the previous one.
            if (editor.ShowDialog() == true)
            {
                _filterProviderOption.DirtyValue = editor.ViewModel.FilterProvider;
            }

            // The selected location's children are cleared whether or not the dialog was accepted.
            SourceSelector.SelectedLocation.Children.Clear();
        }

        public override void TryCommit(Action<bool> onComplete)
        {
            if (_locationsParameter == null || _filterProviderOption == null)
            {
                onComplete.Raise(false);
                return;
            }

            if (!SourceSelector.FullyValid)
            {
                // Validation runs asynchronously, and onComplete is raised later from
                // CommitComplete, not before this method returns.
                SourceSelector.Validate(success => CommitComplete(success, onComplete));
                return;
            }

            CommitComplete(true, onComplete);
        }

        private void CommitComplete(bool success, Action<bool> onComplete)
        {
            if (success)
            {
                _filterProviderOption.Value = _filterProviderOption.DirtyValue;
                // The committed locations are always a one-item list holding the selected
                // location. The dirty value is reset to match it.
                _locationsParameter.Value = _locationsParameter.DirtyValue = new List<FileSystemObject> { SourceSelector.SelectedLocation };
            }

            onComplete.Raise(success);
        }

        public override void SetEditableParameters(IOptionGroup editableParameters)
        {
            // Only the first option of each type is taken, and any others in the group are
            // ignored.
            _locationsParameter = editableParameters?.OfType<ComposedOption<IList<FileSystemObject>>>().FirstOrDefault();
            _filterProviderOption = editableParameters?.OfType<FilterProviderOption>().FirstOrDefault();

            if (_locationsParameter == null || _filterProviderOption == null)
            {
                throw new InvalidOperationException("Editable parameters set from option group without expected parameters.");
            }

            // Only the first stored location is shown. The selection is null when Value is null or
            // empty.
            SourceSelector.SelectedLocation = _locationsParameter.Value?.FirstOrDefault();
        }
    }
}
