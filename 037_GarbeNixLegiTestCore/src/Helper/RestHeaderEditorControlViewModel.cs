/*
 * Backs an editor for REST request headers: it copies the given headers into an observable list
 * that a view binds to, and offers commands that append a placeholder header or remove a chosen
 * one after the user confirms through the dialog provider.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq.Expressions;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Rest;
using GarbeNix.UI.Dialog;

namespace GarbeNix.LegiTest.Core.Helper
{
    public class RestHeaderEditorControlViewModel : ViewModelBase
    {
        private readonly IExtendedDialogProvider _dialog;

        /// <summary>
        /// A null header sequence becomes an empty list, so Headers is never null; the
        /// ObservableCollection holds its own copy of the items, so adds and removes do not touch
        /// the caller's sequence.
        /// </summary>
        public RestHeaderEditorControlViewModel(IEnumerable<RestRequestHeader> headers, IExtendedDialogProvider dialog)
        {
            _dialog = dialog;

            AddHeaderCommand = new RelayCommand(AddHeader);
            RemoveHeaderCommand = new RelayCommand<RestRequestHeader>(RemoveHeader);

            if (headers == null)
            {
                headers = new List<RestRequestHeader>();
            }
            Headers = new ObservableCollection<RestRequestHeader>(headers);
        }

        public ObservableCollection<RestRequestHeader> Headers { get; }
        public RelayCommand AddHeaderCommand { get; private set; }
        public RelayCommand<RestRequestHeader> RemoveHeaderCommand { get; private set; }

        private void AddHeader()
        {
            // Each new header starts with a fixed placeholder name and value for the user to edit.
            Headers.Add(new RestRequestHeader("header", "value"));
            RaisePropertyChanged(() => Headers);
        }

        private void RemoveHeader(RestRequestHeader header)
        {
            if (header == null)
            {
                return;
            }

            // Answering no leaves Headers unchanged.
            if (!_dialog.ShowYesNo(DialogType.Question, "Remove Header?", "Are you sure you want to remove this header?"))
            {
                return;
            }

            Headers.Remove(header);
            RaisePropertyChanged(() => Headers);
        }
    }
}
