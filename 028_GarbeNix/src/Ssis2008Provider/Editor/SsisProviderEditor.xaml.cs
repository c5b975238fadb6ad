/*
 * Connects an SSIS source provider to a location selector and a filter option, and writes both
 * back only when a commit succeeds. SetEditableParameters has to run first: it takes the location
 * and filter options from the option group and seeds the selector, and the filter and commit steps
 * rely on the fields it sets. The provider's filter-edit request is queued on the UI dispatcher,
 * where a dialog updates the filter's pending (dirty) value. The selector gets a callback that
 * rebuilds the provider's list of packages to check for protection level, using the pending
 * filter. Committing copies dirty values into committed values once the selector is valid.
 */
namespace Ssis2008Provider.Editor
{
    using System;

    using System.Collections.Generic;


    using System.Diagnostics.CodeAnalysis;

    using System.Linq;

    using log4net;

    using GarbeNix.Common.Sql.Helper;
    using GarbeNix.Common.Sql.Interface;
    using GarbeNix.Common.Wrappers;

    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Options;
    using GarbeNix.Common.Providers.Ssis;
    using GarbeNix.Common.Providers.Ssis.Helpers;
    using SSIS2008Provider;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.UI;
    using GarbeNix.CarbonFramework.UI.Views;
    using GarbeNix.UI.Sql.Views;

    /// <summary>
    ///     Interaction logic for SsisProviderEditor.xaml
    /// </summary>
    public partial class SsisProviderEditor : CarbonProviderEditor
    {
        private static readonly ILog Logger = LogManager.GetLogger(typeof(SsisProviderEditor).FullName);

        /// <summary>
        /// Filter option taken from the group; its DirtyValue holds edits until CommitComplete
        /// copies it into Value.
        /// </summary>
        private FilterProviderOption _ownedFilterOption;
        /// <summary>
        /// Location option; it holds a one-element list wrapping the selector's location.
        /// </summary>
        private ComposedOption<IList<FileSystemObject>> _ownedLocationOption;

        /// <summary>
        ///     Initializes a new instance of the <see cref="SsisProviderEditor" /> class.
        /// </summary>
        /// <param name="sourceProvider">Ssis provider to be edited.</param>
        public SsisProviderEditor(SsisSourceProviderBase sourceProvider)
        {
            if (sourceProvider == null)
            {
                throw new ArgumentNullException("sourceProvider");
            }

            this.InitializeComponent();

            // Routes the provider's filter-edit request to this editor, which queues it on the UI
            // dispatcher.
            sourceProvider.EditFilter = this.EditFilter;

            // SetValidationConstraints is the callback that receives a location and the provider
            // to update.
            this.SourceSelector.SetDataContext(sourceProvider, true, false, this.SetValidationConstraints, new PackageHelper());
        }

        private void SetValidationConstraints(FileSystemObject location, ISsisSourceProvider targetSourceProvider)
        {
            // Nothing happens until a pending filter exists; the package list is then rebuilt
            // rather than appended to.
            if (this._ownedFilterOption?.DirtyValue != null)
            {
                var provider = this._ownedFilterOption.DirtyValue;
                //empty the collected packages
                targetSourceProvider.PackagesToCheckProtectionLevel.Clear();

                // Reads only the given location with the pending filter and adds each readable
                // file system object to the provider's list.
                new SsisReader(new List<FileSystemObject>(), null, new PackageHelper()).GetReadableFileSystemObjects(provider, new[] { location }).Each(x => targetSourceProvider.PackagesToCheckProtectionLevel.Add(x));

                Logger.InfoFormat("Validation constraints set, {0} packages included.", targetSourceProvider.PackagesToCheckProtectionLevel.Count);
            }
        }

        private void EditFilter()
        {
            // BeginInvoke queues the edit asynchronously, so EditFilter returns before the dialog
            // opens.
            this.Dispatch(
                () =>
                {
                    EditValidatedFilter(true);
                });
        }

        private void Dispatch(Action action)
        {
            this.Dispatcher.BeginInvoke(action);
        }

        private void EditValidatedFilter(bool validateSucceeded)
        {
            if (!validateSucceeded)
            {
                return;
            }

            // without a selected location that can be created, there is nothing to filter
            if (this.SourceSelector.SelectedLocation == null && !this.SourceSelector.CreateSelectedLocation(false))
            {
                return;
            }

            // The pending location is overwritten even if the dialog is later cancelled.
            this._ownedLocationOption.DirtyValue =
                new List<FileSystemObject> { this.SourceSelector.SelectedLocation };

            // validation is complete; show the filter editor.
            var editor = this._ownedFilterOption.CreateFilterEditor();
            // ShowDialog returns a nullable bool; only an explicit true keeps the edited filter,
            // while cancel or null leaves the previous pending filter.
            var ok = editor.ShowDialog();

            if (ok.HasValue && ok.Value)
            {
                this._ownedFilterOption.DirtyValue = editor.ViewModel.FilterProvider;
            }

            // The selected location's children are cleared after the dialog, whatever its outcome.
            this.SourceSelector.SelectedLocation.Children.Clear();
        }

        /// <summary>
        ///     Attempts to commit parameter changes made in this editor to the view model.
        /// </summary>
        /// <param name="onComplete">Action to execute once commit is finished.</param>
        public override void TryCommit(Action<bool> onComplete)
        {
            // Reports false through onComplete when SetEditableParameters has not supplied both
            // options.
            if (this._ownedLocationOption == null || this._ownedFilterOption == null)
            {
                onComplete.Raise(false);
                return;
            }

            // An invalid selector validates asynchronously, and CommitComplete runs from its
            // callback with the result.
            if (!this.SourceSelector.FullyValid)
            {
                this.SourceSelector.Validate(x => this.CommitComplete(x, onComplete));
                return;
            }

            this.CommitComplete(true, onComplete);
        }

        private void CommitComplete(bool success, Action<bool> onComplete)
        {
            if (success)
            {
                this._ownedFilterOption.Value = this._ownedFilterOption.DirtyValue;
                // Value and DirtyValue both receive a fresh one-element list, so later edits start
                // from the committed location.
                this._ownedLocationOption.Value = this._ownedLocationOption.DirtyValue =
                    new List<FileSystemObject> { this.SourceSelector.SelectedLocation };
            }

            onComplete.Raise(success);
        }

        /// <summary>
        ///     Sets editable parameters from a full complement of editor parameters.
        /// </summary>
        /// <param name="editableParameters">Editable parameters to use as source.</param>
        public override void SetEditableParameters(IOptionGroup editableParameters)
        {
            // The first option of each type in the group is taken; a null group leaves both fields
            // null and leads to the exception below.
            this._ownedLocationOption = editableParameters?.OfType<ComposedOption<IList<FileSystemObject>>>().FirstOrDefault();
            this._ownedFilterOption = editableParameters?.OfType<FilterProviderOption>().FirstOrDefault();

            if (this._ownedLocationOption == null || this._ownedFilterOption == null)
            {
                throw new InvalidOperationException("Editable parameters set from option group without expected parameters.");
            }

            // Only the first location of the stored list is shown; an empty or null list leaves
            // nothing selected.
            this.SourceSelector.SelectedLocation = this._ownedLocationOption.Value?.FirstOrDefault();
        }
    }
}
