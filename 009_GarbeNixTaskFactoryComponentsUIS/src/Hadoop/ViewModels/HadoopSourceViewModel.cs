/*
 * Backs the Hadoop source editor. The constructor reads the saved "File Type", "File Name" and
 * "HADOOPCONNECTION" connection id from the component metadata. It lists the package's connection
 * managers of type "HadoopConnectionManagerTF" and picks a format settings view model for the file
 * type. The form binds to the properties below. Choosing the create-new entry asks the designer's
 * connection service for a new connection. Save validates the form, writes the file name, type and
 * connection back to the metadata, lets the format settings save themselves, then raises
 * RequestClose.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.ViewModels;
using GarbeNix.TaskFactory.ConnectionManagers;

using Microsoft.SqlServer.Dts.Runtime.Design;

using System.IO;
using System.Windows.Forms;
using System.ComponentModel;
using GarbeNix.TaskFactory.Components.Sources.Hadoop;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Hadoop.ViewModels
{
    public class HadoopSourceViewModel : TfViewModelBase
    {
        #region Fields
        private readonly IDTSComponentMetaData100 _metaData;
        private readonly ITfDialogService _dialogService;
        private readonly IServiceProvider _serviceProvider;
        private readonly IDTSOutput100 _output;
        private string _fileName = String.Empty;
        private readonly Connections _connections;
        /// <summary>
        /// Wrappers for the connection managers offered in the selector. Newly created ones are
        /// appended here and exposed through HadoopConnectionManagers.
        /// </summary>
        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;
        private List<ListItem> _fileTypes;
        private ConnectionManagerWrapper _selectedConnectionManager;
        /// <summary>
        /// Index of the output in OutputCollection that this editor and the delimited format
        /// settings work on.
        /// </summary>
        private const int UnpackedOutputIndex = 0;
        private HadoopSource.FileTypeEnum _fileType;
        private IFormatSettings _settingsViewModel;
        /// <summary>
        /// True only while CreateConnectionManager runs. The SelectedConnectionManager setter
        /// ignores assignments during that time.
        /// </summary>
        private bool isCreatingConnection;
        #endregion

        public HadoopSourceViewModel(IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider, ITfDialogService dialogService, Connections connections)
        {
            if (metaData == null) { throw new ArgumentNullException("metaData"); }
            if (dialogService == null) { throw new ArgumentNullException("dialogService"); }

            _metaData = metaData;
            _dialogService = dialogService;
            _serviceProvider = serviceProvider;
            _connections = connections;

            _output = _metaData.OutputCollection[UnpackedOutputIndex];

            _internalConnections = BuildConnectionManagersCollection(connections, "HadoopConnectionManagerTF");

            SaveCommand = new RelayCommand(Save);

            // The value 1 is passed as the fallback when the property is not read. The int is then
            // cast to FileTypeEnum without a range check.
            int fileType = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "File Type", 1);
            _fileName = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "File Name", string.Empty);
            _fileType = (HadoopSource.FileTypeEnum)fileType;
            // Only Delimited gets a settings view model. For any other type SettingsViewModel
            // stays null, and Validate and Save skip it.
            _settingsViewModel = GetFormatViewModel(_fileType);

            var selectedConnectionManagerId = MetadataHelpers.GetConnectionManagerID(_metaData, "HADOOPCONNECTION");
            // If no id is saved, or no listed wrapper has that id, the selection stays null, and
            // Validate reports that a connection manager is missing.
            if (!string.IsNullOrEmpty(selectedConnectionManagerId))
            {
                _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.ID == selectedConnectionManagerId);
            }
        }

        #region Commands
        #region SaveCommand

        public RelayCommand SaveCommand { get; internal set; }
        #endregion SaveCommand

        private RelayCommand _closeCommand;

        public event EventHandler RequestClose;

        public ICommand CloseCommand
        {
            get
            {
                // Created on first access and reused afterwards.
                return _closeCommand
                    ?? (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }

        public virtual void Close()
        {
            if (this.RequestClose != null)
                this.RequestClose(this, EventArgs.Empty);
        }

        public virtual bool CanClose()
        {
            return true;
        }

        #endregion Commands

        #region Load and Save

        /// <summary>
        /// Validates the form, message box displays if invalid
        /// </summary>
        /// <returns></returns>
        private string Validate()
        {
            // Gathers every problem rather than stopping at the first, one message per line. An
            // empty result means valid. For example, with no connection and no file name it
            // returns "Select a connection manager.\nEnter a filename.\n".
            string validationErrors = string.Empty;

            #region Connection Manager
            // The placeholder entry named "<Select Connection Manager>" counts as no selection.
            if (SelectedConnectionManager == null || SelectedConnectionManager.Name == "<Select Connection Manager>")
            {
                validationErrors += "Select a connection manager.\n";
            }

            #endregion Connection Manager

            if (string.IsNullOrEmpty(FileName))
            {
                validationErrors += "Enter a filename.\n";
            }

            // The format settings add their own messages to the same text.
            if (SettingsViewModel != null)
                validationErrors += SettingsViewModel.Validate();

            return validationErrors;
        }

        /// <summary>
        /// Saves the Component
        /// </summary>
        private void Save()
        {
            try
            {
                string validationErrors = Validate();
                // On any validation message nothing is written to the metadata, and the window
                // stays open.
                if (!string.IsNullOrEmpty(validationErrors))
                {
                    _dialogService.ShowMessage(validationErrors, "Validation Failed");
                    return;
                }

                _metaData.CustomPropertyCollection["File Name"].Value = FileName;                
                _metaData.CustomPropertyCollection["File Type"].Value = (int)FileType;
                // Reached only after validation, so SelectedConnectionManager is non-null here.
                SaveConnectionManager(SelectedConnectionManager.Connection, "HADOOPCONNECTION", _metaData);
                if (SettingsViewModel != null)
                    SettingsViewModel.Save();

                this.RequestClose(this, EventArgs.Empty);
            }
            catch (Exception ex)
            {
                // Any exception while saving is shown, and the window stays open because
                // RequestClose is not raised.
                _dialogService.ShowErrorMessage(ex.Message, "Error Occurred");
            }
        }

        #endregion Load and Save

        #region Helpers
        private IFormatSettings GetFormatViewModel(HadoopSource.FileTypeEnum fileType)
        {
            if (fileType == HadoopSource.FileTypeEnum.Delimited)
                return new DelimitedFormatSettingsViewModel(_metaData, _dialogService, UnpackedOutputIndex);
          
            return null;
        }
        #endregion Helpers

        #region Properties
        public IFormatSettings SettingsViewModel
        {
            get { return _settingsViewModel; }
            set
            {
                _settingsViewModel = value;
                RaisePropertyChanged("SettingsViewModel");
            }
        }
                
        /// <summary>
        /// Unlike the other settable properties, it raises no change notification.
        /// </summary>
        public string FileName
        {
            get { return _fileName; }
            set { _fileName = value; }
        }

        public ConnectionManagerWrapper SelectedConnectionManager
        {
            get { return _selectedConnectionManager; }
            set 
            {
                // Ignores assignments that arrive while a connection is being created, so a value
                // pushed back while the list changes cannot replace the result of
                // CreateConnectionManager.
                if (isCreatingConnection)
                {                    
                    return;
                }

                // Picking the entry named CreateNewConnectionManager selects the newly created
                // wrapper, or the placeholder entry if nothing was created.
                if (value.Name == CreateNewConnectionManager)
                {
                    _selectedConnectionManager = CreateConnectionManager();
                }
                else
                {
                    _selectedConnectionManager = value;
                }

                RaisePropertyChanged("SelectedConnectionManager");
            }
        }

        /// <summary>
        /// Asks the designer's IDtsConnectionService to create a "HadoopConnectionManagerTF"
        /// connection. The first connection returned is wrapped, added to the list and selected by
        /// its ID. If none is returned, the service is unavailable, or an exception occurs, the
        /// result is the "&lt;Select Connection Manager&gt;" entry, or null when the list has no
        /// such entry.
        /// </summary>
        private ConnectionManagerWrapper CreateConnectionManager()
        {
            try
            {
                isCreatingConnection = true;
                var connectionService = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;

                if (connectionService != null)
                {
                    var connections = connectionService.CreateConnection("HadoopConnectionManagerTF");

                    if ((connections != null) && (connections.Count > 0))
                    {
                        var cm = connections[0] as ConnectionManager;
                        _internalConnections.Add(new ConnectionManagerWrapper(cm));
                        RaisePropertyChanged("HadoopConnectionManagers");
                        return _internalConnections.FirstOrDefault(x => x.ID == cm.ID);
                    }

                    return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                }
            }
            catch (Exception ex)
            {
            }
            finally
            {
                // Runs on every path, so the selection setter is never left blocked.
                isCreatingConnection = false;
            }

            return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
        }

        public HadoopSource.FileTypeEnum FileType
        {
            get { return _fileType; }
            // Changing the type does not replace SettingsViewModel.
            set
            {
                _fileType = value;
                RaisePropertyChanged("FileType");
            }
        }

        public List<ListItem> FileTypes
        {
            // Built on first access and cached for later calls. Each FileTypeEnum value becomes
            // one item. Its text is the value's Description attribute if it has one, otherwise the
            // member name; for example, Delimited without a description shows "Delimited".
            get
            {
                if (_fileTypes != null)
                    return _fileTypes;

                var type = typeof(HadoopSource.FileTypeEnum);
                var result = new List<ListItem>();
                foreach (var item in Enum.GetValues(type))
                {
                    // Looks up the enum field with the same name as the value, to read attributes
                    // placed on that member.
                    var da = (DescriptionAttribute[])(item.GetType().GetField(item.ToString())).GetCustomAttributes(typeof(DescriptionAttribute), false);
                    string desc = string.Empty;

                    if (da.Length > 0)
                    {
                        desc = da[0].Description;
                    }
                    else
                    {
                        desc = Enum.GetName(type, item);
                    }
                    result.Add(new ListItem { Value = item, Text = desc });
                }

                _fileTypes = result;
                return _fileTypes;
            }
        }

        public ObservableCollection<ConnectionManagerWrapper> HadoopConnectionManagers
        {
            // Returns the same collection instance, so entries added by CreateConnectionManager
            // appear in the bound list.
            get { return _internalConnections; }
        }
        #endregion Properties
    }    
}
