/*
 * An edit model for a list of XML namespace prefix and URI pairs, where the list is passed in by
 * the caller and changed in place. Prefix and Uri hold the entry being typed.
 * AddNewNamespaceCommand appends them as a new XmlNamespace and clears both fields for the next
 * entry. Deletion asks for confirmation through the injected dialog service before removing the
 * item. Property setters raise notifications only when the value changes.
 */
using System.Collections.ObjectModel;
using System.Windows.Forms;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;


namespace GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels
{
    public class XmlNamespacesControlViewModel : ViewModelBase
    {
        #region Private Fields

        private readonly ITfDialogService _dialogService;

        private ObservableCollection<XmlNamespace> _namespaces;
        private string _prefix;
        private string _uri;

        #endregion Private Fields

        #region Public Properties

        public ObservableCollection<XmlNamespace> Namespaces
        {
            get { return _namespaces; }
            set
            {
                // Compares by reference, so assigning the same collection instance raises no
                // notification.
                if (_namespaces == value)
                    return;

                _namespaces = value;
                RaisePropertyChanged("Namespaces");
            }
        }

        public string Prefix
        {
            get { return _prefix; }
            set
            {
                // String equality compares text, so setting the same text again raises nothing.
                if (_prefix == value)
                    return;

                _prefix = value;
                RaisePropertyChanged("Prefix");
            }
        }

        public string Uri
        {
            get { return _uri; }
            set
            {
                if (_uri == value)
                    return;

                _uri = value;
                RaisePropertyChanged("Uri");
            }
        }

        #endregion Public Properties

        #region Public Methods

        public RelayCommand AddNewNamespaceCommand { get; private set; }

        private void AddNewNamespace()
        {
            // Only null stops the add; empty strings pass this check, and after an add both fields
            // are set to empty rather than null.
            if (Prefix == null || Uri == null) return;

            // No check is made for an existing prefix or URI, so duplicate pairs can be added.
            Namespaces.Add(new XmlNamespace(Prefix, Uri));
            Prefix = string.Empty;
            Uri = string.Empty;
        }

        #endregion Public Methods

        #region Methods

        internal void DeleteNamespace(XmlNamespace ns)
        {
            if (ns == null) return;

            // The item is removed only when the user answers Yes; any other answer leaves the list
            // unchanged.
            if (_dialogService.ShowMessage("Are you sure you want to delete this namespace?",
                    "Delete Namespace?", MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                _namespaces.Remove(ns);
            }
        }
        #endregion Methods

        #region Constructors

        public XmlNamespacesControlViewModel(ITfDialogService dialogService,
            ObservableCollection<XmlNamespace> namespaces)
        {
            _dialogService = dialogService;
            _namespaces = namespaces;
            // The command is created once here with no can-execute predicate, so it is always
            // enabled.
            AddNewNamespaceCommand = new RelayCommand(AddNewNamespace);
        }

        #endregion Constructors
    }
}
