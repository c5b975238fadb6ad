/*
 * Keeps an editable list of headers for binding. One command adds a blank header and the other
 * removes a header once the user confirms through the dialog service. The headers live in a new
 * ObservableCollection built from the given list, so adding or removing here leaves that list
 * unchanged.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using GalaSoft.MvvmLight.Command;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Controls.ViewModel
{
    public class OAuthHeaderEditorViewModel : BaseViewModel
	{
		private readonly ITfDialogService _dialog;

		public OAuthHeaderEditorViewModel(List<Header> headers, ITfDialogService dialog)
		{
			this._dialog = dialog;

			this.AddHeaderCommand = new RelayCommand(this.AddHeader);
			this.RemoveHeaderCommand = new RelayCommand<Header>(this.RemoveHeader);

			this.Headers = new ObservableCollection<Header>(headers);
		}

		public ObservableCollection<Header> Headers { get; private set; }

		public RelayCommand AddHeaderCommand { get; private set; }

		public RelayCommand<Header> RemoveHeaderCommand { get; private set; }

		private void AddHeader()
		{
			this.Headers.Add(new Header());

			this.RaisePropertyChanged(() => this.Headers);
		}

		private void RemoveHeader(Header header)
		{
			if (header == null)
			{
				return;
			}

			// Only a Yes answer removes the header; No or closing the message leaves the
			// collection as it is.
			var result = this._dialog.ShowMessage("Are you sure you want to remove this header?", "Remove Header?", System.Windows.Forms.MessageBoxButtons.YesNo);
			if ( result != System.Windows.Forms.DialogResult.Yes)
			{
				return;
			}

			this.Headers.Remove(header);
			this.RaisePropertyChanged(() => this.Headers);
		}
	}
}
