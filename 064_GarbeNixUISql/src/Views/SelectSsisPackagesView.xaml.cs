/*
 * Code-behind for a WPF user control that shows file system objects in a Telerik tree list view
 * and keeps their selection hierarchical. The constructor creates the view model and captures its
 * InstanceId as a Messenger token, so each control only hears messages sent for its own view
 * model. Requests from the view model to pick files, a SQL Server, a package store or a catalog
 * open a dialog here, and the result goes back as a posted message on the same token. The
 * selection handlers cascade changes. Selecting a parent selects its selectable children, and
 * removing an item unselects its parent. Children that load after their parent was selected are
 * selected too. Dependency properties expose the view model's flags and selection to the host.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data.SqlClient;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Input;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Enums;
using GarbeNix.Common.FileTypes;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Sql.Dialog;
using GarbeNix.UI.Sql.Messages;
using GarbeNix.UI.Sql.Properties;
using GarbeNix.UI.Sql.ViewModels;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Controls.TreeListView;
using MessageBox = System.Windows.MessageBox;

namespace GarbeNix.UI.Sql.Views
{
    public partial class SelectSsisPackagesView
    {
        #region Private Fields

        /// <summary>
        /// Parents being unselected as a side effect of removing one of their children within one
        /// SelectionChanged pass. While a parent is in this set, that pass neither unselects its
        /// children nor re-selects them.
        /// </summary>
        private readonly HashSet<FileSystemObject> _parentsToDeselect = new HashSet<FileSystemObject>();

        #endregion Private Fields

        #region Public Constructors

        public SelectSsisPackagesView()
        {
            // The theme is applied before InitializeComponent so the Telerik controls built from
            // the XAML are created under the Windows8 theme.
            if (!(StyleManager.ApplicationTheme is Windows8Theme))
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            // The view model is created before InitializeComponent so XAML bindings that go
            // through InternalViewModel find a value. Its InstanceId becomes the token that scopes
            // every registration and send below.
            InternalViewModel = new SelectSsisPackagesViewModel();
            InternalViewModelInstanceId = InternalViewModel.InstanceId;
            InitializeComponent();

            // The binding source is found by this control's own Name, so the path reaches this
            // control's InternalViewModel. TwoWay lets a host and the view model both change this
            // flag.
            SetBinding(
                IsHierarchicalSelectionAllowedProperty,
                new System.Windows.Data.Binding("InternalViewModel.IsHierarchicalSelectionAllowed")
                    {
                        ElementName = Name,
                        Mode = System.Windows.Data.BindingMode.TwoWay
                    });
            // One-way mirror of the view model's IsItemsSelectable.
            // FileSystemBrowserSelectionChanging reads it to decide whether deselection is
            // allowed.
            SetBinding(
                IsUnrestrictedViewProperty,
                new System.Windows.Data.Binding("InternalViewModel.IsItemsSelectable") { ElementName = Name });
            SetBinding(
                PackageLocationProperty,
                new System.Windows.Data.Binding("InternalViewModel.SelectedPackageLocation") { ElementName = Name });

            // The final false means only this exact message type is delivered, not derived ones.
            Messenger.Default.Register<FileSystemObjectsLoadedMessage>(
                this,
                InternalViewModelInstanceId,
                false,
                OnFileSystemObjectsLoaded);

            Messenger.Default.Register<ProjectDeploymentModelSelectedMessage>(
                this,
                InternalViewModelInstanceId,
                false,
                OnProjectDeploymentModelSelected);

            // This registration uses a fixed channel string instead of the instance token. Every
            // control registered on it sees posted selections, and the handler drops the ones this
            // control sent itself.
            Messenger.Default.Register<SelectedItemsPostedMessage>(
                this,
                "SelectionChannelId",
                false,
                OnSelectedItemsPosted);

            Messenger.Default.Register<SelectFilesRequestedMessage>(
                this,
                InternalViewModelInstanceId,
                false,
                OnDisplayFileSelectionDialog);

            Messenger.Default.Register<SelectSqlServerRequestedMessage>(
                this,
                InternalViewModelInstanceId,
                false,
                OnDisplaySqlServerSelectionDialog);

            Messenger.Default.Register<SelectSsisPackageStoreRequestedMessage>(
                this,
                InternalViewModelInstanceId,
                false,
                OnDisplaySsisServerSelectionDialog);

            Messenger.Default.Register<SelectSsisPackageCatalogRequestedMessage>(
                this,
                InternalViewModelInstanceId,
                false,
                OnDisplaySsisCatalogSelectionDialog);
        }

        #endregion Public Constructors

        #region Public Properties

        /// <summary>
        /// Token used for every Messenger registration and send made by this control, except the
        /// shared selection channel.
        /// </summary>
        public Guid InternalViewModelInstanceId { get; private set; }

        public bool IsHierarchicalSelectionAllowed
        {
            get
            {
                return (bool)GetValue(IsHierarchicalSelectionAllowedProperty);
            }
            set
            {
                SetValue(IsHierarchicalSelectionAllowedProperty, value);
            }
        }

        /// <summary>
        /// When false, FileSystemBrowserSelectionChanging cancels any selection change that would
        /// remove an item.
        /// </summary>
        public bool IsUnrestrictedView
        {
            get
            {
                return (bool)GetValue(IsUnrestrictedViewProperty);
            }
            set
            {
                SetValue(IsUnrestrictedViewProperty, value);
            }
        }

        public PackageLocation PackageLocation
        {
            get
            {
                return (PackageLocation)GetValue(PackageLocationProperty);
            }
            set
            {
                SetValue(PackageLocationProperty, value);
            }
        }

        /// <summary>
        /// Setting this from a host pushes the collection into the view model through
        /// SelectedItemsPropertyChangedCallback.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Existing Interface")]
        public IList<FileSystemObject> SelectedItems
        {
            get
            {
                return (IList<FileSystemObject>)GetValue(SelectedItemsProperty);
            }
            set
            {
                SetValue(SelectedItemsProperty, value);
            }
        }

        #endregion Public Properties

        #region Internal Properties

        /// <summary>
        /// Backed by a read-only dependency property. The getter reads through the key's
        /// DependencyProperty, and only this class, which holds the private key, can set it.
        /// </summary>
        internal SelectSsisPackagesViewModel InternalViewModel
        {
            get
            {
                return (SelectSsisPackagesViewModel)GetValue(InternalViewModelProperty.DependencyProperty);
            }

            set
            {
                SetValue(InternalViewModelProperty, value);
            }
        }

        #endregion Internal Properties

        #region Private Methods

        /// <summary>
        /// Forwards a new SelectedItems value to the view model only when the reference differs, so
        /// an identical value is not reassigned. Only an ObservableCollection is passed on as
        /// itself; any other IList arrives in the view model as null.
        /// </summary>
        private static void SelectedItemsPropertyChangedCallback(
            DependencyObject dependencyObject, DependencyPropertyChangedEventArgs e)
        {
            var senderControl = dependencyObject as SelectSsisPackagesView;
            if (senderControl == null)
            {
                return;
            }

            var newCollection = e.NewValue as ObservableCollection<FileSystemObject>;
            if (senderControl.InternalViewModel.SelectedItems != e.NewValue)
            {
                senderControl.InternalViewModel.SelectedItems = newCollection;
            }
        }

        /// <summary>
        /// Toggles expansion of the row holding the double-clicked element. Expanding then loads
        /// children through RadTreeListViewRowIsExpandedChanged. Sources that are not
        /// FrameworkElements are ignored.
        /// </summary>
        private void FileSystemBrowserMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            var sourceElement = e.OriginalSource as FrameworkElement;
            if (sourceElement == null)
            {
                return;
            }

            // Expand and collapse item in tree view if clicking the text.
            var parentTreeListViewRow = sourceElement.ParentOfType<TreeListViewRow>();
            if (parentTreeListViewRow != null &&
                parentTreeListViewRow.IsExpandable)
            {
                parentTreeListViewRow.IsExpanded = !parentTreeListViewRow.IsExpanded;
            }
        }

        /// <summary>
        /// Runs after the grid commits a selection change. The view model sees the raw change
        /// first, then the hierarchy is made consistent.
        /// </summary>
        private void FileSystemBrowserSelectionChanged(object sender, SelectionChangeEventArgs e)
        {
            if (e == null)
            {
                return;
            }

            InternalViewModel.SelectionChanged.Execute(e);

            // Unselecting the parents of removed items means deselecting any child also deselects
            // its parent.
            List<FileSystemObject> removedFileSystemObjects =
                e.RemovedItems.OfType<FileSystemObject>().ToList();

            List<FileSystemObject> parents =
                removedFileSystemObjects.Select(x => x.Parent).Where(x => x != null).ToList();

            parents.Each(x => _parentsToDeselect.Add(x));
            FileSystemBrowser.Unselect(parents);

            // A removed item's children are unselected unless that item is itself a parent
            // recorded above. Example: if both parent P and its child A are removed, P is in the
            // set, so P's other children stay selected. If only P is removed, all of P's children
            // are unselected.
            for (var i = 0; i < removedFileSystemObjects.Count; i++)
            {
                if (removedFileSystemObjects[i].Children != null &&
                    !_parentsToDeselect.Contains(removedFileSystemObjects[i]))
                {
                    FileSystemBrowser.Unselect(removedFileSystemObjects[i].Children);
                }
            }

            // Still-selected parents pull in their selectable children that are not yet selected.
            // Example: selecting P whose children are A (selectable) and B (not selectable)
            // selects A only. Parents being deselected in this pass are skipped, so their children
            // are not re-selected.
            var selectedFileSystemObjects =
                FileSystemBrowser.SelectedItems.OfType<FileSystemObject>().ToList();

            for (var i = 0; i < selectedFileSystemObjects.Count; i++)
            {
                if (_parentsToDeselect.Contains(selectedFileSystemObjects[i]))
                {
                    continue;
                }

                if (selectedFileSystemObjects[i].Children != null)
                {
                    List<FileSystemObject> selectableChildren =
                        selectedFileSystemObjects[i].Children.Where(
                            x => x.IsSelectable && !FileSystemBrowser.SelectedItems.Contains(x)).ToList();

                    FileSystemBrowser.Select(selectableChildren);
                }
            }

            // Clears this pass's entries so later selection changes treat these parents normally.
            parents.Each(x => _parentsToDeselect.Remove(x));
        }

        /// <summary>
        /// Runs before the grid commits a change and can veto it as a whole. If any added item
        /// fails the view model's IsItemSelectable check, the whole change is cancelled. The return
        /// inside the lambda only skips the remaining items once Cancel is set.
        /// </summary>
        private void FileSystemBrowserSelectionChanging(object sender, SelectionChangingEventArgs e)
        {
            if (e.AddedItems != null)
            {
                e.AddedItems.Each(
                    x =>
                        {
                            if (e.Cancel)
                            {
                                return;
                            }

                            if (!SelectSsisPackagesViewModel.IsItemSelectable(x))
                            {
                                e.Cancel = true;
                            }
                        });

                if (e.Cancel)
                {
                    return;
                }
            }

            // Prevent the deselection of items unless the IsUnrestrictedView flag is set.
            e.Cancel = !e.Cancel && !IsUnrestrictedView && e.RemovedItems != null && e.RemovedItems.Any();
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "General error trap")]
        private void LoadFileSystemObjects(object parentFileSystemObject)
        {
            try
            {
                InternalViewModel.LoadFileSystemObjects.Execute(parentFileSystemObject);
            }
            catch (Exception ex)
            {
                ErrorDialog.Show(ex.Message, string.Empty, Strings.Error, null);
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "General error trap")]
        private void OnControlLoaded(object sender, RoutedEventArgs e)
        {
            try
            {
                InternalViewModel.LoadedCommand.Execute(null);
            }
            catch (Exception ex)
            {
                ErrorDialog.Show(ex.Message, string.Empty, Strings.Error, null);
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "TODO: This can probably be cleaned up.")]
        private void OnDisplayFileSelectionDialog(SelectFilesRequestedMessage selectFilesRequestedMessage)
        {
            if (selectFilesRequestedMessage == null)
            {
                return;
            }

            try
            {
                // Concatenate all the filter values.
                string filter = selectFilesRequestedMessage.FileTypes.Aggregate(
                    string.Empty,
                    (current, fileType) => current + (current.Length > 0 ? "|" + fileType.Filter : fileType.Filter));

                string selectedFilepath = null;
                IEnumerable<string> selectedFilepaths = Enumerable.Empty<string>();
                // The enclosing SelectSsisPackagesDialog, when there is one, supplies the owner
                // handle for the file dialog. Otherwise IntPtr.Zero is passed.
                var selectSsisPackagesDialog = this.ParentOfType<SelectSsisPackagesDialog>();
                // The single-file or multi-file picker is chosen by IsSelectOnlyOneFile. A false
                // result from either picker ends the method with nothing posted.
                if (!(selectFilesRequestedMessage.IsSelectOnlyOneFile
                          ? FileHandler.GetOpenFileName(
                              out selectedFilepath,
                              selectFilesRequestedMessage.DefaultExtension,
                              filter,
                              null,
                              null,
                              true,
                              true,
                              selectSsisPackagesDialog != null ? selectSsisPackagesDialog.AssignedHandle : IntPtr.Zero)
                          : FileHandler.GetOpenFileNames(
                              out selectedFilepaths,
                              selectFilesRequestedMessage.DefaultExtension,
                              filter,
                              null,
                              null,
                              selectSsisPackagesDialog != null ? selectSsisPackagesDialog.AssignedHandle : IntPtr.Zero)))
                {
                    return;
                }

                // In single mode a blank path ends the method. In multi mode blank paths are
                // dropped. Nothing is posted when no path remains.
                List<string> validatedSelectedFilepaths;
                if (selectFilesRequestedMessage.IsSelectOnlyOneFile)
                {
                    if (string.IsNullOrWhiteSpace(selectedFilepath))
                    {
                        return;
                    }

                    validatedSelectedFilepaths = new List<string> { selectedFilepath };
                }
                else
                {
                    List<string> validatedSelectedFileSystemPaths = selectedFilepaths.ToList();
                    if (!validatedSelectedFileSystemPaths.Any())
                    {
                        return;
                    }

                    validatedSelectedFilepaths = new List<string>(
                        validatedSelectedFileSystemPaths.Where(filepath => !string.IsNullOrWhiteSpace(filepath)));
                }

                if (validatedSelectedFilepaths.Any())
                {
                    Messenger.Default.Send(
                        new SelectFilesPostedMessage(this, validatedSelectedFilepaths), InternalViewModelInstanceId);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Skips requests this control sent itself. Otherwise it shows a connection dialog and
        /// replies to the original sender.
        /// </summary>
        private void OnDisplaySqlServerSelectionDialog(SelectSqlServerRequestedMessage selectSqlServerRequestedMessage)
        {
            // Dialog not displayed by sender?
            if (selectSqlServerRequestedMessage == null ||
                selectSqlServerRequestedMessage.Sender == this)
            {
                return;
            }

            SqlConnectionStringBuilder sqlConnectionStringBuilder;
            using (var dialog = new ConnectToDatabase { DatabaseMode = false })
            {
                // Only OK or Yes with a non-blank connection string counts as a choice. Cancelling
                // or closing the dialog sends nothing.
                DialogResult dialogResult = dialog.ShowDialog(null);
                if (string.IsNullOrWhiteSpace(dialog.Result) ||
                    !(dialogResult == DialogResult.OK || dialogResult == DialogResult.Yes))
                {
                    return;
                }

                sqlConnectionStringBuilder = new SqlConnectionStringBuilder(dialog.Result);
            }

            // The database is fixed to msdb whatever the dialog returned. User name and password
            // are sent only for SQL authentication and are null under integrated security.
            Messenger.Default.Send(
                new SelectSqlServerPostedMessage(
                    this,
                    selectSqlServerRequestedMessage.Sender,
                    sqlConnectionStringBuilder.DataSource,
                    "msdb",
                    sqlConnectionStringBuilder.IntegratedSecurity,
                    sqlConnectionStringBuilder.IntegratedSecurity ? null : sqlConnectionStringBuilder.UserID,
                    sqlConnectionStringBuilder.IntegratedSecurity ? null : sqlConnectionStringBuilder.Password,
                    sqlConnectionStringBuilder.TrustServerCertificate),
                InternalViewModelInstanceId);
        }

        /// <summary>
        /// Like the SQL Server handler, but the dialog allows integrated authentication only. The
        /// reply carries the server and the initial catalog from the connection string.
        /// </summary>
        private void OnDisplaySsisCatalogSelectionDialog(SelectSsisPackageCatalogRequestedMessage message)
        {
            // Dialog not displayed by sender?
            if (message == null ||
                message.Sender == this)
            {
                return;
            }

            SqlConnectionStringBuilder sqlConnectionStringBuilder;
            using (var dialog = new ConnectToDatabase { DatabaseMode = false, IsIntegratedAuthenticationOnly = true })
            {
                DialogResult dialogResult = dialog.ShowDialog(null);
                if (string.IsNullOrWhiteSpace(dialog.Result) ||
                    !(dialogResult == DialogResult.OK || dialogResult == DialogResult.Yes))
                {
                    return;
                }

                sqlConnectionStringBuilder = new SqlConnectionStringBuilder(dialog.Result);
            }

            Messenger.Default.Send(
                new SelectSsisPackageCatalogPostedMessage(
                    this,
                    message.Sender,
                    sqlConnectionStringBuilder.DataSource,
                    sqlConnectionStringBuilder.InitialCatalog),
                InternalViewModelInstanceId);
        }

        /// <summary>
        /// Replies with a server name for the package store, taken from the connection dialog's
        /// data source.
        /// </summary>
        private void OnDisplaySsisServerSelectionDialog(
            SelectSsisPackageStoreRequestedMessage selectSsisPackageStoreRequestedMessage)
        {
            // Dialog not displayed by sender?
            if (selectSsisPackageStoreRequestedMessage == null ||
                selectSsisPackageStoreRequestedMessage.Sender == this)
            {
                return;
            }

            using (var dialog = new ConnectToDatabase { DatabaseMode = false })
            {
                DialogResult dialogResult = dialog.ShowDialog(null);
                if (string.IsNullOrWhiteSpace(dialog.Result) ||
                    !(dialogResult == DialogResult.OK || dialogResult == DialogResult.Yes))
                {
                    return;
                }

                var sqlConnectionStringBuilder = new SqlConnectionStringBuilder(dialog.Result);
                // The instance part after the first backslash is stripped. Example: "HOST\INST"
                // becomes "HOST". A data source without a backslash is only trimmed of surrounding
                // whitespace.
                int slashIndex = sqlConnectionStringBuilder.DataSource.IndexOf(
                    @"\", StringComparison.OrdinalIgnoreCase);

                string dataSource = slashIndex > -1 && sqlConnectionStringBuilder.DataSource.Length > 1
                                            ? sqlConnectionStringBuilder.DataSource.Substring(0, slashIndex)
                                            : sqlConnectionStringBuilder.DataSource.Trim();

                Messenger.Default.Send(
                    new SelectSsisPackageStorePostedMessage(this, dataSource), InternalViewModelInstanceId);
            }
        }

        /// <summary>
        /// Handles lazily loaded children. Each loaded object whose parent is already selected, and
        /// which is not itself selected, is selected. Selecting a parent before its children load
        /// therefore still ends with the children selected.
        /// </summary>
        private void OnFileSystemObjectsLoaded(FileSystemObjectsLoadedMessage message)
        {
            if (message == null ||
                message.FileSystemObjects == null)
            {
                return;
            }

            IEnumerable<FileSystemObject> childrenToSelect =
                message.FileSystemObjects.Where(
                    x => x.Parent != null
                        && FileSystemBrowser.SelectedItems.Contains(x.Parent)
                        && !FileSystemBrowser.SelectedItems.Contains(x));

            FileSystemBrowser.Select(childrenToSelect);
        }

        /// <summary>
        /// Expands the project's node only when the message marks it as a project deployment model.
        /// Otherwise nothing changes.
        /// </summary>
        private void OnProjectDeploymentModelSelected(ProjectDeploymentModelSelectedMessage message)
        {
            if (message == null ||
                message.ProjectFileSystemObject == null)
            {
                return;
            }

            if (message.IsProjectDeploymentModel)
            {
                FileSystemBrowser.ExpandHierarchyItem(message.ProjectFileSystemObject);
            }
        }

        /// <summary>
        /// Applies selections posted on the shared channel by other senders. Messages from this
        /// control are skipped.
        /// </summary>
        private void OnSelectedItemsPosted(SelectedItemsPostedMessage message)
        {
            if (message == null ||
                message.Sender == this ||
                message.SelectedItems == null)
            {
                return;
            }

            FileSystemBrowser.Select(message.SelectedItems);
        }

        /// <summary>
        /// Loads children only when a row becomes expanded. Collapsing, rows without data, and rows
        /// that are not GridViewRows are ignored.
        /// </summary>
        private void RadTreeListViewRowIsExpandedChanged(object sender, RowEventArgs e)
        {
            if (e == null ||
                e.Row?.DataContext == null)
            {
                return;
            }

            var row = e.Row as GridViewRow;
            if (row == null ||
                !row.IsExpanded)
            {
                return;
            }

            LoadFileSystemObjects(e.Row.DataContext);
        }

        /// <summary>
        /// Drops the listed Messenger registrations by type and token, then lets the view model run
        /// its unload command.
        /// </summary>
        private void UserControlUnloaded(object sender, RoutedEventArgs e)
        {
            Messenger.Default.Unregister<ProjectDeploymentModelSelectedMessage>(
                this,
                InternalViewModelInstanceId);

            Messenger.Default.Unregister<SelectedItemsPostedMessage>(
                this,
                "SelectionChannelId");

            Messenger.Default.Unregister<SelectFilesRequestedMessage>(
                this,
                InternalViewModelInstanceId);

            Messenger.Default.Unregister<SelectSqlServerRequestedMessage>(
                this,
                InternalViewModelInstanceId);

            Messenger.Default.Unregister<SelectSsisPackageStoreRequestedMessage>(
                this,
                InternalViewModelInstanceId);

            InternalViewModel.UnloadedCommand.Execute(null);
        }

        #endregion Private Methods

        #region Public Fields

        public const string InternalViewModelPropertyName = "InternalViewModel";

        public const string IsUnrestrictedViewPropertyName = "IsUnrestrictedView";

        public const string PackageLocationPropertyName = "PackageLocation";

        /// <summary>
        /// Defaults to false and is kept two-way in sync with the view model by the constructor's
        /// binding.
        /// </summary>
        public static readonly DependencyProperty IsHierarchicalSelectionAllowedProperty = DependencyProperty.Register(
            IsHierarchicalSelectionAllowedPropertyName,
            typeof(bool),
            typeof(SelectSsisPackagesView),
            new PropertyMetadata(false));

        /// <summary>
        /// Registered without metadata, so it defaults to false.
        /// </summary>
        public static readonly DependencyProperty IsUnrestrictedViewProperty = DependencyProperty.Register(
            IsUnrestrictedViewPropertyName, typeof(bool), typeof(SelectSsisPackagesView));

        public static readonly DependencyProperty PackageLocationProperty = DependencyProperty.Register(
            PackageLocationPropertyName, typeof(PackageLocation), typeof(SelectSsisPackagesView));

        /// <summary>
        /// Changes are forwarded to the view model by SelectedItemsPropertyChangedCallback.
        /// </summary>
        public static readonly DependencyProperty SelectedItemsProperty =
            DependencyProperty.Register(
                "SelectedItems",
                typeof(IList<FileSystemObject>),
                typeof(SelectSsisPackagesView),
                new PropertyMetadata(null, SelectedItemsPropertyChangedCallback));

        /// <summary>
        /// Read-only registration. Only code holding this private key can set InternalViewModel.
        /// </summary>
        private static readonly DependencyPropertyKey InternalViewModelProperty =
            DependencyProperty.RegisterReadOnly(
                InternalViewModelPropertyName,
                typeof(SelectSsisPackagesViewModel),
                typeof(SelectSsisPackagesView),
                new PropertyMetadata(null));

        #endregion Public Fields

        #region Private Fields

        /// <summary>
        /// A const, so it has its value at compile time even though
        /// IsHierarchicalSelectionAllowedProperty above is registered with it.
        /// </summary>
        private const string IsHierarchicalSelectionAllowedPropertyName = "IsHierarchicalSelectionAllowed";

        #endregion Private Fields
    }
}
