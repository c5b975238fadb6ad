/*
 * Lets the user choose a tabular data package and one of its resources for a
 * TabularDataPackageDataSource. OnLoaded gathers packages from three folders and then restores the
 * earlier choice stored in the data source: first the package, whose setter fills
 * AvailableResources, and then the resource found in that package. TryCommit validates the
 * selection and writes the package path, the full resource path and the schema back into the data
 * source before asking it to load its outputs. Problems are reported through ValidationMessage
 * instead of exceptions.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using log4net;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.TabularData;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Models.DataGenerationDataSources;
using GarbeNix.DataGeneration.Properties;
using GarbeNix.UI.Sql.ViewModels;

namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
	internal class TabularDataPackageSourceEditorViewModel : AlsavioViewModelBase
	{
		/// <summary>
		/// The first two constants hold the same relative path but are combined with different
		/// roots, the common application data folder and the personal folder, in
		/// GetDataPackageFolderLocations.
		/// </summary>
		public const string SpecialFolderPathExtension = "GarbeNix\\BI xPress\\DataSets";
		public const string LegacySpecialFolderPathExtension = "GarbeNix\\BI xPress\\DataSets";
		public const string AssemblyDirectoryPathExtension = "BI xPress\\DataSets";
		public const string TabularDataPathExtension = "TabularData";

		private string _busyContent;
		private bool _isBusy;
		private string _validationMessage;
		private TabularDataPackage _selectedDataPackage;
		private TabularDataResource _selectedResource;
		private readonly ILog _logger;

		public TabularDataPackageSourceEditorViewModel(IDataGenerationSolution solution, TabularDataPackageDataSource dataSource)
		{
			if (solution == null)
			{
				throw new ArgumentNullException("solution");
			}
			if (dataSource == null)
			{
				throw new ArgumentNullException("dataSource");
			}

			DataSource = dataSource;
			// The name is made unique within the solution as soon as the editor is built, before
			// any commit.
			dataSource.EnsureUniqueName(solution);
			AvailableDataPackages = new ObservableCollection<TabularDataPackage>();
			AvailableResources = new ObservableCollection<TabularDataResource>();
			_logger = LogManager.GetLogger(typeof(TabularDataPackageSourceEditorViewModel));
		}

		private static string AssemblyDirectory
		{
			get
			{
				// CodeBase is a file URI whose path keeps escapes such as %20, so it is unescaped
				// before the directory is taken.
				var uriBuilder = new UriBuilder(typeof(TabularDataPackageSourceEditorViewModel).Assembly.CodeBase);
				return Path.GetDirectoryName(Uri.UnescapeDataString(uriBuilder.Path));
			}
		}

		#region Properties

		[SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "False positive.")]
		public string BusyContent
		{
			get { return _busyContent; }
			private set
			{
				if (value == _busyContent)
				{
					return;
				}
				_busyContent = value;
				RaisePropertyChanged("BusyContent");
			}
		}

		public ObservableCollection<TabularDataPackage> AvailableDataPackages { get; private set; }

		public TabularDataPackage SelectedDataPackage
		{
			get { return _selectedDataPackage; }
			set
			{
				if (_selectedDataPackage == value)
				{
					return;
				}
				_selectedDataPackage = value;
				RaisePropertyChanged("SelectedDataPackage");
				// Every package change rebuilds AvailableResources, which SelectExistingResource
				// and the view then read.
				LoadResources();
			}
		}

		public ObservableCollection<TabularDataResource> AvailableResources { get; private set; }

		public TabularDataResource SelectedResource
		{
			get { return _selectedResource; }
			set
			{
				if (_selectedResource == value)
				{
					return;
				}
				_selectedResource = value;
				RaisePropertyChanged("SelectedResource");
			}
		}

		public TabularDataPackageDataSource DataSource { get; private set; }

		[SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "False positive.")]
		public bool IsBusy
		{
			get { return _isBusy; }
			private set
			{
				if (value.Equals(_isBusy))
				{
					return;
				}
				_isBusy = value;
				RaisePropertyChanged("IsBusy");
			}
		}

		[SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "False positive.")]
		public string ValidationMessage
		{
			get { return _validationMessage; }
			set
			{
				if (value == _validationMessage)
				{
					return;
				}
				_validationMessage = value;
				RaisePropertyChanged("ValidationMessage");
			}
		}

		#endregion

		public void OnLoaded()
		{
			// Packages from all three folders are appended in turn without removing duplicates,
			// and the empty check below sees the combined list.
			GetDataPackageFolderLocations().Each(LoadPackagesFromFolder);

			if (!AvailableDataPackages.Any())
			{
				ValidationMessage = Strings.TabularDataPackageSourceEditorViewModel_OnLoaded_No_tabular_data_packages_found_;
				return;
			}

			// The package must be selected first because its setter loads the resources and
			// SelectExistingResource searches the selected package.
			SelectExistingPackage();
			SelectExistingResource();
		}

		public void TryCommit(Action<bool> onComplete)
		{
			// The callback runs synchronously with the result, and on false ValidationMessage
			// holds the reason.
			onComplete(ValidateDataSource());
		}

		private void LoadPackagesFromFolder(string folderPath)
		{
			// Only a denied or missing folder is caught, logged and skipped, so OnLoaded goes on
			// to the next folder; any other exception reaches the caller.
			var reader = new TabularDataPackageReader(folderPath);
			try
			{
				_logger.DebugFormat(CultureInfo.CurrentCulture, Strings.TabularDataPackageSourceEditorViewModel_LoadPackagesFromFolder_Searching_for_data_packages_in___0___, folderPath);
				foreach (var package in reader.ReadPackages())
				{
					_logger.DebugFormat(CultureInfo.CurrentCulture, Strings.TabularDataPackageSourceEditorViewModel_LoadPackagesFromFolder_Found_package___0___at___1___, package.Name, package.FilePath);
					AvailableDataPackages.Add(package);
				}
			}
			catch (UnauthorizedAccessException ex)
			{
				_logger.ErrorFormat(CultureInfo.CurrentCulture, Strings.TabularDataPackageSourceEditorViewModel_LoadPackagesFromFolder_Access_was_denied_to___0___, folderPath, ex);
			}
			catch (DirectoryNotFoundException ex)
			{
				_logger.ErrorFormat(CultureInfo.CurrentCulture, Strings.TabularDataPackageSourceEditorViewModel_LoadPackagesFromFolder_The_location___0___does_not_exist_, folderPath, ex);
			}
		}

		private void SelectExistingPackage()
		{
			if (DataSource == null || string.IsNullOrWhiteSpace(DataSource.PackageFilePath))
			{
				return;
			}

			// The ordinal comparison is case-sensitive, so a stored path that differs only in
			// letter case is not found and sets the message.
			var existingPackage = AvailableDataPackages.FirstOrDefault(x => x.FilePath.Equals(DataSource.PackageFilePath, StringComparison.Ordinal));
			if (existingPackage == null)
			{
				ValidationMessage = Strings.TabularDataPackageSourceEditorViewModel_SelectExistingPackage_Unable_to_locate_existing_data_package_;
				return;
			}

			SelectedDataPackage = existingPackage;
		}

		private void LoadResources()
		{
			// The list is cleared first so it never mixes resources from two packages, and it
			// stays empty when no package is selected.
			AvailableResources.Clear();

			if (SelectedDataPackage == null)
			{
				return;
			}

			if (SelectedDataPackage.Resources == null || !SelectedDataPackage.Resources.Any())
			{
				ValidationMessage = string.Format(CultureInfo.CurrentCulture, Strings.TabularDataPackageSourceEditorViewModel_LoadResources_Package___0___contains_no_resources_, SelectedDataPackage.Name);
				return;
			}

			SelectedDataPackage.Resources.Each(AvailableResources.Add);
		}

		private void SelectExistingResource()
		{
			if (DataSource == null || string.IsNullOrWhiteSpace(DataSource.ResourceFilePath))
			{
				return;
			}

			if (SelectedDataPackage == null || SelectedDataPackage.Resources == null)
			{
				return;
			}

			// The stored path is matched against the same full path that ValidateDataSource
			// builds, so a resource committed earlier is found again; if nothing matches, the
			// selection stays empty and no message is set.
			var existingResource = SelectedDataPackage.Resources.FirstOrDefault(x => BuildResourceFilePath(SelectedDataPackage, x) == DataSource.ResourceFilePath);
			if (existingResource == null)
			{
				return;
			}

			SelectedResource = existingResource;
		}

		/// <summary>
		/// The checks run in order, and the first failure sets its message and returns before
		/// DataSource is touched. Only a fully valid selection is written back, followed by
		/// LoadOutputs.
		/// </summary>
		private bool ValidateDataSource()
		{
			if (SelectedDataPackage == null)
			{
				ValidationMessage = Strings.TabularDataPackageSourceEditorViewModel_ValidateDataSource_No_data_package_selected_;
				return false;
			}

			if (SelectedResource == null)
			{
				ValidationMessage = Strings.TabularDataPackageSourceEditorViewModel_ValidateDataSource_No_resource_selected_;
				return false;
			}

			if (string.IsNullOrWhiteSpace(SelectedResource.Path))
			{
				ValidationMessage = Strings.TabularDataPackageSourceEditorViewModel_ValidateDataSource_The_selected_resource_has_an_empty_path_;
				return false;
			}

			if (SelectedResource.Schema == null)
			{
				ValidationMessage = Strings.TabularDataPackageSourceEditorViewModel_ValidateDataSource_The_selected_resource_has_no_schema_;
				return false;
			}

			DataSource.PackageFilePath = SelectedDataPackage.FilePath;
			// This can store an empty string if the package file's directory no longer exists,
			// because BuildResourceFilePath returns empty in that case.
			DataSource.ResourceFilePath = BuildResourceFilePath(SelectedDataPackage, SelectedResource);
			DataSource.ResourceFileSchema = SelectedResource.Schema;
			DataSource.LoadOutputs();
			return true;
		}

		/// <summary>
		/// The paths are yielded lazily in a fixed search order: common application data, the
		/// personal folder, and then the folder next to this assembly.
		/// </summary>
		private static IEnumerable<string> GetDataPackageFolderLocations()
		{
			yield return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), SpecialFolderPathExtension, TabularDataPathExtension);
			yield return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), LegacySpecialFolderPathExtension, TabularDataPathExtension);
			yield return Path.Combine(AssemblyDirectory, AssemblyDirectoryPathExtension, TabularDataPathExtension);
		}

		/// <summary>
		/// Joins the resource's relative path to the folder that holds the package file. A package
		/// file in a folder named pkg with a resource path of cities.csv gives pkg\cities.csv under
		/// that folder's full path. Any missing input or a missing folder gives an empty string.
		/// </summary>
		private static string BuildResourceFilePath(TabularDataPackage package, TabularDataResource resource)
		{
			if (package == null || string.IsNullOrWhiteSpace(package.FilePath) || resource == null || string.IsNullOrWhiteSpace(resource.Path))
			{
				return string.Empty;
			}

			var packageFile = new FileInfo(package.FilePath);
			if (packageFile.Directory == null || !packageFile.Directory.Exists)
			{
				return string.Empty;
			}

			return Path.Combine(packageFile.Directory.FullName, resource.Path);
		}
	}
}
