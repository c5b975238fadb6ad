using System;
using System.Linq;
using System.Security;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssas.Messages;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.CarbonFramework.UI;
using GarbeNix.UI.Sql.ViewModels;
using GarbeNix.Common.Wrappers;
using GarbeNix.Common.Providers.Ssas.Helpers;
using GarbeNix.UI.Sql.Enums;

namespace GarbeNix.Common.Providers.Ssas.ViewModels
{

	/// <summary>
	/// SSAS Carbon provider editor view model.
	/// </summary>
	public class SsasEditorViewModel : AlsavioViewModelBase
	{
		/// <summary>
		/// Read again on every load and commit to decide whether the location and credential
		/// options exist for this server version.
		/// </summary>
		private readonly ISsasSourceProvider _sourceProvider;
		private string _server;
		private StringOption _serverNameOption;
		private string _username;
		private StringOption _usernameOption;
		private SecureString _password;
		private SecureStringOption _passwordOption;
		private Ssas2016LocationType _ssasLocation;
		private EnumOption<Ssas2016LocationType> _ssasLocationOption;
		private bool _integratedAuthenticationChecked;
		private BoolOption _integratedAuthenticationCheckedOption;

		/// <summary>
		/// Gets or sets the filter configuration.
		/// </summary>
		/// <value>The filter configuration.</value>
		public FilterProviderOption FilterProviderOption
		{
			get;
			set;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SsasEditorViewModel"/> class.
		/// </summary>
		/// <param name="sourceProvider">The source provider.</param>
		/// <exception cref="System.ArgumentNullException">sourceProvider</exception>
		public SsasEditorViewModel(SsasSourceProviderBase sourceProvider)
		{
			if (sourceProvider == null)
			{
				throw new ArgumentNullException("sourceProvider");
			}

			TypeCheckedCommand = new RelayCommand<Ssas2016LocationType>(OnTypeChecked);
			EditFilterCommand = new RelayCommand(EditFilter);
			// Registered under InstanceId, so only messages sent with this view model's own token
			// reach it, not those of other open editors.
			Messenger.Default.Register<LocationSelectedMessage>(this, InstanceId, SsasLocationSelected);
			_sourceProvider = sourceProvider;
			// Read once at construction; later changes on the provider do not re-enable or disable
			// the Azure button.
			AzureAvailable = _sourceProvider.IsAzureAvailable;
		}

		/// <summary>
		/// Called when [ssas location selected].
		/// </summary>
		/// <param name="message">The message.</param>
		private void SsasLocationSelected(LocationSelectedMessage message)
		{
			if (message == null)
			{
				return;
			}
			OnTypeChecked(message.Type);
		}

		/// <summary>
		/// Gets the type checked command.
		/// </summary>
		/// <value>The type checked command.</value>
		public RelayCommand<Ssas2016LocationType> TypeCheckedCommand
		{
			get;
			private set;
		}

		/// <summary>
		/// Gets the edit filter command.
		/// </summary>
		/// <value>The edit filter command.</value>
		public RelayCommand EditFilterCommand
		{
			get;
			private set;
		}

		/// <summary>
		/// Gets or sets the name of the server.
		/// </summary>
		/// <value>The name of the server.</value>
		public string Server
		{
			get
			{
				return _server;
			}
			set
			{
				if (_server == value)
				{
					return;
				}

				_server = value;
				RaisePropertyChanged("Server");
			}
		}

		/// <summary>
		/// Gets or sets the username.
		/// </summary>
		/// <value>The username.</value>
		public string Username
		{
			get
			{
				return _username;
			}
			set
			{
				if (_username == value)
				{
					return;
				}

				_username = value;
				RaisePropertyChanged("Username");
			}
		}

		/// <summary>
		/// Gets or sets the password.
		/// </summary>
		/// <value>The password.</value>
		public SecureString Password
		{
			get
			{
				return _password;
			}
			set
			{
				// Reference comparison: a new SecureString with the same characters still counts
				// as a change.
				if (_password == value)
				{
					return;
				}

				_password = value;
				RaisePropertyChanged("Password");
			}
		}

		/// <summary>
		/// Gets or sets the type of the ssas location.
		/// </summary>
		/// <value>The type of the ssas location.</value>
		public Ssas2016LocationType SsasLocation
		{
			get
			{
				return _ssasLocation;
			}
			set
			{
				if (_ssasLocation == value)
				{
					return;
				}

				_ssasLocation = value;
				RaisePropertyChanged("SsasLocation");
			}
		}

		/// <summary>
		/// Gets or sets whether the user has selected integrated authentication option.
		/// </summary>
		/// <value>Whether the integrated authentication option is selected.</value>
		public bool IntegratedAuthenticationChecked
		{
			get
			{
				return _integratedAuthenticationChecked;
			}
			set
			{
				if (_integratedAuthenticationChecked == value)
				{
					return;
				}

				_integratedAuthenticationChecked = value;
				RaisePropertyChanged("IntegratedAuthenticationChecked");
			}
		}

        /// <summary>
        /// Gets a value indicating whether azure analysis services are available.
        /// </summary>
        /// <value>
        ///   <c>true</c> if [azure available]; otherwise, <c>false</c>.
        /// </value>
        public bool AzureAvailable { get; private set; }

		/// <summary>
		/// Called when [type check changed].
		/// </summary>
		/// <param name="type">The type.</param>
		private void OnTypeChecked(Ssas2016LocationType type)
		{
			SsasLocation = type;
		}

		/// <summary>
		/// Edits the filter.
		/// </summary>
		private void EditFilter()
		{
			_sourceProvider.EditFilter.Raise();
		}

		/// <summary>
		/// Sets the editable parameters.
		/// </summary>
		/// <param name="editableParameters">The editable parameters.</param>
		public void SetEditableParameters(IOptionGroup editableParameters)
		{
			/* Resolve option pointers */
			FilterProviderOption = editableParameters != null ? editableParameters.OfType<FilterProviderOption>().FirstOrDefault() : null;
			// Options are found by their ElementName, so renaming "Server" or the other names
			// below breaks loading with an InvalidOperationException.
			_serverNameOption = editableParameters != null ? editableParameters.OfType<StringOption>().FirstOrDefault(x => x.ElementName == "Server") : null;

			if (_serverNameOption == null || FilterProviderOption == null)
			{
				throw new InvalidOperationException("Editable parameters set from option group without expected parameters.");
			}
			// SQL Server 2012 providers have only server and filter options; every other version
			// must also supply location, username, password and integrated authentication.
			if(_sourceProvider.ServerVersion != Common.Enums.SqlServerVersion.Sql2012)
			{
				_ssasLocationOption = editableParameters != null ? editableParameters.OfType<EnumOption<Ssas2016LocationType>>().FirstOrDefault(x => x.ElementName == "SsasLocation") : null;
				_usernameOption = editableParameters != null ? editableParameters.OfType<StringOption>().FirstOrDefault(x => x.ElementName == "Username") : null;
				_passwordOption = editableParameters != null ? editableParameters.OfType<SecureStringOption>().FirstOrDefault(x => x.ElementName == "Password") : null;
				_integratedAuthenticationCheckedOption = editableParameters != null ? editableParameters.OfType<BoolOption>().FirstOrDefault(x => x.ElementName == "IntegratedAuthenticationChecked") : null;

				if (_usernameOption == null || _passwordOption == null || _integratedAuthenticationCheckedOption == null || _ssasLocationOption == null)
				{
					throw new InvalidOperationException("Editable parameters set from option group without expected parameters.");
				}

				/* Save the option values */
				Username = (_usernameOption.Value = _usernameOption.DirtyValue);
				Password = (_passwordOption.Value = _passwordOption.DirtyValue);
				IntegratedAuthenticationChecked = (_integratedAuthenticationCheckedOption.Value = _integratedAuthenticationCheckedOption.DirtyValue);
				SsasLocation = (_ssasLocationOption.Value = _ssasLocationOption.DirtyValue);
			}
			else
			{
				// Without a location option the editor is fixed to on-premises.
				SsasLocation = Ssas2016LocationType.OnPremises;
			}

			Server = (_serverNameOption.Value = _serverNameOption.DirtyValue);

			/* Pass the location type, so no need for consuming location control to fire its type selected event */
			Messenger.Default.Send(new LocationSelectedMessage(SsasLocation), InstanceId);
		}

		/// <summary>
		/// Validates for commit.
		/// </summary>
		/// <returns>ValidationResult runnin pre-save-checks.</returns>
		public ValidationResult ValidateForCommit()
		{
			// Only location, server, username and the integrated flag are checked; the password is
			// never passed to validation.
			var validationResult = ParameterHelper.Validate(SsasLocation, Server, Username, IntegratedAuthenticationChecked);
			if (!validationResult.IsValid)
			{
				// On failure no option is touched, so the stored values stay as they were before
				// the edit.
				return validationResult;
			}

			/* Save values */
			_serverNameOption.Value = _serverNameOption.DirtyValue = Server;
			// Commits the filter that the filter editor left in DirtyValue.
			FilterProviderOption.Value = FilterProviderOption.DirtyValue;
			
			// Must match the version check in SetEditableParameters; for SQL Server 2012 these
			// option fields were never resolved and are null.
			if(_sourceProvider.ServerVersion != Common.Enums.SqlServerVersion.Sql2012)
			{
				_ssasLocationOption.Value = _ssasLocationOption.DirtyValue = SsasLocation;
				_usernameOption.Value = _usernameOption.DirtyValue = Username;
				_passwordOption.Value = _passwordOption.DirtyValue = Password;
				_integratedAuthenticationCheckedOption.Value = _integratedAuthenticationCheckedOption.DirtyValue = IntegratedAuthenticationChecked;
			}

			return validationResult;
		}
	}
}
