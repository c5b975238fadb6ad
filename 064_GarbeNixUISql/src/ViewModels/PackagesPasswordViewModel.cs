/*
 * Backs a dialog that collects SSIS package versions and passwords. Packages arrive in a
 * PackagePasswordsLoadedMessage sent under this instance's InstanceId token, and OnLoaded refills
 * Packages and SqlServerVersions, then derives the password-column visibility, prompt and title
 * from them. The user can copy the first password to every package, and ValidatePackagesCommand
 * either posts a PackagePasswordsPostedMessage under the same token or raises
 * IsValidationMessageNeeded. Each setter with a backing field skips the change notification when
 * the value is unchanged.
 */
namespace GarbeNix.UI.Sql.ViewModels
{
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using GalaSoft.MvvmLight.Messaging;
    using GarbeNix.Common.Enums;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Messages;
    using GarbeNix.Common.Wrappers;
    using GarbeNix.UI.Sql.Properties;
    using System;
    using System.Collections.ObjectModel;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Input;

    public class PackagesPasswordViewModel : AlsavioViewModelBase
    {
        public const string IsBusyPropertyName = "IsBusy";
        
        public const string IsValidationMessageNeededPropertyName = "IsValidationMessageNeeded";
        
        private string _dialogTitle;
        
        private bool _isAllSqlVersionsKnown;
        
        private bool _isBusy;
        
        private bool _isPasswordColumnVisible;

        private bool _isValidationMessageNeeded;
        
        private string _promptMessage;

        public PackagesPasswordViewModel()
        {
            _dialogTitle = Strings.PackagePasswords;

            // The password column starts visible until a loaded message decides otherwise.
            _isPasswordColumnVisible = true;
            Packages = new ObservableCollection<FileSystemObject>();
            _promptMessage = Strings.PleaseProvidePackagePasswords;
            SqlServerVersions = new ObservableCollection<SqlServerVersion>();
            UseSamePasswordCommand = new RelayCommand(
                () =>
                {
                    // With no packages there is no first password to copy, so the command does
                    // nothing.
                    if (Packages.Count < 1)
                    {
                        return;
                    }

                    // The first row is the source, so rows holding a, b and c all end up holding
                    // a, overwriting whatever was typed below it.
                    var passwordForAll = Packages[0].Password;
                    Packages.Each(x => x.Password = passwordForAll);
                });

            ValidatePackagesCommand = new RelayCommand(
                () =>
                {
                    // Cleared first so a message left over from an earlier failed attempt
                    // disappears; on an empty list the command returns with the flag off and posts
                    // nothing.
                    IsValidationMessageNeeded = false;

                    if (Packages.Count < 1)
                    {
                        return;
                    }

                    var isAllPackagesValid = true;
                    Packages.Each(
                        x =>
                            {
                                // One package below Sql2005 fails the whole set, and the flag
                                // stays false for every package after it.
                                isAllPackagesValid = isAllPackagesValid && x.SqlServerVersion >= SqlServerVersion.Sql2005;
                            });
                    if (isAllPackagesValid)
                    {
                        // Sent with InstanceId as the token, so only recipients registered under
                        // this instance's token receive it.
                        Messenger.Default.Send(new PackagePasswordsPostedMessage(), InstanceId);
                        return;
                    }

                    IsValidationMessageNeeded = true;
                });
            // Registering under InstanceId means only load messages sent with this instance's
            // token reach OnLoaded.
            Messenger.Default.Register<PackagePasswordsLoadedMessage>(this, InstanceId, OnLoaded);
        }

        public string DialogTitle
        {
            get
            {
                return _dialogTitle;
            }

            internal set
            {
                if (_dialogTitle == value)
                {
                    return;
                }

                _dialogTitle = value;
                this.RaisePropertyChanged("DialogTitle");
            }
        }

        public bool IsAllSqlVersionsKnown
        {
            get
            {
                return _isAllSqlVersionsKnown;
            }

            set
            {
                if (_isAllSqlVersionsKnown == value)
                {
                    return;
                }

                _isAllSqlVersionsKnown = value;
                this.RaisePropertyChanged("IsAllSqlVersionsKnown");
            }
        }

