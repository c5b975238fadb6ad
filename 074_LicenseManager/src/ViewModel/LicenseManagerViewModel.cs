/*
 * Drives the license manager screen: Load makes sure the client license manager singleton exists,
 * then a background task reads every installed license, groups them into one LicenseBundleModel
 * per activation key and adds those to AvailableLicenses through Dispatch. Deactivation asks for
 * confirmation, deactivates the key on a background task and refetches on success, as does closing
 * the activation dialog. IsBusy is set before each background task and cleared through Dispatch in
 * its finally block, and errors are shown as exception dialogs.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Threading.Tasks;
using System.Windows;
using GalaSoft.MvvmLight.Command;
using LicenseManager.Models;
using LicenseManager.Properties;
using GarbeNix.Common.Helper;
using GarbeNix.Common.SoftSecure;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GarbeNix.UI.SoftSecure;

namespace LicenseManager.ViewModel
{
    public class LicenseManagerViewModel : MessengerViewModel
    {
        private bool _isBusy;

        public LicenseManagerViewModel( Guid viewModelToken, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider ) 
            : base(viewModelToken, dispatcher, dialogProvider)
        {
            AvailableLicenses = new ObservableCollection<LicenseBundleModel>();

            // Always executable, so activation is not blocked while busy.
            ShowActivationDialogCommand = new RelayCommand( ShowActivationDialog, () => true );
            DeactivateLicenseCommand = new RelayCommand<LicenseBundleModel>( DeactivateLicense );
        }

        public bool IsBusy
        {
            get
            {
                return _isBusy;
            }
            private set
            {
                // Unchanged values return early so no redundant IsBusy notification is raised.
                if ( _isBusy == value )
                {
                    return;
                }
                _isBusy = value;
                RaisePropertyChanged( "IsBusy" );
            }
        }

        public ObservableCollection<LicenseBundleModel> AvailableLicenses { get; private set; }
        
        public RelayCommand ShowActivationDialogCommand { get; private set; }
        public RelayCommand<LicenseBundleModel> DeactivateLicenseCommand { get; private set; }

        public void Load()
        {
            InitializeSoftSecure();
            IsBusy = true;
            Task.Factory.StartNew(FetchLicensesTask);
        }

        private void ShowActivationDialog()
        {
            var window = new SoftwareActivation( null );
            if ( Application.Current.MainWindow != null )
            {
                window.Owner = Application.Current.MainWindow;
            }
            // ShowDialog blocks until the activation window closes, so the refetch below runs
            // after it whatever the outcome.
            window.ShowDialog();

            Reload();
        }

        private void Reload()
        {
            // Cleared first so the refetched bundles replace the current ones rather than
            // duplicate them.
            AvailableLicenses.Clear();
            IsBusy = true;
            Task.Factory.StartNew(FetchLicensesTask);
        }

        private void FetchLicensesTask()
        {
            try
            {
                ReadOnlyCollection<LicenseDetails> licenses = ClientLicenseManager.Instance.GetAllLicenses();

                // Case-insensitive keys merge licenses whose keys differ only in letter case:
                // "ab12" then "AB12" yield one bundle keyed "ab12", holding two licenses.
                var licenseBundles = new Dictionary<string, LicenseBundleModel>( StringComparer.OrdinalIgnoreCase );
                foreach ( LicenseDetails license in licenses )
                {
                    LicenseBundleModel model;
                    if ( licenseBundles.TryGetValue(license.ActivationKey, out model) )
                    {
                        model.Licenses.Add( license );
                    }
                    else
                    {
                        model = new LicenseBundleModel( license );
                        licenseBundles[model.ActivationKey] = model;
                    }
                }

                // The collection is only filled through Dispatch, after grouping is complete.
                Dispatch( () => licenseBundles.Values.Each( AvailableLicenses.Add ) );
            }
            catch ( Exception ex )
            {
                Dispatch( () => DialogProvider.ShowException(ex, "fetching licenses", false, GetType().Assembly ) );
            }
            finally
            {
                // Runs on success and failure alike, so the busy flag is always cleared.
                Dispatch(() => IsBusy = false);
            }
        }

        private void DeactivateLicense( LicenseBundleModel license )
        {
            if ( license == null )
            {
                throw new ArgumentNullException("license");
            }

            string detail = string.Format( CultureInfo.CurrentCulture, Resources.LicenseManagerViewModel_DeactivateLicense_Are_you_sure_that_you_want_to_deactivate__0__, license.ActivationKey );
            // Nothing happens and IsBusy stays unchanged if the user answers no.
            if ( DialogProvider.ShowYesNo( DialogType.Warning, Resources.LicenseManagerViewModel_DeactivateLicense_Really_Deactivate_, detail ) )
            {
                IsBusy = true;
                Task.Factory.StartNew(() => DeactivateLicenseTask(license));
            }
        }

        private void DeactivateLicenseTask( LicenseBundleModel licenseDetails)
        {
            try
            {
                // A false result neither reloads nor reports an error; only a true result triggers
                // Reload, which clears the list and starts a new fetch.
                if ( ClientLicenseManager.Instance.Deactivate(new HashedKey(licenseDetails.ActivationKey) ) )
                {
                    Dispatch(Reload);
                }
            }
            catch ( Exception ex )
            {
                Dispatch( () => DialogProvider.ShowException(ex, "deactivating license", false, GetType().Assembly ) );
            }
            finally
            {
                Dispatch(() => IsBusy = false);
            }
        }

        private static void InitializeSoftSecure()
        {
            // Creates the singleton only if none exists yet, so repeated Load calls reuse it.
            if ( !ClientLicenseManager.IsInitialized )
            {
                ClientLicenseManager.CreateInstance( new GarbeNixSoftSecureConstants(), true );
            }
        }
    }
}
