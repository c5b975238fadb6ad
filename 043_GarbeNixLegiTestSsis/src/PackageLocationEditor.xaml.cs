/*
 * Edits a package reference asset in a WPF view whose data context is a view model built in the
 * constructor. Changes to the view model's selection, file path, connection string or source
 * properties become commit requests to the host editor. Setting an asset hands it to the view
 * model. A browse handler copies the connection string of a connection asset picked from the suite
 * into the view model.
 */
using System;
using System.ComponentModel;
using System.Windows;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Ssis.Properties;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Ssis
{
    public partial class PackageLocationEditor
    {
        public PackageLocationEditor(ITestSuite suite, ISsisSourceProvider sourceProvider)
            : base(suite)
        {
            InitializeComponent();

            // create the view model
            DataContext = ViewModel = new PackageLocationEditorViewModel(
                    Guid.NewGuid(),
                    new DispatcherWrapper(Dispatcher),
                    VsDialogProviderFactory.CreateDialogProvider(this,
                    Strings.PackageLocationEditor_PackageLocationEditor_Package_Reference),
                    sourceProvider
                    );

            ViewModel.PropertyChanged += ViewModelOnPropertyChanged;
        }

        #region event handling

        private void ViewModelOnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            // Names are matched as literal strings, so renaming one of these view model properties
            // silently stops its commit requests.
            if (propertyChangedEventArgs.PropertyName == "SelectedItem"
                || propertyChangedEventArgs.PropertyName == "FilePath"
                || propertyChangedEventArgs.PropertyName == "ConnectionString"
                || propertyChangedEventArgs.PropertyName == "Source")
            {
                RaiseCommitRequired();
            }
        }
        
        #endregion

        #region Properties

        public PackageLocationEditorViewModel ViewModel
        {
            get; private set;
        }

        #endregion

        #region AssetEditor implementation

        protected override void CommitTypedAsset()
        {
            
        }

        protected override void SetTypedAsset(PackageReferenceAsset asset)
        {
            ViewModel.SetAsset(asset);
        }

        #endregion

        #region Event Handling

        private void BrowseForConnectionStringAsset(object sender, RoutedEventArgs e)
        {
            ITestAsset testAsset;
            // The picker only offers the Connections group; when it returns false, the view model
            // is left unchanged.
            if (TestAssetPickerOptionEditor.PickAsset(Suite, null,
                "the connection", new[] { CoreAssetGroups.Connections }, out testAsset))
            {
                // The as-cast skips a picked asset that is not a ConnectionAsset instead of
                // throwing.
                var selectedAsset = testAsset as ConnectionAsset;
                if (selectedAsset != null)
                {
                    ViewModel.SetConnectionStringProperties(selectedAsset.ConnectionString);
                }
            }
        }

        #endregion
    }
}
