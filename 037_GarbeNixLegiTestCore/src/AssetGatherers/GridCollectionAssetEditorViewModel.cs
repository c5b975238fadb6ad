using System;
using System.Globalization;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
	/// <summary>
	/// ViewModel used to edit a <see cref="GridCollectionAsset"/> instance.
	/// </summary>
	public class GridCollectionAssetEditorViewModel : MessengerViewModel
	{
		private readonly GridCollectionAsset _asset;

		/// <summary>
		/// Creates a new instance of the <see cref="GridCollectionAssetEditorViewModel"/> class.
		/// </summary>
		/// <param name="token">Unique Identifier for the editor.</param>
		/// <param name="dispatcher">Dispatcher used to marshal calls to the UI Thread.</param>
		/// <param name="dialogProvider">Provider used to display dialog boxes.</param>
		/// <param name="asset">Asset to be edited.</param>
		public GridCollectionAssetEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider,
		                                          GridCollectionAsset asset)
			: base(token, dispatcher, dialogProvider)
		{
			// A null asset is replaced by an empty one, so every property access below can rely on
			// a non-null asset.
			_asset = asset ?? new GridCollectionAsset();

			RefreshCommand = new RelayCommand(RefreshCollectionAsset, CanRefresh);
			LoadCommand = new RelayCommand(Load);
			UnloadCommand = new RelayCommand(Unload);
		}
	
		/// <summary>
		/// Event which requests the editor to commit itself.
		/// </summary>
		public event EventHandler CommitRequired;

		/// <summary>
		/// Connection String for the grid.
		/// </summary>
		public string ConnectionString
		{
			get { return _asset.ConnectionString; }
			set
			{
				// Equal values return early, so no change notification or commit request is raised
				// for a no-op set.
				if (_asset.ConnectionString == value)
					return;

				_asset.ConnectionString = value;
				RaisePropertyChanged("ConnectionString");
				NotifyChanged();
			}
		}

		/// <summary>
		/// Name of the Koppie provider instance.
		/// </summary>
		public string ProviderName
		{
			get { return _asset.ProviderInvariantName; }
			set
			{
				if (_asset.ProviderInvariantName == value)
					return;

				_asset.ProviderInvariantName = value;
				RaisePropertyChanged("ProviderName");
				NotifyChanged();
			}
		}

		/// <summary>
		/// Query to be run on the Koppie Grid Provider.
		/// </summary>
		public string Query
		{
			get { return _asset.Query; }
			set
			{
				if (_asset.Query == value)
					return;

				_asset.Query = value;
				RaisePropertyChanged("Query");
				NotifyChanged();
			}
		}

		/// <summary>
		/// Specifies whether the retrieved data should be written to disk.
		/// </summary>
		public bool IsDiskBased
		{
			get { return _asset.IsDiskBased; }
			set
			{
				if (_asset.IsDiskBased == value)
					return;

				_asset.IsDiskBased = value;
				RaisePropertyChanged("IsDiskBased");
				NotifyChanged();
			}
		}

		/// <summary>
		/// Last Refresh Date.
		/// </summary>
		public string LastRefreshed
		{
			get
			{
				// Formatted with the short date-time pattern of the current culture; a missing
				// date shows the not-available text.
				return _asset.LastRefreshedDate == null
						? Strings.GridCollectionAssetEditorViewModel_LastRefreshed_N_A
						: _asset.LastRefreshedDate.Value.ToString("g", CultureInfo.CurrentCulture);
			}
		}

		#region Command Properties

		/// <summary>
		/// Refresh Command.
		/// </summary>
		public RelayCommand RefreshCommand { get; }

		/// <summary>
		/// Load Command.
		/// </summary>
		public RelayCommand LoadCommand { get; private set; }

		/// <summary>
		/// Unload Command.
		/// </summary>
		public RelayCommand UnloadCommand { get; private set; }

		#endregion // // Command Properties

		#region Public Methods

		/// <summary>
		/// Load Command.
		/// </summary>
		public void Load()
		{
			// Load and Unload must be paired; each Load adds another handler, so repeated loads
			// raise duplicate notifications.
			_asset.DateRefreshed += NotifyRefreshed;
		}

		/// <summary>
		/// Unload Command.
		/// </summary>
		public void Unload()
		{
			_asset.DateRefreshed -= NotifyRefreshed;
		}

		#endregion // Public Methods

		private void NotifyRefreshed(object sender, EventArgs e)
		{
			RaisePropertyChanged("LastRefreshed");
		}

		private bool CanRefresh()
		{
			// Refresh is only allowed when connection string, provider name and query are all
			// non-blank.
			return 	!string.IsNullOrWhiteSpace(ConnectionString) &&
					!string.IsNullOrWhiteSpace(ProviderName) &&
					!string.IsNullOrWhiteSpace(Query);
		}

		/// <summary>
		/// Refresh availability is re-evaluated after every edit, and the owning editor is asked to
		/// commit.
		/// </summary>
		private void NotifyChanged()
		{
			RefreshCommand.RaiseCanExecuteChanged();
			CommitRequired.Raise(this);
		}

		private void RefreshCollectionAsset()
		{
			_asset.Refresh();
			NotifyChanged();
		}
	}
}
