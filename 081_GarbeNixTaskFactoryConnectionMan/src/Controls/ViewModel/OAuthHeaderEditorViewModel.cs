using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using System.Collections.ObjectModel;
using System.Windows.Forms;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Controls.ViewModel
{
    using System.Collections.Generic;
    using System.Linq;
    using GarbeNix.Common.Wrappers;


    /// <summary>
    /// A view model containing properties and commands for editing a collection of headers.
    /// </summary>
    public class OAuthHeaderEditorViewModel : BaseViewModel
    {
        private readonly ITfDialogService _dialog;

        /// <summary>
        /// The list is copied into a new collection, so Add and Remove never change the caller's
        /// list. A null list throws.
        /// </summary>
        public OAuthHeaderEditorViewModel(List<Header> headers, ITfDialogService dialog)
        {
            // Must not be null, because RemoveHeader uses it to confirm.
            this._dialog = dialog;
            
            this.AddHeaderCommand = new RelayCommand(this.AddHeader);
            this.RemoveHeaderCommand = new RelayCommand<Header>(this.RemoveHeader);

            this.Headers = new ObservableCollection<Header>(headers);
        }

        public ObservableCollection<Header> Headers { get; private set; }

        /// <summary>
        /// A command to add a new header to the headers collection.
        /// </summary>
        public RelayCommand AddHeaderCommand { get; private set; }

        /// <summary>
        /// A command to remove a header from the headers collection.
        /// </summary>
        public RelayCommand<Header> RemoveHeaderCommand { get; private set; }

        private void AddHeader()
        {
            // The new row starts with default Name and Value. Duplicate names are not rejected.
            Headers.Add(new Header());
            RaisePropertyChanged(() => this.Headers);
        }

        private void RemoveHeader(Header header)
        {
            // The Remove button passes the grid's SelectedItem, which is null when no row is
            // selected.
            if (header == null)
                return;

            var result = _dialog.ShowMessage("Are you sure you want to remove this header?", "Remove Header?",
                MessageBoxButtons.YesNo);

            // Any answer other than Yes keeps the header.
            if (result != DialogResult.Yes)
                return;

            Headers.Remove(header);
            RaisePropertyChanged(() => this.Headers);
        }
    }
}
