/*
 * Lets a user edit a LoadTabularFileAction: the constructor copies the action's data package file,
 * resource path and target resource key into fields, and builds a default key from the action name
 * when the action has none. Browsing for a JSON package file stores the file on the action. It
 * then reloads the resource paths listed in that package and keeps the previous path selected if
 * it is still present. Changes to the resource path and target key are written back to the action,
 * and edits raise CommitRequired so a listener can persist them. Package load failures are shown
 * as error dialogs instead of propagating.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using ActiproSoftware.Windows.Extensions;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.TabularData;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    using System.Diagnostics.CodeAnalysis;

    public class LoadTabularFileActionEditorViewModel : MessengerViewModel
    {
        /// <summary>
        /// Serves both as the property-change name for TargetResourceKey and as the suffix of the
        /// default key.
        /// </summary>
        private const string TargetResourceKeyPropertyName = "TargetResourceKey";
        private readonly IExtendedDialogProvider _dialogProvider;
        private readonly LoadTabularFileAction _action;

        private string _dataPackageFile;
        private string _resourcePath;
        private string _targetResourceKey;

        public LoadTabularFileActionEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, LoadTabularFileAction action)
            : base(token, dispatcher, dialogProvider)
        {
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            _dialogProvider = dialogProvider;
            _action = action;

            _resourcePath = _action.ResourcePath;
            _dataPackageFile = _action.DataPackageFile;
            // With the action named "Load Orders" and no key set, the key becomes
            // "Load_Orders_TargetResourceKey". This default stays only in the field until the
            // setter writes a different value to the action.
            _targetResourceKey = action.TargetResourceKey ?? string.Format(CultureInfo.InvariantCulture, "{0}_{1}", action.Name.Replace(' ', '_'), TargetResourceKeyPropertyName);

            ResourcePaths = new ObservableCollection<string>();

            // Seeds the list with the saved path so the current selection is shown before the
            // package is read; a blank path leaves the list empty.
            if (!string.IsNullOrWhiteSpace(_resourcePath))
            {
                ResourcePaths.Add(_resourcePath);
            }

            BrowseFileCommand = new RelayCommand(BrowseFile);
            GetResourcePathsCommand = new RelayCommand(GetResourcePaths);
        }

        private void BrowseFile()
        {
            string fileName;

            // A false result means the dialog was cancelled, so nothing changes.
            if (!FileHandler.GetOpenFileName(out fileName, "*", "Data Package Json|*.json|Json file (*.json)|*.json", "Select data package file", null, null))
                return;

            DataPackageFile = fileName;
            // The DataPackageFile setter does not write to the action, so the action is updated
            // explicitly here.
            _action.DataPackageFile = DataPackageFile;

            GetResourcePaths();

            CommitRequired.Raise(this);
        }

        private void GetResourcePaths()
        {
            if (string.IsNullOrWhiteSpace(_dataPackageFile))
            {
                return;
            }

            // Captured before the list is cleared so the same path can be re-selected after the
            // reload.
            var selected = _resourcePath;
            
            try
            {
                ResourcePaths.Clear();
                ResourcePaths.AddRange(GetDataFileResources(_dataPackageFile));
            }
            catch (SerializationException ex)
            {
                _dialogProvider.ShowError("Load Tabular Data File Failed", string.Format(CultureInfo.CurrentCulture, "Could not load the tabular data file. Error was '{0}'", ex.Message));
            }
            catch (InvalidDataException ex)
            {
                _dialogProvider.ShowError("Load Tabular Data File Failed", string.Format(CultureInfo.CurrentCulture, "Could not load the tabular data file. Error was '{0}'", ex.Message));
            }

            // The comparison ignores case. If the old path is not in the new package, or the load
            // failed and left the list empty, the selection becomes null.
            ResourcePath = ResourcePaths.FirstOrDefault(x => x.Equals(selected, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Turns a null package into an InvalidDataException so GetResourcePaths reports it in a
        /// dialog. Otherwise it returns each resource's Path, evaluated lazily.
        /// </summary>
        private static IEnumerable<string> GetDataFileResources(string fileName)
        {
            var package = TabularDataPackageHelper.GetPackageResources(fileName);

            if (package == null)
            {
                throw new InvalidDataException(string.Format(CultureInfo.CurrentCulture, "Could not load resources for file '{0}'. Verify this file is in the data package file format found here: {1}", fileName, Strings.LoadTabularFile_DataFormatUrl));
            }

            return package
                .Select(x => x.Path);
        }

        public RelayCommand BrowseFileCommand { get; private set; }

        public RelayCommand GetResourcePathsCommand { get; private set; }

        /// <summary>
        /// Raised after edits that the host should save.
        /// </summary>
        public event EventHandler<EventArgs> CommitRequired;

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        public ObservableCollection<string> ResourcePaths { get; set; }

        public string DataPackageFile
        {
            get
            {
                return _dataPackageFile;
            }

            set
            {
                if (_dataPackageFile == value)
                {
                    return;
                }

                // A value that already matches the action's stored file is ignored, even if the
                // field differs.
                if (_action.DataPackageFile == value)
                {
                    return;
                }

                _dataPackageFile = value;
                
                RaisePropertyChanged(() => DataPackageFile);

                CommitRequired.Raise(this);
            }
        }

        public string ResourcePath
        {
            get
            {
                return _resourcePath;
            }

            set
            {
                if (_resourcePath == value)
                {
                    return;
                }

                // Unlike DataPackageFile, a new path is also stored on the action.
                if (_action.ResourcePath == value)
                {
                    return;
                }

                _resourcePath = value;
                _action.ResourcePath = value;

                RaisePropertyChanged(() => ResourcePath);

                CommitRequired.Raise(this);
            }
        }

        public string TargetResourceKey
        {
            get
            {
                return _targetResourceKey;
            }

            set
            {
                if (_targetResourceKey == value)
                {
                    return;
                }
                
                _targetResourceKey = value;
                
                // The notification is raised before comparing with the action, so bindings refresh
                // even when no commit follows.
                RaisePropertyChanged(TargetResourceKeyPropertyName);

                if (_targetResourceKey == _action.TargetResourceKey)
                {
                    return;
                }

                _action.TargetResourceKey = _targetResourceKey;

                CommitRequired.Raise(this);
            }
        }
    }
}
