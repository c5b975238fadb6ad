using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using GarbeNix.Common.Parameterization;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.Sql.ViewModels
{
    /// <summary>
    /// viewmodel for parameter selection
    /// </summary>
    public class ParameterSelectorViewModel : AlsavioViewModelBase
    {
        /// <summary>
        /// The type is a view model for picking one parameter from those the provider defines; the
        /// chosen parameter is checked by the validator passed in.
        /// </summary>
        private readonly IDispatcher _dispatcher;
        private readonly IParameterizationProvider _parameterizationProvider;
        private readonly Func<IParameter, bool> _validator;
        private string _busyMessage;
        private bool _isBusy;
        private bool _isSelectionValid;
        private string _message;
        private string _noParametersMessage;
        private IParameter _selectedParameter;
        private string _validationMessage;

        /// <summary>
        /// Initializes a new instance of the <see cref="ParameterSelectorViewModel"/> class.
        /// </summary>
        /// <param name="message">The message to display to the user.</param>
        /// <param name="parameterizationProvider">The parameterization provider.</param>
        /// <param name="validator">The validator.</param>
        /// <param name="dispatcher">The dispatcher.</param>
        public ParameterSelectorViewModel(string message, IParameterizationProvider parameterizationProvider,
            Func<IParameter, bool> validator, IDispatcher dispatcher) : this(message, parameterizationProvider, validator, dispatcher, Properties.Strings.ParameterSelectorViewModel_ParameterSelectorViewModel_There_are_no_parameters_defined__You_must_define_some_parameters_before_you_can_select_one_)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ParameterSelectorViewModel"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="parameterizationProvider">The parameterization provider.</param>
        /// <param name="validator">The validator.</param>
        /// <param name="dispatcher">The dispatcher.</param>
        /// <param name="noParametersMessage">The no parameters message.</param>
        public ParameterSelectorViewModel(string message, IParameterizationProvider parameterizationProvider,
            Func<IParameter, bool> validator, IDispatcher dispatcher, string noParametersMessage)
        {
            // Only these four arguments are checked; noParametersMessage may be null and is stored
            // as given.
            if (message == null)
            {
                throw new ArgumentNullException("message");
            }

            if (parameterizationProvider == null)
            {
                throw new ArgumentNullException("parameterizationProvider");
            }

            if (validator == null)
            {
                throw new ArgumentNullException("validator");
            }

            if (dispatcher == null)
            {
                throw new ArgumentNullException("dispatcher");
            }

            _message = message;
            _parameterizationProvider = parameterizationProvider;
            _validator = validator;
            _dispatcher = dispatcher;
            _noParametersMessage = noParametersMessage;
            // ParameterList is created once and only ever appended to, so bindings can keep this
            // same instance for the life of the view model.
            ParameterList = new ObservableCollection<IParameter>();
        }

        /// <summary>
        /// Gets or sets the busy message.
        /// </summary>
        /// <value>
        /// The busy message.
        /// </value>
        public string BusyMessage
        {
            get
            {
                return _busyMessage;
            }

            set
            {
                if (_busyMessage == value)
                {
                    return;
                }

                _busyMessage = value;
                RaisePropertyChanged("BusyMessage");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is busy.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is busy; otherwise, <c>false</c>.
        /// </value>
        public bool IsBusy
        {
            get
            {
                return _isBusy;
            }

            set
            {
                if (_isBusy == value)
                {
                    return;
                }

                _isBusy = value;
                RaisePropertyChanged("IsBusy");
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is selection valid.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is selection valid; otherwise, <c>false</c>.
        /// </value>
        public bool IsSelectionValid
        {
            get
            {
                return _isSelectionValid;
            }

            private set
            {
                if (_isSelectionValid == value)
                {
                    return;
                }

                _isSelectionValid = value;
                RaisePropertyChanged("IsSelectionValid");
            }
        }

        /// <summary>
        /// Gets or sets the message.
        /// </summary>
        /// <value>
        /// The message.
        /// </value>
        public string Message
        {
            get
            {
                return _message;
            }

            set
            {
                if (_message == value)
                {
                    return;
                }

                _message = value;
                RaisePropertyChanged("Message");
            }
        }

        /// <summary>
        /// Gets or sets the no parameters message.
        /// </summary>
        /// <value>
        /// The no parameters message.
        /// </value>
        public string NoParametersMessage
        {
            get
            {
                return _noParametersMessage;
            }

            set
            {
                if (_noParametersMessage == value)
                {
                    return;
                }

                _noParametersMessage = value;
                RaisePropertyChanged("NoParametersMessage");
            }
        }

        /// <summary>
        /// Gets the parameter list.
        /// </summary>
        /// <value>
        /// The parameter list.
        /// </value>
        public ObservableCollection<IParameter> ParameterList
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets or sets the selected parameter.
        /// </summary>
        /// <value>
        /// The selected parameter.
        /// </value>
        public IParameter SelectedParameter
        {
            get
            {
                return _selectedParameter;
            }

            set
            {
                // Reference equality: picking the same object again raises nothing and does not
                // revalidate.
                if (_selectedParameter == value)
                {
                    return;
                }

                _selectedParameter = value;
                RaisePropertyChanged("SelectedParameter");
                // Every new selection is validated, including a change to null, in which case the
                // validator is called with null.
                ValidateSelection();
            }
        }

        /// <summary>
        /// Gets or sets the validation message.
        /// </summary>
        /// <value>
        /// The validation message.
        /// </value>
        public string ValidationMessage
        {
            get
            {
                return _validationMessage;
            }

            set
            {
                if (_validationMessage == value)
                {
                    return;
                }

                _validationMessage = value;
                RaisePropertyChanged("ValidationMessage");
            }
        }

        /// <summary>
        /// Loads the parameters.
        /// </summary>
        public void Load()
        {
            // Busy is set on the calling thread before the task starts, so the view shows the busy
            // message at once. Load does not clear ParameterList, so each call appends the
            // provider's parameters again.
            IsBusy = true;
            BusyMessage = Properties.Strings.ParameterSelectorViewModel_Load_Loading___;
            Task.Factory.StartNew(LoadParametersTask);
        }

        /// <summary>
        /// Loads the parameters task.
        /// </summary>
        private void LoadParametersTask()
        {
            try
            {
                _dispatcher.Invoke(() =>
                {
                    // The provider is enumerated inside the dispatcher call, so both the read and
                    // the ObservableCollection changes run on the dispatcher thread. ToList takes
                    // a snapshot before any item is added.
                    foreach (var parameter in _parameterizationProvider.Parameters.ToList())
                    {
                        ParameterList.Add(parameter);
                    }
                });
            }
            finally
            {
                // This is in finally so busy is cleared even if enumerating the provider throws.
                _dispatcher.Invoke(() =>
                {
                    IsBusy = false;
                });
            }
        }

        /// <summary>
        /// Validates the selection.
        /// </summary>
        private void ValidateSelection()
        {
            // IsBusy is shared with Load, so whichever task finishes first clears it while the
            // other may still be running.
            IsBusy = true;
            BusyMessage = Properties.Strings.ParameterSelectorViewModel_ValidateSelection_Validating_selection___;
            Task.Factory.StartNew(ValidateSelectionTask);
        }

        /// <summary>
        /// Validates the selection task.
        /// </summary>
        private void ValidateSelectionTask()
        {
            try
            {
                _dispatcher.Invoke(() =>
                {
                    // IsSelectionValid is set before the message, because the message is chosen
                    // from the value just stored.
                    IsSelectionValid = _validator(SelectedParameter);
                    ValidationMessage = IsSelectionValid ? string.Empty : Properties.Strings.ParameterSelectorViewModel_ValidateSelectionTask_Invalid_selection_;
                });
            }
            finally
            {
                _dispatcher.Invoke(() =>
                {
                    IsBusy = false;
                });
            }
        }
    }
}
