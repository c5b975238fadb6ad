/*
 * Lets the user pick a JSON configuration file for a REST connection and then acts on that choice.
 * The file list comes from a directory read from the registry. If the current path is missing from
 * that list it is appended, and a placeholder entry is put first. A selection can also come from a
 * file dialog. Setting SelectedConfiguration through its setter raises change notification and
 * then loads the file. If the loaded configuration has parameters, it is sent as a
 * GetParameterValuesMessage through the default messenger. Errors are shown through the dialog
 * service rather than thrown.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.Win32;
using Newtonsoft.Json;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages;
using GarbeNix.TaskFactory.Models;
using GarbeNix.TaskFactory.Utility;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Rest.ViewModels
{
    /// <summary>
    /// ConfigurationFiles is never created in this class, and ChooseFile adds to whatever list has
    /// been assigned to it.
    /// </summary>
    public abstract class BaseRestViewModel : BaseViewModel
    {

        #region Fields

        ObservableCollection<ListItem> _configurationFiles;
        ITfDialogService _dialogService;
        ListItem _selectedConfiguration;

        #endregion

        /// <summary>
        /// Gets the command that lets the user choose a configuration file.
        /// </summary>
        /// <value>
        /// The choose file command.
        /// </value>
        public RelayCommand<string> ChooseFileCommand { get; private set; }

        /// <summary>
        /// Gets or sets the configuration file paths.
        /// </summary>
        /// <value>
        /// The configuration file paths.
        /// </value>
        public ObservableCollection<ListItem> ConfigurationFiles
        {
            get { return _configurationFiles; }
            set
            {
                _configurationFiles = value;
            }
        }

        /// <summary>
        /// Gets or sets the selected configuration.
        /// </summary>
        /// <value>
        /// The selected configuration.
        /// </value>
        public ListItem SelectedConfiguration
        {
            get { return _selectedConfiguration; }
            set
            {
                // if it's the same, then exit
                if (_selectedConfiguration == value) { return; }

                _selectedConfiguration = value;

                // Notification is raised before loading, so bindings show the new selection even
                // if loading then reports an error.
                RaisePropertyChanged(() => SelectedConfiguration);

                // The placeholder item has Value string.Empty, not null, so it passes this check
                // and LoadConfigurationFromFile returns early on the empty path.
                if (_selectedConfiguration != null && _selectedConfiguration.Value != null)
                {
                    LoadConfigurationFromFile(_selectedConfiguration.Value.ToString());
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseRestViewModel"/> class.
        /// </summary>
        /// <param name="dialogService">The dialog service.</param>
        public BaseRestViewModel(ITfDialogService dialogService)
        {
            _dialogService = dialogService;

            // Initialize commands
            ChooseFileCommand = new RelayCommand<string>(ChooseFile);
        }

        /// <summary>
        /// Example: a directory holding a.json and b.json, with currentFilePath D:\x\c.json, gives
        /// the placeholder, a, b and c, with c selected. The selected entry is written to the
        /// backing field directly, so no change notification is raised and the file is not loaded.
        /// </summary>
        protected IList<ListItem> LoadConfigFilesFromDirectory(string currentFilePath)
        {
            // The default empty string covers a missing value, and the null check covers a missing
            // key, for which Registry.GetValue returns null.
            string configFileDirectory = (Registry.GetValue(Constants.RegistryCacheKeyName, "WebApiConfigDirectory", "") ?? string.Empty).ToString();

            if (String.IsNullOrEmpty(configFileDirectory))
            {
                // With no directory set, the user is told and an empty list is returned, without
                // the placeholder.
                _dialogService.ShowMessage(Properties.Resources.CacheNotSet, Properties.Resources.SSISCacheNotFound);
                return new List<ListItem>();
            }

            // A configured directory that does not exist makes LoadConfigFiles throw
            // DirectoryNotFoundException, and it is not caught here.
            IList<ListItem> configFiles = LoadConfigFiles(configFileDirectory);

            if (!String.IsNullOrEmpty(currentFilePath))
            {
                // The comparison ignores case, so C:\Cfg\A.json matches c:\cfg\a.JSON.
                var selection = configFiles.FirstOrDefault(f => f.Value.ToString().Equals(currentFilePath, StringComparison.OrdinalIgnoreCase));

                // Cache does not contain this entry, so we must add it
                if (selection == null)
                {
                    selection = new ListItem(Path.GetFileNameWithoutExtension(currentFilePath), currentFilePath);
                    configFiles.Add(selection);
                }
                _selectedConfiguration = selection;
            }

            // The placeholder is inserted last so it stays at index 0 after any appended path.
            configFiles.Insert(0, new ListItem(Properties.Resources.ChooseConfigFile, string.Empty));

            return configFiles;
        }

        /// <summary>
        /// Further action follows only for configurations with at least one parameter. Others are
        /// loaded and then dropped without any message.
        /// </summary>
        protected void LoadConfigurationFromFile(string file)
        {

            try
            {
                if (String.IsNullOrEmpty(file))
                {
                    return;
                }

                RestConnectionConfiguration restConnectionConfiguration = RestConnectionConfigurationLoaderFactory
                    .GetLoader(RestConnectionType.MvvmFx)
                    .LoadConfiguration(file);

                if (restConnectionConfiguration.Parameters != null)
                {
                    if (restConnectionConfiguration.Parameters.Any())
                    {
                        try
                        {
                            // The message carries the whole configuration to whatever recipients
                            // are registered with the default messenger.
                            var parameterValues = new GetParameterValuesMessage(restConnectionConfiguration);
                            Messenger.Default.Send(parameterValues);
                            return;
                        }
                        catch (System.Reflection.TargetInvocationException ex)
                        {
                            // The inner exception's message is shown, not the wrapper's.
                            var inner = ex.InnerException;
                            DialogResult result = _dialogService.ShowMessage(
                                string.Format(CultureInfo.InvariantCulture, Properties.Resources.OAuthError2, inner.Message), Properties.Resources.OAuthError);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any other failure, whether from loading the file or from sending the message, is
                // shown as a parse error.
                DialogResult result = _dialogService.ShowMessage(ex.Message, Properties.Resources.CouldNotParseFile);
            }
        }

        private static IList<ListItem> LoadConfigFiles(string filePath)
        {
            if (!Directory.Exists(filePath))
            {
                throw new DirectoryNotFoundException(filePath);
            }

            // Only the top directory is searched. Each entry's text is the file name without
            // extension, and its value is the full path.
            return Directory.GetFiles(filePath, "*.json").Select(f => new ListItem(Path.GetFileNameWithoutExtension(f), f)).ToList();
        }

        /// <summary>
        /// obj is an existing path whose folder is where the dialog starts. Without it, the dialog
        /// opens in the user's Personal folder.
        /// </summary>
        private void ChooseFile(string obj)
        {
            string initialDir = Environment.GetFolderPath(Environment.SpecialFolder.Personal);

            if (!string.IsNullOrEmpty(obj))
            {
                initialDir = Path.GetDirectoryName(obj);
            }

            var file = _dialogService.OpenFileDialog("Choose Web Api Proxy Config File", initialDir, true);

            if (String.IsNullOrEmpty(file))
            {
                return;
            }

            // This uses the same case-insensitive lookup as on load, so a file already listed is
            // reused rather than added twice.
            var selection = ConfigurationFiles.FirstOrDefault(f => f.Value.ToString().Equals(file, StringComparison.OrdinalIgnoreCase));

            // Cache does not contain this entry, so we must add it
            if (selection == null)
            {
                selection = new ListItem(Path.GetFileNameWithoutExtension(file), file);
                ConfigurationFiles.Add(selection);
            }

            // Unlike in LoadConfigFilesFromDirectory, this is assigned through the property, so
            // the change is raised and the file is loaded.
            SelectedConfiguration = selection;
        }
    }
}