        public bool IsBusy
        {
            get
            {
                return _isBusy;
            }

            internal set
            {
                if (_isBusy == value)
                {
                    return;
                }

                _isBusy = value;
                RaisePropertyChanged(IsBusyPropertyName);
            }
        }

        public bool IsPasswordColumnVisible
        {
            get
            {
                return _isPasswordColumnVisible;
            }

            internal set
            {
                if (_isPasswordColumnVisible == value)
                {
                    return;
                }

                _isPasswordColumnVisible = value;
                this.RaisePropertyChanged("IsPasswordColumnVisible");
            }
        }

        public bool IsValidationMessageNeeded
        {
            get
            {
                return _isValidationMessageNeeded;
            }

            set
            {
                if (_isValidationMessageNeeded == value)
                {
                    return;
                }

                _isValidationMessageNeeded = value;
                RaisePropertyChanged(IsValidationMessageNeededPropertyName);
            }
        }
        
        public ObservableCollection<FileSystemObject> Packages { get; private set; }

        public string PromptMessage
        {
            get
            {
                return _promptMessage;
            }

            internal set
            {
                if (_promptMessage == value)
                {
                    return;
                }

                _promptMessage = value;
                this.RaisePropertyChanged("PromptMessage");
            }
        }
        
        public ObservableCollection<SqlServerVersion> SqlServerVersions { get; private set; }

        public ICommand UseSamePasswordCommand { get; private set; }

        public ICommand ValidatePackagesCommand { get; private set; }

        private void OnLoaded(PackagePasswordsLoadedMessage message)
        {
            // The busy flag and both collections are reset before the null check, so a null
            // message leaves empty lists while the flags, prompt and title keep their previous
            // values.
            IsBusy = false;
            Packages.Clear();
            SqlServerVersions.Clear();
            if (message == null)
            {
                return;
            }
            // Either list may be null and then simply leaves its collection empty.
            message.AvailableSqlServerVersions?.Each(SqlServerVersions.Add);
            message.FileSystemObjects?.Each(Packages.Add);

            // All returns true on an empty list, so with no packages the versions count as known
            // and the password branch below is chosen.
            IsAllSqlVersionsKnown = Packages.All(x => x.IsSqlServerVersionKnown && x.SqlServerVersion >= SqlServerVersion.Sql2000);
            // The column is shown when any package uses one of the two password protection levels
            // or the level value -1.
            IsPasswordColumnVisible = Packages.Any(x => x.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptSensitiveWithPassword || x.PackageProtectionLevel == SsisPackageProtectionLevel.EncryptAllWithPassword || x.PackageProtectionLevel == ((SsisPackageProtectionLevel)(-1)));
            // With one package the password prompt reads "Provide a password for the following
            // package:", and with three it reads "Provide passwords for the following packages:".
            var article = Packages.Count == 1 ? "a " : string.Empty;
            var pluralPostfix = Packages.Count == 1 ? string.Empty : "s";
            // Unknown versions pick a version prompt, with passwords added when the column is
            // visible.
            if (!IsAllSqlVersionsKnown && IsPasswordColumnVisible)
            {
                PromptMessage = string.Format(
                    CultureInfo.CurrentCulture,
                    "Select the SSIS version and provide a password for the following package{0}:",
                    pluralPostfix);
                DialogTitle = "Package Versions and Passwords";
            }
            else if (!IsAllSqlVersionsKnown && !IsPasswordColumnVisible)
            {
                PromptMessage = string.Format(
                    CultureInfo.CurrentCulture,
                    "Select the SSIS version for the following package{0}:",
                    pluralPostfix);
                DialogTitle = "Package Versions";
            }
            else
            {
                // Reached whenever all versions are known, whatever the password column's
                // visibility, and it reuses the plural suffix for both words.
                PromptMessage = string.Format(
                    CultureInfo.CurrentCulture,
                    "Provide {0}password{1} for the following package{1}:",
                    article,
                    pluralPostfix);
                DialogTitle = "Package Passwords";
            }
        }
    }
}
