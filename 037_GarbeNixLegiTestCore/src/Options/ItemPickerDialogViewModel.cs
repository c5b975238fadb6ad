/*
 * View model for a dialog that picks one PickableItem from a fixed list. The OK and Cancel
 * commands only set DialogResult to true or false and raise a change notification, which a bound
 * view can react to by closing; the chosen item is then read from SelectedItem.
 */
using System;
using GalaSoft.MvvmLight.Command;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;



namespace GarbeNix.LegiTest.Core.Options
{
	public class ItemPickerDialogViewModel : MessengerViewModel
	{
		private PickableItem _selectedItem;
		private bool? _dialogResult;

		public ItemPickerDialogViewModel( Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, System.Collections.Generic.IList<PickableItem> items, PickableItem selectedItem, string title )
			: base( token, dispatcher, dialogProvider )
		{
			if ( items == null )
			{
				throw new ArgumentNullException( "items" );
			}

			if ( String.IsNullOrWhiteSpace( title ) )
			{
				throw new ArgumentNullException( "title" );
			}

			Items = items;
			_selectedItem = selectedItem;
			Title = title;

		 
			// OK can execute only while SelectedItem is non-null, so a null initial selection
			// leaves it disabled until the user picks an item.
			OkCommand = new RelayCommand( OK, () => SelectedItem != null );
			CancelCommand = new RelayCommand( Cancel );
		}

		#region Properties

		public System.Collections.Generic.IList<PickableItem> Items { get; private set; }

		public string Title { get; private set; }

		#region SelectedItem Property

		private const string SelectedItemPropertyName = "SelectedItem";

		public PickableItem SelectedItem
		{
			get { return _selectedItem; }
			set
			{
				// Compares by reference, so an equal but distinct item still counts as a change
				// and raises PropertyChanged.
				if ( ReferenceEquals( _selectedItem, value ) ) 
				{ 
					return;
				}
				_selectedItem = value;			 
				RaisePropertyChanged( SelectedItemPropertyName );
			}
		}

		#endregion

		public RelayCommand OkCommand { get; private set; }

		public RelayCommand CancelCommand { get; private set; }


		#region DialogResult Property

		[System.ComponentModel.Localizable( false )]
		public bool? DialogResult
		{
			get
			{
				return _dialogResult;
			}
			private set
			{
				// Setting the same result twice raises no notification.
				if ( _dialogResult == value )
				{
					return;
				}
				_dialogResult = value;
				RaisePropertyChanged( "DialogResult" );
			}
		}
		#endregion		 
		#endregion

		#region Methods

		private void Cancel()
		{
			DialogResult = false;
		}

		private void OK()
		{
			DialogResult = true;
		}

		#endregion
	}
}   
