/*
 * Lets a user edit an SSIS source provider's settings: one package location picked in the source
 * selector, and a filter edited in a modal dialog. The constructor hooks the provider's
 * filter-edit request and the selector's validation callback. SetEditableParameters must run
 * first, since it supplies the two options that filter editing and commit both use. Edits go into
 * each option's DirtyValue and are copied to Value only when TryCommit's validation succeeds.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition.Hosting;
using System.Linq;
using System.Windows;
using log4net;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.UI;
using GarbeNix.CarbonFramework.UI.Views;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssis2008.Helper;
using GarbeNix.Common.Providers.Ssis2016;
using GarbeNix.Common.Sql.Helper;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Sql.Views;

namespace Ssis2008Provider.Editor
{
    public partial class SsisProviderEditor : CarbonProviderEditor
    {
        private static readonly ILog Logger = LogManager.GetLogger(typeof(SsisProviderEditor).FullName);

        private FilterProviderOption _filterProviderOption;
        /// <summary>
        /// Holds the package locations; this editor only ever writes a one-element list containing
        /// the selected location.
        /// </summary>
        private ComposedOption<IList<FileSystemObject>> _packagesOption;

        public SsisProviderEditor(SsisSourceProviderBase sourceProvider)
        {
            if (sourceProvider == null)
            {
                throw new ArgumentNullException("sourceProvider");
            }
            InitializeComponent();


            // Filter-edit requests from the provider are routed here, so the dialog opens through
            // this editor's dispatcher.
            sourceProvider.EditFilter = EditFilter;

            // SetValidationConstraints is handed over as a callback, so it runs with the location
            // and provider the selector supplies.
            SourceSelector.SetDataContext(sourceProvider, true, false, SetValidationConstraints);
        }

        private void SetValidationConstraints(FileSystemObject location, ISsisSourceProvider targetSourceProvider)
        {
            // The package list is rebuilt only when a filter has been set; without one, the
            // provider's existing list is left as it is.
            if (_filterProviderOption?.DirtyValue != null)
            {
                var provider = _filterProviderOption.DirtyValue;
                // Clearing first keeps repeated validations from piling up duplicate packages.
                targetSourceProvider.PackagesToCheckProtectionLevel.Clear();
                SsisReader.GetReadableFileSystemObjects(provider, new[] { location })
                    .Each(x =>
                    {
                        targetSourceProvider.PackagesToCheckProtectionLevel.Add(x);
                    });

                Logger.InfoFormat("Validation constraints set, {0} packages included.", targetSourceProvider.PackagesToCheckProtectionLevel.Count);
            }
        }

        private void EditFilter()
        {
            // Queued with BeginInvoke, so the dialog opens after the current call returns rather
            // than inside it.
            Dispatch(() => EditValidatedFilter(true));
        }

        private void Dispatch(Action action)
        {
            Dispatcher.BeginInvoke(action);
        }

        private void EditValidatedFilter(bool validateSucceeded)
        {
            if (!validateSucceeded)
            {
                // validation failed, so editing the options can't be allowed
                return;
            }

            // CreateSelectedLocation is called only when nothing is selected, because of the
            // short-circuit; if it returns false, editing stops.
            if (SourceSelector.SelectedLocation == null && !SourceSelector.CreateSelectedLocation(false))
            {
                // if they don't have a selected location, we have to create one first.
                return;
            }

            // The packages option's dirty value is replaced with the current location before the
            // filter editor is created.
            _packagesOption.DirtyValue = new List<FileSystemObject> { SourceSelector.SelectedLocation };

            var filterWindow = _filterProviderOption.CreateFilterEditor();
            var dialogResult = filterWindow.ShowDialog();
            // ShowDialog returns a nullable bool: only an explicit true accepts the new filter,
            // while false or null keeps the previous DirtyValue.
            if (dialogResult.HasValue && dialogResult.Value)
            {
                _filterProviderOption.DirtyValue = filterWindow.ViewModel.FilterProvider;
            }

            // The location's children are cleared whether the dialog was accepted or cancelled.
            SourceSelector.SelectedLocation.Children.Clear();
        }

        public override void TryCommit(Action<bool> onComplete)
        {
            // Reports failure instead of throwing when SetEditableParameters has not yet supplied
            // both options.
            if (_packagesOption == null || _filterProviderOption == null)
            {
                onComplete.Raise(false);
                return;
            }

            if (!SourceSelector.FullyValid)
            {
                // When the selector is not yet fully valid, its validation result decides through
                // CommitComplete whether the commit happens.
                SourceSelector.Validate(x => CommitComplete(x, onComplete));
                return;
            }

            CommitComplete(true, onComplete);
        }

        private void CommitComplete(bool success, Action<bool> onComplete)
        {
            if (success)
            {
                _filterProviderOption.Value = _filterProviderOption.DirtyValue;
                // Both Value and DirtyValue get a fresh one-element list of the current selection,
                // even if the location did not change.
                _packagesOption.Value = _packagesOption.DirtyValue = new List<FileSystemObject> { SourceSelector.SelectedLocation };
            }

            onComplete.Raise(success);
        }

        public override void SetEditableParameters(IOptionGroup editableParameters)
        {
            // Only the first option of each type is used; a null group leaves both fields null,
            // which leads to the exception below.
            _packagesOption = editableParameters?.OfType<ComposedOption<IList<FileSystemObject>>>().FirstOrDefault();
            _filterProviderOption = editableParameters?.OfType<FilterProviderOption>().FirstOrDefault();

            if (_packagesOption == null || _filterProviderOption == null)
            {
                throw new InvalidOperationException("Editable parameters set from option group without expected parameters.");
            }

            // The selector starts at the first stored location, or null when the list is null or
            // empty.
            SourceSelector.SelectedLocation = _packagesOption.Value?.FirstOrDefault();
        }
    }
}
