/*
 * Edits an SSIS source provider's settings: a package location chosen in the embedded
 * SourceSelector, and a filter held in a FilterProviderOption. SetEditableParameters has to run
 * first, because it binds both options and seeds the selector from the stored packages. Edits
 * collect in each option's DirtyValue, and TryCommit validates the selector, possibly
 * asynchronously, before copying DirtyValue into Value on success. The provider's EditFilter hook
 * and the selector's validation callback both call back into this editor and read the pending
 * filter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows;
using log4net;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.UI;
using GarbeNix.CarbonFramework.UI.Views;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Interfaces;
using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssis.Dialogs;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.Common.Providers.Ssis.Interfaces;
using GarbeNix.Common.Providers.Ssis.Views;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Providers.Ssis.Editor
{
	public partial class SsisProviderEditor : CarbonProviderEditor
	{
		private static readonly ILog Logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType.FullName);

		private readonly ISsisReader _ssisReader;
		private FilterProviderOption _filterProviderOption;
		private ComposedOption<IList<FileSystemObject>> _packagesOption;

		public SsisProviderEditor(SsisSourceProviderBase sourceProvider, ISsisReader ssisReader)
		{
			if (sourceProvider == null)
				throw new ArgumentNullException("sourceProvider");
			if (ssisReader == null)
				throw new ArgumentNullException("ssisReader");

			InitializeComponent();

			sourceProvider.EditFilter = EditFilter;
			_ssisReader = ssisReader;
			SourceSelector.SetDataContext(sourceProvider, true, false, SetValidationConstraints, new PackageHelper());
		}

		/// <summary>
		/// The selector runs this during validation. It refills the target provider's
		/// PackagesToCheckProtectionLevel with the strings the reader returns for this location
		/// under the pending filter. With no pending filter, the set is left as it was.
		/// </summary>
		private void SetValidationConstraints(FileSystemObject location, ISsisSourceProvider targetSourceProvider)
		{
			if (_filterProviderOption?.DirtyValue == null)
				return;

			var includeFilter = _filterProviderOption.DirtyValue;
			targetSourceProvider.PackagesToCheckProtectionLevel.Clear();

			_ssisReader.GetReadableFileSystemObjects(includeFilter, new[] { location }).Each(x =>
			{
				targetSourceProvider.PackagesToCheckProtectionLevel.Add(x);
			});

			Logger.InfoFormat("Validation constraints set, {0} packages included.", targetSourceProvider.PackagesToCheckProtectionLevel.Count);
		}

		private void EditFilter()
		{
			Dispatch(() =>
			{
				EditValidatedFilter(true);
			});
		}

		void Dispatch(Action action)
		{
			Dispatcher.BeginInvoke(action);
		}

		/// <summary>
		/// Makes sure a location is selected, creating one if needed and stopping if that fails. It
		/// then stores the location as the single pending package entry before the filter editor is
		/// created. Cancelling the editor keeps the previous pending filter.
		/// </summary>
		private void EditValidatedFilter(bool validateSucceeded)
		{
			if (!validateSucceeded)
				return;

			if (SourceSelector.SelectedLocation == null && SourceSelector.CreateSelectedLocation(false) == false)
				return;

			_packagesOption.DirtyValue = new List<FileSystemObject>()
			{
				SourceSelector.SelectedLocation
			};

			var filterEditor = _filterProviderOption.CreateFilterEditor();

			var result = filterEditor.ShowDialog();
			if (result.HasValue && result.Value)
			{
				_filterProviderOption.DirtyValue = filterEditor.ViewModel.FilterProvider;
			}

			// clear location for final validation
			SourceSelector.SelectedLocation.Children.Clear();
		}

		public override void TryCommit(Action<bool> onComplete)
		{
			if (_packagesOption == null || _filterProviderOption == null)
			{
				onComplete.Raise(false);
				return;
			}

			// Validation finishes through a callback, so the commit completes inside that callback
			// rather than here.
			if (SourceSelector.FullyValid == false)
			{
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
				// Value and DirtyValue both receive one new single-element list built from the
				// current location.
				_packagesOption.Value = _packagesOption.DirtyValue = new List<FileSystemObject>()
				{
					SourceSelector.SelectedLocation
				};
			}

			onComplete.Raise(success);
		}

		public override void SetEditableParameters(IOptionGroup editableParameters)
		{
			_packagesOption = editableParameters?.OfType<ComposedOption<IList<FileSystemObject>>>().FirstOrDefault();
			_filterProviderOption = editableParameters?.OfType<FilterProviderOption>().FirstOrDefault();
			if (_packagesOption == null || _filterProviderOption == null)
				throw new InvalidOperationException("Editable parameters set from option group without expected parameters.");

			// A null Value or an empty list both leave the selector with no location.
			SourceSelector.SelectedLocation = _packagesOption.Value?.FirstOrDefault();
		}
	}
}
