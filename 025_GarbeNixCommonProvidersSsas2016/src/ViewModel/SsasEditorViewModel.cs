/*
 * Holds the editable SSAS connection state (server, user name, password, location and
 * integrated-authentication flag) and moves it between properties and a group of option objects.
 * SetEditableParameters must run before ValidateForCommit, which dereferences the options it
 * finds. It copies each option's pending value into the option's Value and the matching property.
 * It then sends the location on the messenger under this instance's token, and the constructor's
 * subscription routes that back into SsasLocation. ValidateForCommit checks the properties and,
 * only when they are valid, writes them into both Value and DirtyValue of every option.
 */
namespace GarbeNix.Common.Providers.Ssas2016.ViewModel {
    using System;
    using System.Linq;
    using System.Security;

    using GalaSoft.MvvmLight.Command;
    using GalaSoft.MvvmLight.Messaging;

    using GarbeNix.Common.Options;
    using GarbeNix.Common.Providers.Ssas2016.Helpers;
    using GarbeNix.Common.Providers.Ssas2016.Messages;
    using GarbeNix.Common.Wrappers;
    using GarbeNix.CarbonFramework.UI;
    using GarbeNix.UI.Sql.Enums;
    using GarbeNix.UI.Sql.ViewModels;

    public class SsasEditorViewModel : AlsavioViewModelBase {
        /// <summary>
        /// Each bound property has a backing field and a paired option, from which it is loaded and
        /// to which it is written on commit.
        /// </summary>
        private string _server;
        private StringOption _serverNameOption;
        private string _username;
        private StringOption _usernameOption;
        private SecureString _password;
        private SecureStringOption _passwordOption;
        private Ssas2016LocationType _ssasLocation;
        private EnumOption<Ssas2016LocationType> _ssas2016LocationOption;
        private bool _integratedAuthenticationChecked;
        private BoolOption _integratedAuthenticationCheckedOption;

        /// <summary>
        /// Found by type alone, not by element name; the view's filter dialog sets its DirtyValue.
        /// </summary>
        public FilterProviderOption FilterProviderOption { get; set; }

        public SsasEditorViewModel() {
            // The command and the location message both end in OnTypeChecked, which only sets
            // SsasLocation.
            TypeCheckedCommand = new RelayCommand<Ssas2016LocationType>(OnTypeChecked);
            // InstanceId is the token, so only messages sent with the same token reach this
            // handler, as the one sent from SetEditableParameters is.
            Messenger.Default.Register<Ssas2016LocationSelectedMessage>(this, InstanceId, Ssas2016LocationSelected);
        }

        private void Ssas2016LocationSelected(Ssas2016LocationSelectedMessage message) {
            if(message == null) return;

            OnTypeChecked(message.Type);
        }

        public RelayCommand<Ssas2016LocationType> TypeCheckedCommand { get; private set; }

        public string Server {
            get { return _server; }

            set {
                // Each setter returns early on an equal value, so no change notification is
                // raised. For Password the comparison is by reference, because SecureString does
                // not overload ==.
                if(_server == value) return;

                _server = value;
                RaisePropertyChanged("Server");
            }
        }

        public string Username {
            get { return _username; }

            set {
                if(_username == value) return;

                _username = value;
                RaisePropertyChanged("Username");
            }
        }

        public SecureString Password {
            get { return _password; }

            set {
                if(_password == value) return;

                _password = value;
                RaisePropertyChanged("Password");
            }
        }

        public Ssas2016LocationType SsasLocation {
            get { return _ssasLocation; }

            set {
                if(_ssasLocation == value) return;

                _ssasLocation = value;
                RaisePropertyChanged("SsasLocation");
            }
        }

        public bool IntegratedAuthenticationChecked {
            get {
                return _integratedAuthenticationChecked;
            }

            set {
                if(_integratedAuthenticationChecked == value) return;
                _integratedAuthenticationChecked = value;
                RaisePropertyChanged("IntegratedAuthenticationChecked");
            }
        }

        private void OnTypeChecked(Ssas2016LocationType type) {
            SsasLocation = type;
        }

        public void SetEditableParameters(IOptionGroup editableParameters) {
            // A null group leaves every option null, which leads to the InvalidOperationException
            // below; when several options match, the first one wins.
            FilterProviderOption = editableParameters?.OfType<FilterProviderOption>().FirstOrDefault();
            _serverNameOption = editableParameters?.OfType<StringOption>().FirstOrDefault(x => x.ElementName == "Server");
            _usernameOption = editableParameters?.OfType<StringOption>().FirstOrDefault(x => x.ElementName == "Username");
            _passwordOption = editableParameters?.OfType<SecureStringOption>().FirstOrDefault(x => x.ElementName == "Password");
            _ssas2016LocationOption = editableParameters?.OfType<EnumOption<Ssas2016LocationType>>().FirstOrDefault(x => x.ElementName == "SsasLocation");
            _integratedAuthenticationCheckedOption = editableParameters?.OfType<BoolOption>().FirstOrDefault(x => x.ElementName == "IntegratedAuthenticationChecked");

            if(_serverNameOption == null || _usernameOption == null || _passwordOption == null || FilterProviderOption == null || _ssas2016LocationOption == null ||
               _integratedAuthenticationCheckedOption == null)
                throw new InvalidOperationException("Editable parameters set from option group without expected parameters.");

            // Each chained assignment copies the option's DirtyValue into its Value and then into
            // the property, replacing whatever Value held before.
            Server = _serverNameOption.Value = _serverNameOption.DirtyValue;
            Username = _usernameOption.Value = _usernameOption.DirtyValue;
            Password = _passwordOption.Value = _passwordOption.DirtyValue;
            SsasLocation = _ssas2016LocationOption.Value = _ssas2016LocationOption.DirtyValue;
            IntegratedAuthenticationChecked = _integratedAuthenticationCheckedOption.Value = _integratedAuthenticationCheckedOption.DirtyValue;

            // Sent after the properties are set, so the handler assigns an equal location and the
            // setter raises no second notification.
            Messenger.Default.Send(new Ssas2016LocationSelectedMessage(_ssas2016LocationOption.Value), InstanceId);
        }

        public ValidationResult ValidateForCommit() {
            // An invalid result returns before any option is written, so a failed commit leaves
            // every option as it was.
            ValidationResult validationResult = ParameterHelper.Validate(SsasLocation, Server, Username, IntegratedAuthenticationChecked);

            if(!validationResult.IsValid)
                return validationResult;

            _serverNameOption.Value = _serverNameOption.DirtyValue = Server;

            _ssas2016LocationOption.Value = _ssas2016LocationOption.DirtyValue = SsasLocation;

            // The filter has no property in this class, so its pending value set by the filter
            // dialog simply becomes its committed value.
            FilterProviderOption.Value = FilterProviderOption.DirtyValue;

            _usernameOption.Value = _usernameOption.DirtyValue = Username;

            _passwordOption.Value = _passwordOption.DirtyValue = Password;

            _integratedAuthenticationCheckedOption.Value = _integratedAuthenticationCheckedOption.DirtyValue = IntegratedAuthenticationChecked;

            return validationResult;
        }
    }
}
