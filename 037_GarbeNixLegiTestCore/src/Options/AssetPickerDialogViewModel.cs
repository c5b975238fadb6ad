/*
 * View model for a dialog that picks the test asset an option should use, either for a named
 * element's option or for a standalone option. The constructor filters both the existing assets
 * and the gatherers that can create new ones by a single set of ids, and an empty set means no
 * filtering. The dialog has two modes, toggled by IsAddingItem: picking from Items, or choosing a
 * gatherer that creates a new asset, which is then added to its owning collection and selected.
 * Every change of SelectedItem is pushed into the shared asset editor and re-checks the OK and
 * Delete commands. OK validates the selection before setting DialogResult to true.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.Options
{
	public class AssetPickerDialogViewModel : MessengerViewModel
	{
		readonly ITestSuite _testSuite;
		readonly IAssetEditorControl _assetEditorInstance;
		readonly ITestElement _element;

		const string IsAddingItemPropertyName = "IsAddingItem";
		const string IsPickingItemPropertyName = "IsPickingItem";
		internal const string SelectedItemPropertyName = "SelectedItem";
		const string SelectedItemTypePropertyName = "SelectedItemType";

		bool _isAddingItem;
		PickableItem _selectedItemType;
		ITestAsset _selectedItem;

		public AssetPickerDialogViewModel(Guid token,
			IDispatcher dispatcher,
			IExtendedDialogProvider dialogProvider,
			ITestSuite testSuite,
			IEnumerable<Guid> assetGroupOrUniqueIds,
			IAssetEditorControl assetEditorInstance,
			ITestElement element,
			string optionName) : base( token, dispatcher, dialogProvider )
		{
			if( testSuite == null )
			{
				throw new ArgumentNullException( "testSuite" );
			}

			_testSuite = testSuite;
			_assetEditorInstance = assetEditorInstance;
			_element = element;
			Title = "Select asset";

			SelectPrompt = element == null
				? string.Format( CultureInfo.CurrentCulture, "Select the asset to use for {0}", optionName ?? string.Empty )
				: string.Format( CultureInfo.CurrentCulture, "Select the asset to use for element '{0}', option '{1}'", element.Name, optionName ?? string.Empty );

			OkCommand = new RelayCommand( OK, () => SelectedItem != null);
			AddCommand = new RelayCommand(Add);
			DeleteCommand = new RelayCommand(Delete, () => SelectedItem != null);
			CancelCommand = new RelayCommand( Cancel );

			AddItemOkCommand = new RelayCommand(AddItemOk, () => SelectedItemType != null);
			AddItemCancelCommand = new RelayCommand(AddItemCancel);
			SelectExistingAssetCommand = new RelayCommand( SelectExistingAsset );

			// Each id may name either an asset group or an asset type. Duplicates collapse here,
			// and both filters below test membership against this one set.
			var eligibleAssetGroups = new HashSet<Guid>(assetGroupOrUniqueIds);

			// Items and ApplicableAssetGatherers are assigned only by these two calls, so both
			// exist before any command can run.
			CreateEligibleItems(testSuite, element, eligibleAssetGroups);
			CreateApplicableAssetGatherers(eligibleAssetGroups);
		}

		public ObservableCollection<ITestAsset> Items { get; private set; }

		public ObservableCollection<PickableItem> ApplicableAssetGatherers { get; private set; }

		public string Title { get; private set; }

		public bool IsPickingItem
		{
			get
			{
				return !_isAddingItem;
			}
		}

		public bool IsAddingItem
		{
			get
			{
				return _isAddingItem;
			}
			set
			{
				if( _isAddingItem == value )
				{
					return;
				}

				// IsPickingItem is the negation of this flag, so one change raises both
				// notifications.
				_isAddingItem = value;
				RaisePropertyChanged( IsAddingItemPropertyName );
				RaisePropertyChanged( IsPickingItemPropertyName );
			}
		}

		public PickableItem SelectedItemType
		{
			get
			{
				return _selectedItemType;
			}
			set
			{
				if( _selectedItemType == value )
				{
					return;
				}

				_selectedItemType = value;
				// The add-item OK command is enabled only while a gatherer type is chosen, so its
				// state is re-queried on every change.
				AddItemOkCommand.RaiseCanExecuteChanged();
				RaisePropertyChanged( SelectedItemTypePropertyName );
			}
		}

		public ITestAsset SelectedItem
		{
			get
			{
				return _selectedItem;
			}
			set
			{
				if( _selectedItem == value )
				{
					return;
				}
				_selectedItem = value;
				// Every selection change, including clearing it to null after a delete, loads that
				// asset into the editor shown beside the list.
				_assetEditorInstance.SetAsset(_testSuite, _selectedItem);
				
				OkCommand.RaiseCanExecuteChanged();
				DeleteCommand.RaiseCanExecuteChanged();
				RaisePropertyChanged( SelectedItemPropertyName );
			}
		}

		void CreateApplicableAssetGatherers( ICollection<Guid> eligibleAssetGroups )
		{
			var assetFactories = new Dictionary<Guid, string>();
			// Maps each asset type id to its display name. If two assets share a type id, the
			// later name wins.
			ElementManager.Assets.Each( asset => assetFactories[ asset.UniqueTypeId ] = asset.Name );
			var gatherers = ElementManager.AssetGatherers;

			if( eligibleAssetGroups.Any() )
			{
				// A gatherer qualifies when its asset group id or its compatible asset type id is
				// in the set.
				gatherers = gatherers.Where( x => eligibleAssetGroups.Contains( x.AssetGroupId ) || eligibleAssetGroups.Contains(x.CompatibleAssetTypeUniqueId));
			}

			// Each gatherer's compatible type must be registered in ElementManager.Assets,
			// otherwise the dictionary lookup throws while the dialog is being constructed.
			ApplicableAssetGatherers = new ObservableCollection<PickableItem>( gatherers.Select( x => new PickableItem( assetFactories[ x.CompatibleAssetTypeUniqueId ], x ) ) );
		}

		void CreateEligibleItems( ITestSuite testSuite, ITestElement element, ICollection<Guid> eligibleAssetGroups )
		{
			// ToList never yields null, so the suite-wide fallback applies only when there is no
			// element.
			var assets = element != null ? element.GetAvailableAssets().ToList() : null;
			if( assets == null )
			{
				assets = testSuite.GetAllAssets().ToList();
			}

			IEnumerable<ITestAsset> eligible = assets;

			if( eligibleAssetGroups.Any() )
			{
				// Example: with the set {G}, an asset is listed if either its AssetGroupId or its
				// UniqueTypeId equals G.
				eligible = assets.Where( x => eligibleAssetGroups.Contains( x.AssetGroupId ) || eligibleAssetGroups.Contains( x.UniqueTypeId ) );
			}

			Items = new ObservableCollection<ITestAsset>( eligible );
		}

		public string SelectPrompt { get; private set; }

		void Delete()
		{
			// Removes the asset from the collection that owns it and from the visible list, then
			// clears the selection, which disables OK and Delete again.
			SelectedItem.OwningCollection.Remove(SelectedItem);
			Items.Remove(SelectedItem);
			SelectedItem = null;
		}

		void AddItemOk()
		{
			if( AddAndSelectAssetFromItem( SelectedItemType ) )
			{
				IsAddingItem = false;
			}
		}

		void AddItemCancel()
		{
			IsAddingItem = false;
		}

		void Add()
		{
			// With exactly one gatherer the chooser is skipped and the asset is created directly.
			// If creation yields nothing, the chooser opens anyway.
			if( ApplicableAssetGatherers.Count == 1 )
			{
				var item = ApplicableAssetGatherers.FirstOrDefault();
				if( AddAndSelectAssetFromItem( item ) )
				{
					return;
				}
			}
			IsAddingItem = true;
		}

		/// <summary>
		/// Creates a new asset of the gatherer's compatible type and selects it. Returns false when
		/// the item holds no gatherer or the factory returns null, so callers keep the current
		/// mode.
		/// </summary>
		bool AddAndSelectAssetFromItem( PickableItem item )
		{
			var gatherer = item?.Item as ITestAssetGatherer;

			if( gatherer != null )
			{
				var newAsset = ElementManager.CreateAsset( gatherer.CompatibleAssetTypeUniqueId );

				if( newAsset != null )
				{
					ITestAssetCollection owner = _testSuite.Assets;

					// The element's most specific asset collection owns the new asset when there
					// is one. Otherwise the suite's own asset collection does.
					var most = _element?.GetMostSpecificAssetCollection();
					if( most != null )
					{
						owner = most;
					}

					// The name is made unique within the owner before the asset joins it, and the
					// asset enters Items before it is selected so the selection is present in the
					// list.
					newAsset.AssignUniqueName( owner );
					Items.Add( newAsset );
					owner.Add( newAsset );
					SelectedItem = newAsset;
					return true;
				}
			}
			return false;
		}

		void SelectExistingAsset()
		{
			if( _element == null || !Items.Any() )
			{
				return;
			}

			var usedAssetIds = _element.GetUsedAssetUniqueIds().ToList();
			if( !usedAssetIds.Any() )
			{
				return;
			}

			// Auto-selects only when exactly one listed asset is among those the element already
			// uses. Example: used ids {A, B} with only A listed selects A; with both listed,
			// nothing is selected.
			var available = Items.Where( item => usedAssetIds.Any( assetId => assetId == item.UniqueId ) ).ToList();
			if( available.Count != 1 )
			{
				return;
			}

			SelectedItem = available[ 0 ];
		}

		public RelayCommand OkCommand { get; }
		public RelayCommand CancelCommand { get; private set; }
		public RelayCommand AddCommand { get; private set; }
		public RelayCommand DeleteCommand { get; private set; }

		public RelayCommand AddItemCancelCommand { get; private set; }
		public RelayCommand AddItemOkCommand { get; }
		public RelayCommand SelectExistingAssetCommand { get; private set; }

        bool? _dialogResult;

        [Localizable(false)]
        public bool? DialogResult
		{
			get
			{
				return _dialogResult;
			}
			private set
			{
				if( _dialogResult == value )
				{
					return;
				}
				_dialogResult = value;
				RaisePropertyChanged( "DialogResult" );
			}
		}

		void Cancel()
		{
			DialogResult = false;
		}

		void OK()
		{
            if (SelectedItem == null)
            {
                return;
            }

			// A blank name blocks acceptance before validation runs.
			if (string.IsNullOrWhiteSpace(SelectedItem.Name))
			{
				DialogProvider.ShowError(Strings.AssetPickerDialogViewModel_OK_No_name_entered,
					Strings.AssetPickerDialogViewModel_OK_Please_enter_a_name_for_this_asset);
				return;
			}

            // Validation runs against the suite's parameter provider, and its errors are shown one
            // per line. An invalid asset whose error list is empty still closes the dialog with
            // true.
            SelectedItem.Revalidate(_testSuite.CreateParameterProvider());
            if (!SelectedItem.IsValid && SelectedItem.ValidationErrors.Any())
            {
                DialogProvider.ShowError(Strings.AssetPickerDialogViewModel_OK_Please_correct_the_following_issues_,
                    SelectedItem.ValidationErrors.Aggregate((x, y) =>
                    {
                        return x + Environment.NewLine + y;
                    }));
                return;
            }	

			DialogResult = true;
		}
	}
}
