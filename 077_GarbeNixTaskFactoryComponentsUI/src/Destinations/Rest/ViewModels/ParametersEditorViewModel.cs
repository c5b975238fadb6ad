/*
 * Turns a list of parameter names into editable name-value rows, each starting with an empty
 * value. The view model also exposes an OK command that raises RequestClose so the owning view can
 * close itself.
 */
using System.Collections.ObjectModel;
using System.Linq;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System.Collections.Generic;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Rest.ViewModels
{
    public class ParametersEditorViewModel : ViewModelBase
    {

        public IRestApiEndPoint _endpoint;
        readonly DialogService _dialog;

        /// <summary>
        /// The event starts with an empty delegate, so OK can raise it without a null check even
        /// when no view has subscribed.
        /// </summary>
        public event System.EventHandler RequestClose = delegate { };

        public ParametersEditorViewModel( IList<string> parameters, DialogService dialog )
        {
            _dialog = dialog;
            OKCommand = new RelayCommand(OK);
            // For example, the names "id" and "page" become two rows with empty values for the
            // grid to edit.
            Parameters = new ObservableCollection<Parameter>(parameters.Select(s => new Parameter(s, string.Empty)));
        }

        public ObservableCollection<Parameter> Parameters { get; private set; }

        public RelayCommand OKCommand { get; private set; }

        /// <summary>
        /// The OK command raises RequestClose and nothing more; the view decides what closing
        /// means.
        /// </summary>
        private void OK()
        {
            RequestClose(this, null);
        }

        /// <summary>
        /// Raises the <see cref="RequestClose" /> event.
        /// </summary>
        public virtual void Close()
        {
            if (RequestClose != null)
                RequestClose(this, null);
        }
    }

    /// <summary>
    /// Holds one name-value row bound to the editor. Both properties are settable so the edited
    /// Value can be read back.
    /// </summary>
    public class Parameter
    {
        public Parameter(string name, string value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; set; }
        public string Value { get; set; }
    }
}
