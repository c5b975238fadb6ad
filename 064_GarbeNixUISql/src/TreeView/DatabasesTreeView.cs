using System;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.ConnectivityChecking;
using GarbeNix.Common.Sql.Grouping;
using GarbeNix.Common.Sql.Helper;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Events;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Sql.Controls;
using GarbeNix.UI.Sql.Dialog;
using GarbeNix.UI.Sql.Properties;
using GarbeNix.UI.Sql.TreeView.DistributionEvents;
using GarbeNix.UI.Sql.TreeView.Events;
using GarbeNix.UI.Sql.TreeView.TreeNodes;
using GarbeNix.UI.TreeView;

namespace GarbeNix.UI.Sql.TreeView
{
    /// <summary>
    /// This is a TreeView class that will display the details for the 
    /// database information using GroupingDatabaseList needed by
    /// DatabasesTreeView.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "It's complex.")]
    public sealed class DatabasesTreeView : DragDropTreeView, IDistributionEventProcessor
    {
        #region Instance Variables

        private System.ComponentModel.IContainer components;
        private ImageList iconImageList;

        private ContextMenuStrip registrationMenuStrip;
        private ToolStripMenuItem registrationMenuSetAsEditorContext;
        private ToolStripMenuItem registrationMenuSetAsDefaultEditorContext;
        private ToolStripMenuItem registrationMenuOpenNewEditor;
        private ToolStripSeparator toolStripSeparator14;
        private ToolStripMenuItem registrationMenuExecuteHere;
        private ToolStripMenuItem registrationMenuExecuteOnThisGroup;
        private ToolStripMenuItem registrationMenuSelectiveExecuteOnThisGroup;
        private ToolStripSeparator toolStripMenuItem17;
        private ToolStripMenuItem registrationMenuBrowseObjects;
        private ToolStripMenuItem registrationMenuDatabaseInformation;
        private ToolStripSeparator toolStripMenuItem2;
        private ToolStripMenuItem registrationMenuAddRegistration;
        private ToolStripMenuItem registrationMenuRemoveRegistration;
        private ToolStripSeparator toolStripMenuItem25;
        private ToolStripMenuItem registrationMenuHideThisList;

        private ContextMenuStrip groupMenuStrip;
        private ToolStripMenuItem groupMenuExecuteOnThisGroup;
        private ToolStripMenuItem groupMenuSelectiveExecuteOnThisGroup;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripMenuItem groupMenuAddRegistration;
        private ToolStripSeparator toolStripSeparator4;
        private ToolStripMenuItem groupMenuRemoveThisGroup;
        private ToolStripSeparator toolStripSeparator5;
        private ToolStripMenuItem groupMenuHideThisList;
        private ToolStripMenuItem groupMenuAddGroup;
        private ToolStripMenuItem groupMenuRenameThisGroup;

        private ContextMenuStrip serverMenuStrip;
        private ToolStripMenuItem serverMenuConnectToServer;
        private ToolStripMenuItem serverMenuConnectToThisServer;
        private ToolStripSeparator toolStripSeparator6;
        private ToolStripMenuItem serverMenuHideThisList;

        private ContextMenuStrip databaseMenuStrip;
        private ToolStripMenuItem databaseMenuSetAsEditorContext;
        private ToolStripMenuItem databaseMenuOpenNewEditor;
        private ToolStripSeparator toolStripSeparator7;
        private ToolStripMenuItem databaseMenuExecuteHere;
        private ToolStripSeparator toolStripSeparator8;
        private ToolStripMenuItem databaseMenuBrowseObjects;
        private ToolStripMenuItem databaseMenuDatabaseInformation;
        private ToolStripSeparator toolStripSeparator9;
        private ToolStripMenuItem databaseMenuHideThisList;
        private ToolStripMenuItem registrationMenuEditCredential;
        private ToolStripMenuItem registrationMenuEditRegistration;
        private ToolStripMenuItem serverMenuExecuteOnThisServer;
        private ToolStripMenuItem serverMenuSelectiveExecuteOnThisServer;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripMenuItem databaseMenuExecuteOnThisServer;
        private ToolStripMenuItem databaseMenuSelectiveExecuteOnThisServer;
        private ImageList stateImageList;
        private ToolStripMenuItem serverMenuRemoveThisServer;
        private ToolStripMenuItem groupMenuRefreshConnectivity;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripMenuItem registrationMenuRefreshConnectivity;
        private ToolStripSeparator toolStripSeparator11;
        private ToolStripMenuItem serverMenuRefreshConnectivity;
        private ToolStripSeparator toolStripSeparator12;
        private ToolStripMenuItem databaseMenuRefreshConnectivity;
        private ToolStripSeparator toolStripSeparator10;
        private ToolStripMenuItem databaseMenuTakeSnapshot;
        private ToolStripMenuItem registrationMenuTakeSnapshot;
        private bool _alternateCredentialConnection;
        private bool _currentlyAdding;
        private DatabaseConnectionDetailsWithGroup _context;
        private DatabaseLeafTreeNode _contextTreeNode;
        private ConnectedState _currentConnectionState;
        private DatabaseConnectionDetailsWithGroup _defaultContext;
        private DatabaseLeafTreeNode _defaultContextTreeNode;
        private DatabasesTreeViewSynchronizer _dtvs;
        private TreeNode _lastMouseDownNode;
        private bool _readOnly;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeView"/> class.
        /// </summary>
        public DatabasesTreeView()
        {
            InitializeComponent();

            // initialize the image list and state image list
            ImageList = iconImageList;
            StateImageList = stateImageList;

            CheckDroppable += DatabasesTreeViewCheckDroppable;

            // A menu is shown before the first mouse down. DatabasesTreeViewMouseDown replaces it
            // on every click.
            ContextMenuStrip = registrationMenuStrip;

            LabelEdit = true;

            registrationMenuAddRegistration.Click += AddRegistrationClick;
            registrationMenuExecuteOnThisGroup.Click += ExecuteOnThisGroupClick;
            registrationMenuSelectiveExecuteOnThisGroup.Click += SelectiveExecuteOnThisGroupClick;
            registrationMenuBrowseObjects.Click += RegistrationMenuBrowseObjectsClick;
            registrationMenuDatabaseInformation.Click += RegistrationMenuDatabaseInformationClick;
            registrationMenuExecuteHere.Click += RegistrationMenuExecuteHereClick;
            registrationMenuOpenNewEditor.Click += RegistrationMenuOpenNewEditorClick;
            registrationMenuRemoveRegistration.Click += RegistrationMenuRemoveRegistrationClick;
            registrationMenuSetAsDefaultEditorContext.Click += RegistrationMenuSetAsDefaultEditorContextClick;
            registrationMenuSetAsEditorContext.Click += RegistrationMenuSetAsEditorContextClick;
            registrationMenuEditCredential.Click += RegistrationMenuEditCredentialClick;
            registrationMenuEditRegistration.Click += RegistrationMenuEditRegistrationClick;
            registrationMenuHideThisList.Click += HideThisListClick;
            registrationMenuRefreshConnectivity.Click += RegistrationMenuRefreshConnectivityClick;
            registrationMenuTakeSnapshot.Click += RegistrationMenuTakeSnapshotClick;

            serverMenuConnectToServer.Click += ServerMenuConnectToServerClick;
            serverMenuConnectToThisServer.Click += ServerMenuConnectToThisServerClick;
            serverMenuRemoveThisServer.Click += ServerMenuRemoveThisServerClick;
            serverMenuExecuteOnThisServer.Click += ServerMenuExecuteOnThisServerClick;
            serverMenuSelectiveExecuteOnThisServer.Click += ServerMenuSelectiveExecuteOnThisServerClick;
            serverMenuHideThisList.Click += HideThisListClick;
            serverMenuRefreshConnectivity.Click += ServerMenuRefreshConnectivityClick;

            groupMenuAddRegistration.Click += AddRegistrationClick;
            groupMenuExecuteOnThisGroup.Click += ExecuteOnThisGroupClick;
            groupMenuSelectiveExecuteOnThisGroup.Click += SelectiveExecuteOnThisGroupClick;
            groupMenuAddGroup.Click += GroupMenuAddGroupClick;
            groupMenuRemoveThisGroup.Click += GroupMenuRemoveThisGroupClick;
            groupMenuRenameThisGroup.Click += GroupMenuRenameThisGroupClick;
            groupMenuHideThisList.Click += HideThisListClick;
            groupMenuRefreshConnectivity.Click += GroupMenuRefreshConnectivityClick;

            databaseMenuBrowseObjects.Click += DatabaseMenuBrowseObjectsClick;
            databaseMenuDatabaseInformation.Click += DatabaseMenuDatabaseInformationClick;
            databaseMenuExecuteHere.Click += DatabaseMenuExecuteHereClick;
            databaseMenuOpenNewEditor.Click += DatabaseMenuOpenNewEditorClick;
            databaseMenuSetAsEditorContext.Click += DatabaseMenuSetAsEditorContextClick;
            databaseMenuHideThisList.Click += HideThisListClick;
            databaseMenuExecuteOnThisServer.Click += DatabaseMenuExecuteOnThisServerClick;
            databaseMenuSelectiveExecuteOnThisServer.Click += DatabaseMenuSelectiveExecuteOnThisServerClick;
            databaseMenuRefreshConnectivity.Click += DatabaseMenuRefreshConnectivityClick;
            databaseMenuTakeSnapshot.Click += DatabaseMenuTakeSnapshotClick;

            serverMenuStrip.Opening += ServerMenuStripOpening;
            groupMenuStrip.Opening += GroupMenuStripOpening;

            // These events are hooked through a helper so that ProcessEventLocal can detach and
            // reattach exactly the same set.
            HookDistributableEvents();

            BeforeLabelEdit += DatabasesTreeViewBeforeLabelEdit;
            AfterLabelEdit += DatabasesTreeViewAfterLabelEdit;
            KeyUp += DatabasesTreeViewKeyUp;
            NodeMouseDoubleClick += HanldeNodeMouseDoubleClick;
        }

        #endregion

        #region Delegates

        /// <summary>
        /// This event fires when the database context has changed.
        /// </summary>
        public event EventHandler<DatabaseContextSetEventArgs> DatabaseContextSet;

        /// <summary>
        /// This event fires when the databaseContext has changed.
        /// </summary>
        public event EventHandler<DatabaseDefaultContextSetEventArgs> DatabaseDefaultContextSet;

        #endregion

        #region Delegates, Enums, Event Handlers, Events

        /// <summary>
        /// This event fires when a database object browse is requested.
        /// </summary>
        public event EventHandler<BrowseObjectsEventArgs> BrowseObjects;

        public event EventHandler<EventArgs> ConnectivityChecked;

        public event EventHandler<EventArgs> ConnectivityChecking;

        /// <summary>
        /// This event fires when a context menu is requested.
        /// Allows the additon of custom menus.
        /// </summary>
        public event EventHandler<ContextMenuRequestedEventArgs> ContextMenuRequest;

        /// <summary>
        /// This event fires when a credential choice is desired.
        /// </summary>
        public event EventHandler<CredentialChoiceNeededEventArgs> CredentialChoiceNeeded;

        /// <summary>
        /// This event fires when an edit is desired on a credential.
        /// </summary>
        public event EventHandler<CredentialEditNeededEventArgs> CredentialEditNeeded;

        /// <summary>
        /// This event fires when the database panel has been hidden.
        /// </summary>
        public event EventHandler<HideDatabasePanelEventArgs> DatabasePanelHidden;

        /// <summary>
        /// This event fires when a database information view is desired.
        /// </summary>
        public event EventHandler<DatabaseInformationEventArgs> DatabaseInformation;

        /// <summary>
        /// This event fires when execution on a single database is desired.
        /// </summary>
        public event EventHandler<ExecuteOnDatabaseEventArgs> ExecuteOnDatabase;

        /// <summary>
        /// This event fires when execution on a group is desired.
        /// </summary>
        public event EventHandler<ExecuteOnGroupEventArgs> ExecuteOnGroup;

        /// <summary>
        /// This event fires when execution on a server is desired.
        /// </summary>
        public event EventHandler<ExecuteOnServerEventArgs> ExecuteOnServer;

        /// <summary>
        /// This event fires when a database node is double-clicked.
        /// </summary>
        public event EventHandler<ConnectionDetailsEventArgs> NodeDoubleClicked;

        /// <summary>
        /// This event fires when a new editor window is requested.
        /// </summary>
        public event EventHandler<OpenNewEditorWithDatabaseContextEventArgs> OpenNewEditor;

        /// <summary>
        /// This event fires when an edit is desired on a registration.
        /// </summary>
        public event EventHandler<RegistrationEditNeededEventArgs> RegistrationEditNeeded;

        /// <summary>
        /// This event fires when execution on a group is desired.
        /// </summary>
        public event EventHandler<SelectiveExecuteOnGroupEventArgs> SelectiveExecuteOnGroup;

        /// <summary>
        /// This event fires when execution on a server is desired.
        /// </summary>
        public event EventHandler<SelectiveExecuteOnServerEventArgs> SelectiveExecuteOnServer;

        /// <summary>
        /// This event fires when a snapshot is desired.
        /// </summary>
        public event EventHandler<ConnectionDetailsEventArgs> SnapshotRequested;

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the Default Context
        /// </summary>
        public DatabaseConnectionDetailsWithGroup DefaultContext
        {
            get { return _defaultContext; }
            set { _defaultContext = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether we're allowing our context to be set.
        /// </summary>
        public bool InhibitContextSetting { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="DatabasesTreeView"/> is read only.
        /// Set to true to enabled drag and drop between DatabasesTreeViews.
        /// </summary>
        public bool ReadOnly
        {
            get { return _readOnly; }
            set { _readOnly = value; }
        }

        protected override bool NodeDraggingEnabled
        {
            // Dragging is allowed only when the tree is editable.
            get { return !_readOnly; }
        }

        #endregion

        #region Public Methods and Operators

        public void OnConnectivityChecked(DatabasesTreeConnectivityCheckedEventArgs e)
        {
            ConnectivityChecked.Raise(this, e);
        }

        public void OnConnectivityChecking(DatabasesTreeConnectivityCheckingEventArgs e)
        {
            ConnectivityChecking.Raise(this, e);
        }

        /// <summary>
        /// Disposes of the object.
        /// </summary>
        /// <param name="disposing">Whether we're explicitly being disposed by .Dispose()</param>
        protected override void Dispose(bool disposing)
        {
            // The tree leaves the synchronizer first so that no distributed event reaches a
            // control that is being disposed.
            if (_dtvs != null)
            {
                _dtvs.RemoveTreeView(this);
                _dtvs = null;
            }
            if (components != null)
            {
                components.Dispose();
                components = null;
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// This method checks to see if we need to open the password change dialog.
        /// </summary>
        /// <param name="dbcd">The DBCD to check.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Inspecific exceptions do not want to be thrown from this method.")]
        private void CheckPasswordChangeNeeded(string dbcd)
        {
            try
            {
                // A short connect timeout of 5 seconds keeps the UI from hanging long on an
                // unreachable server. This probe opens and closes a real connection only to find
                // out whether the login is rejected.
                var sqlb = new SqlConnectionStringBuilder(dbcd) { ConnectTimeout = 5 };
                using (var conn = new SqlConnection(sqlb.ConnectionString))
                {
                    conn.Open();
                }
            }
            catch (SqlException sqlEx)
            {
                // Only these two login error numbers open the change-password dialog. Every other
                // SQL error falls through and is ignored here.
                if (sqlEx.Number == 18487 || sqlEx.Number == 18488)
                {
                    // invalid login, password has either expired or needs a change

                    using (var dccp = new DatabaseConnectorChangePassword(dbcd))
                    {
                        if (dccp.ShowDialog() == DialogResult.OK)
                        {
                            var sqlb = new SqlConnectionStringBuilder(dbcd);

                            // The new password is copied into the shared group entries and known
                            // servers, then distributed to every tree, including this one, so the
                            // open nodes update too. The in-memory lists are changed only when the
                            // shared list exists, but the event is distributed either way.
                            if (_dtvs.DatabaseList != null)
                            {
                                ApplyChangeToGroups(sqlb, dccp);
                                ApplyChangeToKnownServers(dccp, sqlb);
                            }

                            // The sender is null, so this tree also receives and applies the
                            // credential change through ProcessServerCredentialEdited.
                            _dtvs.DistributeEvent(
                                null, new DatabasesTreeServerCredentialEditedEventArgs(sqlb.DataSource,
                                                                                       sqlb.UserID,
                                                                                       dccp.NewPassword));
                        }
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// This method handles the deletion of any registration node that is currently
        /// selected.
        /// </summary>
        private void CheckRemoveRegistration()
        {
            GroupEntry registrationGroupEntry;
            string connectionDetails;
            if (!GetSelectedRegistrationNodeDetails(out registrationGroupEntry, out connectionDetails))
            {
                return;
            }

            if (YesNoDialog.Show(
                    DialogType.Question, Strings.DatabasesTreeView_Delete_Registration,
                    string.Format(
                        CultureInfo.CurrentCulture,
                        Strings.DatabasesTreeView_Are_you_sure_you_want_to_delete_the_registration_for__0__in_group__1__,
                        new SqlConnectionStringBuilder(connectionDetails).RepresentativeName(),
                        registrationGroupEntry.GroupName), Application.ProductName,
                    this))
            {
                RemoveRegistration(connectionDetails, registrationGroupEntry);
            }
        }

        /// <summary>
        /// The node's normal image comes back and listeners get a context-set event with null group
        /// and details.
        /// </summary>
        public void ClearContext()
        {
            if (_contextTreeNode != null)
            {
                _contextTreeNode.StateImageIndex = (int)_contextTreeNode.CurrentStateImage;
            }
            _contextTreeNode = null;
            _context = null;
            OnDatabaseContextSet(new DatabaseContextSetEventArgs(null, null));
        }

        public void SetContext(string newContext)
        {
            SetContext(new DatabaseConnectionDetailsWithGroup(newContext, null));
        }

        public void SetContext(DatabaseConnectionDetailsWithGroup newContext)
        {
            // Without a synchronizer there is no shared list to search or add to, so requests are
            // ignored until SetSynchronizationObject has run.
            if (_dtvs == null)
            {
                return;
            }

            if (newContext == null)
            {
                ClearContext();
                return;
            }

            // determine whether or not we're to look for an exact match (by connection string plus group)
            // or a rather broad match (server and database and any group, not a provided group(but still a required lookup).
            var groupNameProvided = true;
            if (newContext.Group == null)
            {
                groupNameProvided = false;
            }
            else if (string.IsNullOrEmpty(newContext.Group.GroupName))
            {
                groupNameProvided = false;
            }

            // This runs before the node lookup. A password changed in the dialog has already been
            // written to the group entries and distributed by the time the context node is picked.
            CheckPasswordChangeNeeded(newContext.ConnectionDetails);

            // Lookup order, broadest last. First a server-and-database match inside the named
            // group, then an exact connection-string match in any group, then a
            // server-and-database match in any group. With no group name the whole chain is
            // skipped and node stays null, so the known-server fallback below is used. A match
            // found with different credentials is shown later with the alternate-credential state
            // image.
            RegistrationNode node = (! groupNameProvided)
                                        ? null
                                        : GetRegistrationNode(newContext.Group.GroupName,
                                                              newContext.ConnectionDetails, true) // match within the provided group
                                          // not found in that group, lets do a broader match
                                          ?? GetAnyRegistrationNode(newContext.ConnectionDetails, false)
                                          // can the database be found without regard to username?
                                          ?? GetAnyRegistrationNode(newContext.ConnectionDetails, true);

            // with or without credentials
            if (node != null)
            {
                SetContextToNode(node, newContext);
                return;
            }

            // the database was not found anywhere (except the user might have decided not to set a group).
            var sqlbuilder = new SqlConnectionStringBuilder(newContext.ConnectionDetails);
            KnownServerNode ksn = GetServerNode(sqlbuilder.DataSource);

            if (ksn != null)
            {
                // known server node found, check to see if database found there
                KnownDatabaseNode kdn = GetDatabaseNode(sqlbuilder.DataSource, sqlbuilder.InitialCatalog);
                if (kdn != null)
                {
                    SetContextToNode(kdn, newContext);
                    return;
                }

                // no database found, so add it into the known servers list and node list
                ksn.ServerEntry.DatabaseNames.Add(sqlbuilder.InitialCatalog);

                kdn = new KnownDatabaseNode(sqlbuilder.InitialCatalog, ksn.ServerEntry);
                kdn.CredentialChoiceNeeded += DatabaseNodeCredentialChoiceNeeded;

                ksn.Nodes.Add(kdn);
                SetContextToNode(kdn, newContext);

                _dtvs.DistributeEvent(
                    this,
                    new DatabasesTreeKnownServerDatabaseAddedEventArgs(
                        ksn.ServerEntry, sqlbuilder.InitialCatalog));
                return;
            }

            // known server node not found, add it into both lists (known server and node) and
            // continue exploring
            var ksr = new KnownServerRecord(sqlbuilder.DataSource);
            var creds =
                new KnownServerCredential(
                    sqlbuilder.UserID, sqlbuilder.Password, sqlbuilder.IntegratedSecurity);
            ksr.Credentials.Add(creds);

            // The new server's database list is loaded right away, before it is added, so that the
            // requested database can be found among its nodes. If it is not listed, no context is
            // set.
            ksr.LoadDatabaseList();
            _dtvs.DatabaseList.KnownServers.Add(ksr);
            // The new server node is expanded so that the context database, if found, is visible.
            AddKnownServerNode(GetServersNode(), ksr, true).Expand();

            KnownDatabaseNode newkdn = GetDatabaseNode(sqlbuilder.DataSource, sqlbuilder.InitialCatalog);
            if (newkdn != null)
            {
                SetContextToNode(newkdn, newContext);
            }

            _dtvs.DistributeEvent(this, new DatabasesTreeKnownServerAddedEventArgs(ksr));
        }

        /// <summary>
        /// This method should be called if a connection attempt was successful.
        /// </summary>
        /// <param name="successful">send true if successful</param>
        public void SetContextSuccess(bool successful)
        {
            _currentConnectionState = successful ? ConnectedState.Successful : ConnectedState.Failed;
            // This assumes a context node has already been set through SetContextToNode;
            // _contextTreeNode is null after ClearContext or before any context is set.
            _contextTreeNode.StateImageIndex = GetConnectionStateImage();
        }

        /// <summary>
        /// Sets the treeview synchronization object.
        /// </summary>
        /// <param name="treeViewSynchronizer">
        /// The treeViewSynchronizer object to set.
        /// </param>
        /// <param name="defaultContext">
        /// The default database context for the DatabaseTreeView.
        /// </param>
        /// <param name="initialContext">
        /// The initial database context for the DatabaseTreeView.
        /// </param>
        public void SetSynchronizationObject(DatabasesTreeViewSynchronizer treeViewSynchronizer, DatabaseConnectionDetailsWithGroup defaultContext,
                                             DatabaseConnectionDetailsWithGroup initialContext)
        {
            if (treeViewSynchronizer == null)
            {
                throw new ArgumentNullException("treeViewSynchronizer");
            }

            // The tree is registered before the contexts are stored and the tree is seeded. Any
            // event distributed during seeding may already reach this tree.
            treeViewSynchronizer.AddTreeView(this);
            _defaultContext = defaultContext;
            _context = initialContext;
            _dtvs = treeViewSynchronizer;

            SeedTreeView(treeViewSynchronizer.DatabaseList);
        }

        public void SetToolStripRenderer(ToolStripRenderer renderer)
        {
            registrationMenuStrip.Renderer = renderer;
            groupMenuStrip.Renderer = renderer;
            serverMenuStrip.Renderer = renderer;
            databaseMenuStrip.Renderer = renderer;
        }

        #endregion

        #region Methods

        private void OnBrowseObjects(BrowseObjectsEventArgs e)
        {
            BrowseObjects.Raise(this, e);
        }

        private void OnContextMenuRequest(ContextMenuRequestedEventArgs e)
        {
            ContextMenuRequest.Raise(this, e);
        }

        private void OnCredentialChoiceNeeded(CredentialChoiceNeededEventArgs e)
        {
            CredentialChoiceNeeded.Raise(this, e);
        }

        private void OnCredentialEditNeeded(CredentialEditNeededEventArgs e)
        {
            CredentialEditNeeded.Raise(this, e);
        }

        private void OnDatabaseContextSet(DatabaseContextSetEventArgs e)
        {
            DatabaseContextSet.Raise(this, e);
        }

        private void OnDatabaseDefaultContextSet(DatabaseDefaultContextSetEventArgs e)
        {
            DatabaseDefaultContextSet.Raise(this, e);
        }

        private void OnDatabaseInformation(DatabaseInformationEventArgs e)
        {
            DatabaseInformation.Raise(this, e);
        }

        private void OnDatabasePanelHidden(HideDatabasePanelEventArgs e)
        {
            DatabasePanelHidden.Raise(this, e);
        }

        private void OnExecuteOnDatabase(ExecuteOnDatabaseEventArgs e)
        {
            ExecuteOnDatabase.Raise(this, e);
        }

        private void OnExecuteOnGroup(ExecuteOnGroupEventArgs e)
        {
            ExecuteOnGroup.Raise(this, e);
        }

        private void OnExecuteOnServer(ExecuteOnServerEventArgs e)
        {
            ExecuteOnServer.Raise(this, e);
        }

        private void OnNodeDoubleClicked(ConnectionDetailsEventArgs e)
        {
            NodeDoubleClicked.Raise(this, e);
        }

        private void OnOpenNewEditor(OpenNewEditorWithDatabaseContextEventArgs e)
        {
            OpenNewEditor.Raise(this, e);
        }

        private void OnRegistrationEditNeeded(RegistrationEditNeededEventArgs e)
        {
            RegistrationEditNeeded.Raise(this, e);
        }

        private void OnSelectiveExecuteOnGroup(SelectiveExecuteOnGroupEventArgs e)
        {
            SelectiveExecuteOnGroup.Raise(this, e);
        }

        private void OnSelectiveExecuteOnServer(SelectiveExecuteOnServerEventArgs e)
        {
            SelectiveExecuteOnServer.Raise(this, e);
        }

        private void OnSnapshotRequested(ConnectionDetailsEventArgs e)
        {
            SnapshotRequested.Raise(this, e);
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle showing a
        /// database add menu
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void AddRegistrationClick(object sender, EventArgs e)
        {
            GroupNode gn = GetSelectedGroupNode();
            if (gn == null)
            {
                return;
            }

            GroupEntry ge = gn.RegistrationGroupEntry;
            if (ge == null)
            {
                return;
            }

            using (var dr = new DatabaseRegistration())
            {
                // The dialog is owned by the parent form when there is one so that it stays on top
                // of it.
                if (Parent is Form)
                {
                    dr.ShowDialog(Parent);
                }
                else
                {
                    dr.ShowDialog();
                }

                int duplicateRegistrationsEncountered = 0;

                // Each selected connection string is checked on its own. A registration for the
                // same server and database in the group, under any credentials, counts as a
                // duplicate and is only counted for the warning.
                foreach (string dbcd in dr.RegistrationsSelected)
                {
                    // Registration must not be a duplicate in the group
                    if (!ge.Registrations.Any(dbcdCheck => ConnectionStringHelper.ServerAndDatabaseAreEqual(dbcdCheck, dbcd)))
                    {
                        ge.Registrations.Add(dbcd);
                        var dtvreaea = new DatabasesTreeRegistrationAddedEventArgs(
                            dbcd, ge);
                        // The sender is null, so this tree adds its node through
                        // ProcessRegistrationAdded like every other tree.
                        _dtvs.DistributeEvent(null, dtvreaea);
                    }
                    else
                    {
                        duplicateRegistrationsEncountered++;
                    }
                }

                if (duplicateRegistrationsEncountered > 0)
                {
                    WarningDialog.Show(
                        Strings.DatabasesTreeView_Database_s__Already_Registered, Strings.DatabasesTreeView_One_or_more_selected_databases_were_already_registered_in_the_selected_group__These_have_not_been_added_again_, Application.ProductName, Parent);
                }
            }
        }

        /// <summary>
        /// This method should apply a change to the known server list.
        /// </summary>
        /// <param name="dccp">
        /// The control with the new password
        /// </param>
        /// <param name="connection">
        /// The connection being edited
        /// </param>
        private void ApplyChangeToKnownServers(DatabaseConnectorChangePassword dccp, SqlConnectionStringBuilder connection)
        {
            if (_dtvs.DatabaseList.KnownServers == null)
            {
                return;
            }

            foreach (KnownServerRecord ksr in _dtvs.DatabaseList.KnownServers)
            {
                if (ksr.ServerName == null)
                {
                    continue;
                }

                if (!ksr.ServerName.Equals(connection.DataSource, StringComparison.OrdinalIgnoreCase))
                {
                    continue;
                }

                foreach (KnownServerCredential ksc in ksr.Credentials)
                {
                    // Windows-authenticated credentials are never given the new SQL password. A
                    // null user name is skipped so the case-insensitive comparison below cannot
                    // throw.
                    if (ksc.UseIntegratedSecurity)
                    {
                        continue;
                    }

                    if (ksc.UserName == null)
                    {
                        continue;
                    }

                    if (!ksc.UserName.Equals(connection.UserID, StringComparison.OrdinalIgnoreCase))
                    {
                        continue;
                    }

                    ksc.Password = dccp.NewPassword;
                }
            }
        }

        /// <summary>
        /// This method should apply a change to the groups in the group tree.
        /// </summary>
        /// <param name="connection">
        /// The connection being edited
        /// </param>
        /// <param name="dccp">
        /// The control with the new password
        /// </param>
        private void ApplyChangeToGroups(SqlConnectionStringBuilder connection, DatabaseConnectorChangePassword dccp)
        {
            if (_dtvs.DatabaseList.GroupEntries == null)
            {
                return;
            }

            foreach (GroupEntry ge in _dtvs.DatabaseList.GroupEntries)
            {
                // An index loop is used because each matching entry is replaced in place with a
                // rebuilt string. A foreach could not assign back to the list.
                for (int i = 0; i < ge.Registrations.Count; i++)
                {
                    var sqlb = new SqlConnectionStringBuilder(ge.Registrations[i]);
                    if (!sqlb.DataSource.Equals(connection.DataSource, StringComparison.OrdinalIgnoreCase))
                    {
                        continue;
                    }

                    // UserID is an empty string, not null, when it is not set, so the comparison
                    // does not throw for integrated-security registrations. Those are then skipped
                    // by the next check.
                    if (!sqlb.UserID.Equals(connection.UserID, StringComparison.OrdinalIgnoreCase))
                    {
                        continue;
                    }

                    // Integrated-security entries keep no password, so they are left untouched
                    // even when the server and user match.
                    if (sqlb.IntegratedSecurity)
                    {
                        continue;
                    }

                    sqlb.Password = dccp.NewPassword;
                    ge.Registrations[i] = sqlb.ConnectionString;
                }
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle browsing database objects.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void DatabaseMenuBrowseObjectsClick(object sender, EventArgs e)
        {
            string connectionDetails;
            if (GetSelectedDatabaseNodeDetails(out connectionDetails))
            {
                CheckPasswordChangeNeeded(connectionDetails);
                OnBrowseObjects(new BrowseObjectsEventArgs(null, connectionDetails));
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle database information view.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void DatabaseMenuDatabaseInformationClick(object sender, EventArgs e)
        {
            string connectionDetails;
            if (GetSelectedDatabaseNodeDetails(out connectionDetails))
            {
                CheckPasswordChangeNeeded(connectionDetails);
                OnDatabaseInformation(new DatabaseInformationEventArgs(null, connectionDetails));
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle execution on a single database.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void DatabaseMenuExecuteHereClick(object sender, EventArgs e)
        {
            string connectionDetails;
            if (GetSelectedDatabaseNodeDetails(out connectionDetails))
            {
                CheckPasswordChangeNeeded(connectionDetails);
                OnExecuteOnDatabase(new ExecuteOnDatabaseEventArgs(null, connectionDetails));
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle execution on all databases on a server.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void DatabaseMenuExecuteOnThisServerClick(object sender, EventArgs e)
        {
            KnownServerRecord serverRecord;
            if (GetSelectedDatabaseNodeDetails(out serverRecord))
            {
                OnExecuteOnServer(new ExecuteOnServerEventArgs(serverRecord));
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle showing an
        /// editor with this database in context.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void DatabaseMenuOpenNewEditorClick(object sender, EventArgs e)
        {
            string connectionDetails;
            if (GetSelectedDatabaseNodeDetails(out connectionDetails))
            {
                CheckPasswordChangeNeeded(connectionDetails);
                OnOpenNewEditor(new OpenNewEditorWithDatabaseContextEventArgs(null, connectionDetails));
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle refresh connectivity status.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void DatabaseMenuRefreshConnectivityClick(object sender, EventArgs e)
        {
            if (_dtvs == null)
            {
                return;
            }

            _dtvs.BeginConnectivityChecking(false);
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle selective
        /// execution on all databases on a server.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void DatabaseMenuSelectiveExecuteOnThisServerClick(object sender, EventArgs e)
        {
            KnownServerRecord serverRecord;
            if (GetSelectedDatabaseNodeDetails(out serverRecord))
            {
                OnSelectiveExecuteOnServer(new SelectiveExecuteOnServerEventArgs(serverRecord));
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle the setting of a new context.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void DatabaseMenuSetAsEditorContextClick(object sender, EventArgs e)
        {
            string connectionDetails;
            if (GetSelectedDatabaseNodeDetails(out connectionDetails))
            {
                var ctx = new DatabaseConnectionDetailsWithGroup(connectionDetails, null);
                SetContext(ctx);
            }
        }

        private void DatabaseMenuStripOpening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // The menu item is disabled when context setting is inhibited. Double-click and
            // SetContext can still change the context.
            databaseMenuSetAsEditorContext.Enabled = !InhibitContextSetting;
        }

        private void DatabaseMenuTakeSnapshotClick(object sender, EventArgs e)
        {
            string connectionDetails;
            if (GetSelectedDatabaseNodeDetails(out connectionDetails))
            {
                CheckPasswordChangeNeeded(connectionDetails);
                TakeSnapshot(connectionDetails);
            }
        }

        /// <summary>
        /// This TreeView handler tracks when we have collapsed a node.
        /// We'll raise the Collapsed event.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void DatabasesTreeViewAfterCollapse(object sender, TreeViewEventArgs e)
        {
            // Only drag-drop nodes are synchronised. The tree's own built-in nodes of other types
            // are not distributed.
            if (!(e.Node is DragDropTreeNode))
            {
                return;
            }
            var datn = e.Node as DragDropTreeNode;

            // The event is distributed with this tree as the sender. Unlike the events sent with a
            // null sender, the synchronizer can use that to tell the originating tree apart.
            _dtvs.DistributeEvent(this, new DatabasesTreeNodeCollapsedEventArgs(datn));
            if (e.Node is GroupNode)
            {
                var dgn = e.Node as GroupNode;
                // The folded state is written back to the shared group entry so that SeedTreeView
                // restores it the next time the tree is built.
                GroupEntry ge = _dtvs.FindGroupEntry(dgn.RegistrationGroupEntry.GroupName);
                if (ge != null)
                {
                    ge.Folded = true;
                }
            }
        }

        /// <summary>
        /// This treeview handler tracks when we have expanded a node.
        /// We'll raise the Expanded event.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void DatabasesTreeViewAfterExpand(object sender, TreeViewEventArgs e)
        {
            if (!(e.Node is DragDropTreeNode))
            {
                return;
            }
            var datn = e.Node as DragDropTreeNode;

            _dtvs.DistributeEvent(this, new DatabasesTreeNodeExpandedEventArgs(datn));
            if (e.Node is GroupNode)
            {
                var dgn = e.Node as GroupNode;
                GroupEntry ge = _dtvs.FindGroupEntry(dgn.RegistrationGroupEntry.GroupName);
                if (ge != null)
                {
                    ge.Folded = false;
                }
            }
        }

        /// <summary>
        /// This treeview handler tracks when we have finished editing a label.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void DatabasesTreeViewAfterLabelEdit(object sender, NodeLabelEditEventArgs e)
        {
            // In read-only mode no label edit is ever committed, even though BeforeLabelEdit
            // should already have cancelled it.
            if (_readOnly)
            {
                e.CancelEdit = true;
            }
            else if (e.Node is GroupNode)
            {
                // An empty or cancelled label, where Label is null, keeps the old name, so a group
                // can never get an empty name.
                if (!string.IsNullOrEmpty(e.Label))
                {
                    var gn = e.Node as GroupNode;
                    // The model entry, the node text and the other trees are all updated. Lookups
                    // by group name in every tree rely on these staying equal.
                    gn.RegistrationGroupEntry.GroupName = e.Label;
                    e.Node.Text = e.Label;
                    _dtvs.DistributeEvent(this, new DatabasesTreeNodeRenamedEventArgs(gn, e.Label));
                }
                else
                {
                    e.CancelEdit = true;
                }
            }
        }

        /// <summary>
        /// This treeview handler tracks beginning an edit on a label.
        /// Now used to turn off editing on non-group nodes.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void DatabasesTreeViewBeforeLabelEdit(object sender, NodeLabelEditEventArgs e)
        {
            // Only group nodes can be renamed. Registrations, servers and databases take their
            // text from their data.
            if (!(e.Node is GroupNode) || _readOnly)
            {
                e.CancelEdit = true;
            }
        }

        /// <summary>
        /// This treeview handler checks whether a dragged node may be dropped on a group.
        /// </summary>
        /// <param name="sender">object that shot the event handler</param>
        /// <param name="e">event arguments</param>
        private void DatabasesTreeViewCheckDroppable(object sender, DragDropTreeEventArgs e)
        {
            if (_dtvs == null)
            {
                return;
            }

            if (e.TargetNode is GroupNode)
            {
                var target = e.TargetNode as GroupNode;
                string dbcdToCheck = null;
                if (e.SourceNode is RegistrationNode)
                {
                    var regNode = e.SourceNode as RegistrationNode;
                    dbcdToCheck = regNode.ConnectionDetails;
                }
                else if (e.SourceNode is KnownDatabaseNode)
                {
                    var kdbNode = e.SourceNode as KnownDatabaseNode;
                    // A known database carries no registration string of its own, so it is
                    // compared using the connection string built with its server's default
                    // credentials.
                    dbcdToCheck = kdbNode.ConnectionDetailsWithDefaultCredentials;
                }

                // A drop is refused only when the target group already holds a registration for
                // the same server and database under any credentials. Sources that are neither
                // registrations nor known databases leave dbcdToCheck null and are not blocked
                // here.
                if ((dbcdToCheck != null) &&
                    target.RegistrationGroupEntry.Registrations.Any(
                        dbcd => ConnectionStringHelper.ServerAndDatabaseAreEqual(dbcd, dbcdToCheck)))
                {
                    e.Allowed = false;
                }
            }
        }

        private void DatabasesTreeViewCopyDropped(object sender, DragDropTreeEventArgs e)
        {
            if (e.TargetNode is GroupNode && e.SourceNode is RegistrationNode)
            {
                var gn = e.TargetNode as GroupNode;
                var rn = e.SourceNode as RegistrationNode;
                gn.RegistrationGroupEntry.Registrations.Add(rn.ConnectionDetails);
                _dtvs.DistributeEvent(
                    this, new DatabasesTreeRegistrationAddedEventArgs(rn.ConnectionDetails, gn.RegistrationGroupEntry));
            }
        }

        /// <summary>
        /// This method captures a mouse down action in the TreeView.
        /// </summary>
        /// <param name="sender">object that sent the event</param>
        /// <param name="e">event arguments</param>
        private void DatabasesTreeViewMouseDown(object sender, MouseEventArgs e)
        {
            // The node is looked up from the live cursor position rather than from e.Location. It
            // is then stored so the Opening handlers can tailor their menus to the node that was
            // clicked.
            TreeNode tn = GetNodeAt(PointToClient(Cursor.Position));
            _lastMouseDownNode = tn;

            // Clicking empty space removes the context menu so that no menu opens for nothing.
            if (tn == null)
            {
                ContextMenuStrip = null;
                return;
            }

            // Selecting on mouse down makes the menu handlers, which read SelectedNode, act on the
            // node that was right-clicked.
            SelectedNode = tn;

            // Listeners may cancel the menu or supply their own before the built-in menus are
            // chosen. A supplied strip always wins.
            var cmre = new ContextMenuRequestedEventArgs(tn);
            OnContextMenuRequest(cmre);
            if (cmre.Cancel)
            {
                ContextMenuStrip = null;
                return;
            }

            if (cmre.MenuStrip != null)
            {
                ContextMenuStrip = cmre.MenuStrip;
                return;
            }

            // The groups root shares the group menu. GroupMenuStripOpening disables the
            // group-specific items when the clicked node is not a single group.
            if (tn is GroupNode || tn is GroupsNode)
            {
                ContextMenuStrip = groupMenuStrip;
                return;
            }

            if (tn is RegistrationNode)
            {
                ContextMenuStrip = registrationMenuStrip;
                return;
            }

            if (tn is ServersNode || tn is KnownServerNode)
            {
                ContextMenuStrip = serverMenuStrip;
                return;
            }

            if (tn is KnownDatabaseNode)
            {
                ContextMenuStrip = databaseMenuStrip;
                return;
            }
        }

        private void DatabasesTreeViewMoveDropped(object sender, DragDropTreeEventArgs e)
        {
            if (e.TargetNode is GroupNode && e.SourceNode is RegistrationNode)
            {
                var rn = e.SourceNode as RegistrationNode;
                var target = e.TargetNode as GroupNode;

                // The source group is found by the parent node's display text. This relies on a
                // group node's text always matching its GroupEntry name, which the rename paths
                // keep in step.
                string sourceGroupName = e.SourceParentNode.Text;
                GroupEntry ge = _dtvs.FindGroupEntry(sourceGroupName);
                // The entry is removed from the old group and added to the target before the event
                // is distributed. Receiving trees rebuild their nodes from the event, not from the
                // lists.
                ge.Registrations.Remove(rn.ConnectionDetails);
                target.RegistrationGroupEntry.Registrations.Add(rn.ConnectionDetails);
                _dtvs.DistributeEvent(
                    this, new DatabasesTreeRegistrationMovedEventArgs(rn.ConnectionDetails,
                                                                      target.RegistrationGroupEntry, ge));
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1", Justification = "KeyEventArgs is never null according to R#.")]
        public void DatabasesTreeViewKeyUp(object sender, KeyEventArgs e)
        {
            // Insert and Delete shortcuts are ignored in read-only trees.
            if (_readOnly)
            {
                return;
            }

            switch (e.KeyCode)
            {
                case Keys.Insert:
                    {
                        TreeNode selectedNode = SelectedNode;
                        if (selectedNode is GroupsNode)
                        {
                            GroupMenuAddGroupClick(this, EventArgs.Empty);
                            break;
                        }

                        if (selectedNode is GroupNode)
                        {
                            AddRegistrationClick(this, EventArgs.Empty);
                            break;
                        }

                        if (selectedNode is ServersNode)
                        {
                            ServerMenuConnectToServerClick(this, EventArgs.Empty);
                            break;
                        }
                    }
                    break;

                case Keys.Delete:
                    {
                        TreeNode selectedNode = SelectedNode;
                        if (selectedNode is RegistrationNode)
                        {
                            CheckRemoveRegistration();
                            break;
                        }

                        if (selectedNode is GroupNode)
                        {
                            GroupMenuRemoveThisGroupClick(this, EventArgs.Empty);
                            break;
                        }
                    }
                    break;
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle execution.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void ExecuteOnThisGroupClick(object sender, EventArgs e)
        {
            GroupNode gn = GetSelectedGroupNode();
            if (gn == null)
            {
                return;
            }

            if (gn.RegistrationGroupEntry == null)
            {
                return;
            }

            OnExecuteOnGroup(new ExecuteOnGroupEventArgs(gn.RegistrationGroupEntry));
        }

        /// <summary>
        /// This method gets the selected database node.
        /// </summary>
        /// <returns>The selected database node, or null.</returns>
        private KnownDatabaseNode GetSelectedDatabaseNode()
        {
            if ((SelectedNode != null) && (SelectedNode is KnownDatabaseNode))
            {
                return SelectedNode as KnownDatabaseNode;
            }
            return null;
        }

        /// <summary>
        /// This method returns the selected database node's connection details.
        /// </summary>
        /// <param name="connectionDetails">
        /// The connection details.
        /// </param>
        /// <returns>
        /// True if the connection details is available, or false.
        /// </returns>
        private bool GetSelectedDatabaseNodeDetails(out string connectionDetails)
        {
            KnownDatabaseNode kdn = GetSelectedDatabaseNode();

            if (kdn != null)
            {
                // For the node that holds the current context, the context's connection string is
                // returned instead of the node's. That keeps any alternate credential the user
                // connected with.
                if (_contextTreeNode == kdn)
                {
                    connectionDetails = _context.ConnectionDetails;
                    return true;
                }

                if (kdn.ConnectionDetails != null)
                {
                    connectionDetails = kdn.ConnectionDetails;
                    return true;
                }
            }

            connectionDetails = null;
            return false;
        }

        private bool GetSelectedDatabaseNodeDetails(out KnownServerRecord serverRecord)
        {
            KnownDatabaseNode kdn = GetSelectedDatabaseNode();

            if (kdn != null)
            {
                serverRecord = kdn.ServerEntry;
                return true;
            }

            serverRecord = null;
            return false;
        }

        /// <summary>
        /// This method gets the selected group node.
        /// </summary>
        /// <returns>The selected group node, or null.</returns>
        private GroupNode GetSelectedGroupNode()
        {
            if (SelectedNode is RegistrationNode)
            {
                if (SelectedNode.Parent is GroupNode)
                {
                    return SelectedNode.Parent as GroupNode;
                }
            }
            else if (SelectedNode is GroupNode)
            {
                return SelectedNode as GroupNode;
            }

            return null;
        }

        /// <summary>
        /// This method gets the selected registration node.
        /// </summary>
        /// <returns>The selected registration node, or null.</returns>
        private RegistrationNode GetSelectedRegistrationNode()
        {
            if (SelectedNode != null && SelectedNode is RegistrationNode)
            {
                return SelectedNode as RegistrationNode;
            }

            return null;
        }

        private bool GetSelectedRegistrationNodeDetails(out GroupEntry registrationGroupEntry, out string connectionDetails)
        {
            return GetSelectedRegistrationNodeDetails(out registrationGroupEntry, out connectionDetails, out _);
        }

        /// <summary>
        /// This method returns the selected registration node information in two forms.
        /// </summary>
        /// <param name="registrationGroupEntry">
        /// The selected registration node's group.
        /// </param>
        /// <param name="connectionDetails">
        /// The selected registration node's registration details.
        /// </param>
        /// <param name="selectedNode">
        /// The selected registration node.
        /// </param>
        /// <returns>
        /// True if the connection details is available, or false.
        /// </returns>
        private bool GetSelectedRegistrationNodeDetails(
            out GroupEntry registrationGroupEntry, out string connectionDetails, out RegistrationNode selectedNode)
        {
            // we want the selected node
            RegistrationNode rn = GetSelectedRegistrationNode();
            if (rn != null)
            {
                if (rn.Parent is GroupNode)
                {
                    var gn = rn.Parent as GroupNode;

                    if (gn.RegistrationGroupEntry != null && rn.ConnectionDetails != null)
                    {
                        registrationGroupEntry = gn.RegistrationGroupEntry;
                        connectionDetails = rn.ConnectionDetails;
                        selectedNode = rn;
                        return true;
                    }
                }
            }

            registrationGroupEntry = null;
            connectionDetails = null;
            selectedNode = null;
            return false;
        }

        /// <summary>
        /// This menu handler adds a new group to the TreeView with a unique name.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void GroupMenuAddGroupClick(object sender, EventArgs e)
        {
            string groupName = Strings.DatabasesTreeView_New_Group;

            // find a unique new group name
            GroupEntry ge = _dtvs.FindGroupEntry(groupName);
            if (ge != null)
            {
                // Naming starts at 2 and counts up until an unused name is found. Example: if the
                // plain name and the number 2 variant exist, the new group gets the number 3
                // variant. Lookups go through FindGroupEntry, so the case rules used there decide
                // what counts as taken.
                int i = 2;
                while (ge != null)
                {
                    groupName = String.Format(
                        CultureInfo.CurrentCulture, Strings.DatabasesTreeView_New_Group__0_, i);
                    ge = _dtvs.FindGroupEntry(groupName);
                    i++;
                }
            }

            var ge2 = new GroupEntry(groupName, false);
            // The flag is set only around the Add call. The group-added event that the list raises
            // while the call is running is what lets ProcessGroupAdded put the new node straight
            // into rename mode. In other trees and at other times the flag is false, so they add
            // the node without editing it.
            _currentlyAdding = true;
            _dtvs.DatabaseList.GroupEntries.Add(ge2);
            _currentlyAdding = false;
        }

        /// <summary>
        /// This menu handler clears the connectivity status of the group's registrations
        /// and starts a new connectivity check.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void GroupMenuRefreshConnectivityClick(object sender, EventArgs e)
        {
            if (SelectedNode != null && SelectedNode is GroupNode)
            {
                var gn = SelectedNode as GroupNode;
                // Only this group's cached results are cleared, but the check that follows is
                // global.
                foreach (string registration in gn.RegistrationGroupEntry.Registrations)
                {
                    ConnectivityChecker.Instance.ClearConnectivityStatus(registration);
                }

                // force immediate update of everything
                if (_dtvs != null)
                {
                    _dtvs.BeginConnectivityChecking(false);
                }
            }
        }

        /// <summary>
        /// This menu handler removes all registrations from the TreeView for this group and
        /// then removes the group itself.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void GroupMenuRemoveThisGroupClick(object sender, EventArgs e)
        {
            if (SelectedNode != null && SelectedNode is GroupNode)
            {
                var gn = SelectedNode as GroupNode;
                // An empty group is removed without asking. Removing it from the shared list is
                // what triggers the group-deleted processing in the trees.
                if (gn.RegistrationGroupEntry.Registrations.Count == 0)
                {
                    _dtvs.DatabaseList.GroupEntries.Remove(gn.RegistrationGroupEntry);
                }
                else
                {
                    if (YesNoDialog.Show(
                            DialogType.Warning, Strings.DatabasesTreeView_Group_Not_Empty,
                            string.Format(
                                CultureInfo.CurrentCulture,
                                Strings.DatabasesTreeView_The_group__0__is_not_empty___are_you_sure_you_want_to_remove_it_,
                                gn.RegistrationGroupEntry.GroupName),
                            Application.ProductName, Parent))
                    {
                        _dtvs.DatabaseList.GroupEntries.Remove(gn.RegistrationGroupEntry);
                    }
                }
            }
        }

        /// <summary>
        /// This menu handler forces the group to enter edit mode.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void GroupMenuRenameThisGroupClick(object sender, EventArgs e)
        {
            if (SelectedNode != null)
            {
                SelectedNode.BeginEdit();
            }
        }

        private void GroupMenuStripOpening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // _lastMouseDownNode is used instead of SelectedNode because it is the node under the
            // click that opened this menu. On the groups root only Add Group and Hide stay usable.
            var gn = _lastMouseDownNode as GroupNode;
            if (gn != null)
            {
                string groupName = gn.RegistrationGroupEntry.GroupName;
                groupMenuAddRegistration.Enabled = true;
                groupMenuExecuteOnThisGroup.Text = String.Format(
                    CultureInfo.CurrentCulture, Strings.DatabasesTreeView_Execute__On_Group___0__,
                    groupName);
                groupMenuExecuteOnThisGroup.Enabled = true;
                groupMenuRemoveThisGroup.Text = String.Format(
                    CultureInfo.CurrentCulture, Strings.DatabasesTreeView_R_emove_Group___0__,
                    groupName);
                groupMenuRemoveThisGroup.Enabled = true;
                groupMenuRenameThisGroup.Text = String.Format(
                    CultureInfo.CurrentCulture, Strings.DatabasesTreeView__Rename_Group___0__,
                    groupName);

                groupMenuRenameThisGroup.Enabled = true;
                groupMenuSelectiveExecuteOnThisGroup.Text = String.Format(
                    CultureInfo.CurrentCulture,
                    Strings.DatabasesTreeView__Selective_Execute_On_Group___0__, groupName);
                groupMenuSelectiveExecuteOnThisGroup.Enabled = true;
                groupMenuRefreshConnectivity.Enabled = true;
            }
            else
            {
                groupMenuAddRegistration.Enabled = false;
                groupMenuExecuteOnThisGroup.Text = Strings.DatabasesTreeView_Execute__On_This_Group;
                groupMenuExecuteOnThisGroup.Enabled = false;
                groupMenuRemoveThisGroup.Text = Strings.DatabasesTreeView_R_emove_This_Group;
                groupMenuRemoveThisGroup.Enabled = false;
                groupMenuRenameThisGroup.Text = Strings.DatabasesTreeView__Rename_This_Group;
                groupMenuRenameThisGroup.Enabled = false;

                groupMenuSelectiveExecuteOnThisGroup.Text = Strings.DatabasesTreeView__Selective_Execute_On_This_Group;
                groupMenuSelectiveExecuteOnThisGroup.Enabled = false;
                groupMenuRefreshConnectivity.Enabled = false;
            }
        }

        private void HanldeNodeMouseDoubleClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            // Read-only trees only report double-clicks. Editable trees make the double-clicked
            // node the editor context.
            if (_readOnly)
            {
                var dltn = e.Node as DatabaseLeafTreeNode;
                if (dltn != null)
                {
                    string dbcd = dltn.ConnectionDetails;
                    if (dbcd != null)
                    {
                        CheckPasswordChangeNeeded(dbcd);
                        OnNodeDoubleClicked(new ConnectionDetailsEventArgs(dbcd));
                    }
                }
            }
            else
            {
                if (e.Node == null)
                {
                    return;
                }

                if (e.Node is RegistrationNode)
                {
                    SelectedNode = e.Node;
                    RegistrationMenuSetAsEditorContextClick(sender, EventArgs.Empty);
                }
                else if (e.Node is KnownDatabaseNode)
                {
                    SelectedNode = e.Node;
                    DatabaseMenuSetAsEditorContextClick(sender, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle hiding of
        /// the database panel.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void HideThisListClick(object sender, EventArgs e)
        {
            OnDatabasePanelHidden(new HideDatabasePanelEventArgs());
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle database object browsing.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void RegistrationMenuBrowseObjectsClick(object sender, EventArgs e)
        {
            GroupEntry ge;
            string connectionDetails;
            if (GetSelectedRegistrationNodeDetails(out ge, out connectionDetails))
            {
                CheckPasswordChangeNeeded(connectionDetails);
                OnBrowseObjects(new BrowseObjectsEventArgs(ge, connectionDetails));
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle database information view.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void RegistrationMenuDatabaseInformationClick(object sender, EventArgs e)
        {
            GroupEntry ge;
            string connectionDetails;
            if (GetSelectedRegistrationNodeDetails(out ge, out connectionDetails))
            {
                CheckPasswordChangeNeeded(connectionDetails);
                OnDatabaseInformation(new DatabaseInformationEventArgs(ge, connectionDetails));
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle credential editing.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void RegistrationMenuEditCredentialClick(object sender, EventArgs e)
        {
            // we want the selected node
            var rn = GetSelectedRegistrationNode();
            if (rn != null && rn.Parent is GroupNode)
            {
                var gn = rn.Parent as GroupNode;
                string dbcd = rn.ConnectionDetails;

                if (gn.RegistrationGroupEntry != null && dbcd != null)
                {
                    foreach (string connectionDetails in gn.RegistrationGroupEntry.Registrations)
                    {
                        // This uses reference or ordinal string equality, unlike the helper
                        // comparison used for editing the registration.
                        if (connectionDetails == dbcd)
                        {
                            var cneea = new CredentialEditNeededEventArgs(connectionDetails);
                            OnCredentialEditNeeded(cneea);

                            if (cneea.CredentialChanged)
                            {
                                var r = new DatabasesTreeRegistrationCredentialEditedEventArgs(
                                    cneea.ConnectionDetails, gn.RegistrationGroupEntry);
                                _dtvs.DistributeEvent(null, r);
                            }
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle registration editing.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void RegistrationMenuEditRegistrationClick(object sender, EventArgs e)
        {
            // we want the selected node
            var rn = GetSelectedRegistrationNode();
            if (rn != null && rn.Parent is GroupNode)
            {
                var gn = rn.Parent as GroupNode;
                string dbcd = rn.ConnectionDetails;

                if (gn.RegistrationGroupEntry != null && dbcd != null)
                {
                    foreach (string connectionDetails in gn.RegistrationGroupEntry.Registrations)
                    {
                        if (ConnectionStringHelper.AreEqual(connectionDetails, dbcd))
                        {
                            var rneea = new RegistrationEditNeededEventArgs(connectionDetails);
                            OnRegistrationEditNeeded(rneea);

                            if (rneea.ConnectionDetailsChanged)
                            {
                                // An edit is refused when it would point at the same server and
                                // database as a different registration in the same group. This
                                // keeps the one-registration-per-database rule that Add and drop
                                // enforce.
                                foreach (string dbcdOther in gn.RegistrationGroupEntry.Registrations)
                                {
                                    if (!ConnectionStringHelper.ServerAndDatabaseAreEqual(dbcdOther, connectionDetails)
                                        && ConnectionStringHelper.ServerAndDatabaseAreEqual(dbcdOther, rneea.ConnectionDetails))
                                    {
                                        ErrorDialog.Show(Strings.DatabasesTreeView_Registration_Edit_Failed, Strings.DatabasesTreeView_Cannot_edit_a_registration_to_be_pointing_to_the_same_database_as_another_registration_in_the_same_group_, Application.ProductName, Parent);
                                        return;
                                    }
                                }

                                var r = new DatabasesTreeRegistrationEditedEventArgs(
                                    dbcd, rneea.ConnectionDetails, gn.RegistrationGroupEntry);
                                _dtvs.DistributeEvent(null, r);
                            }

                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle execution.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void RegistrationMenuExecuteHereClick(object sender, EventArgs e)
        {
            GroupEntry ge;
            string connectionDetails;

            if (GetSelectedRegistrationNodeDetails(out ge, out connectionDetails))
            {
                CheckPasswordChangeNeeded(connectionDetails);
                OnExecuteOnDatabase(new ExecuteOnDatabaseEventArgs(ge, connectionDetails));
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle showing an
        /// editor with this database in context.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void RegistrationMenuOpenNewEditorClick(object sender, EventArgs e)
        {
            GroupEntry ge;
            string connectionDetails;

            if (GetSelectedRegistrationNodeDetails(out ge, out connectionDetails))
            {
                CheckPasswordChangeNeeded(connectionDetails);
                OnOpenNewEditor(new OpenNewEditorWithDatabaseContextEventArgs(ge, connectionDetails));
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle refresh connectivity status.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void RegistrationMenuRefreshConnectivityClick(object sender, EventArgs e)
        {
            string connectionDetails;
            if (GetSelectedRegistrationNodeDetails(out _, out connectionDetails) && _dtvs != null)
            {
                ConnectivityChecker.Instance.ClearConnectivityStatus(connectionDetails);
                _dtvs.BeginConnectivityChecking(false);
            }
        }

        /// <summary>
        /// This method handles the deletion of any registration node that is currently selected.
        /// </summary>
        void RegistrationMenuRemoveRegistrationClick(object sender, EventArgs e)
        {
            GroupEntry ge;
            string connectionDetails;
            if (GetSelectedRegistrationNodeDetails(out ge, out connectionDetails))
            {
                RemoveRegistration(connectionDetails, ge);
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle the setting of a new default
        /// context.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void RegistrationMenuSetAsDefaultEditorContextClick(object sender, EventArgs e)
        {
            GroupEntry ge;
            string connectionDetails;
            if (GetSelectedRegistrationNodeDetails(out ge, out connectionDetails, out _))
            {
                // The default is reported to this tree's listeners, and every tree, this one
                // included, moves its default image.
                OnDatabaseDefaultContextSet(new DatabaseDefaultContextSetEventArgs(ge, connectionDetails));
                _dtvs.DistributeEvent(
                    null, new DatabasesTreeRegistrationSetAsDefaultEventArgs(connectionDetails, ge));
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle the setting of a new context.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void RegistrationMenuSetAsEditorContextClick(object sender, EventArgs e)
        {
            GroupEntry ge;
            string connectionDetails;
            if (GetSelectedRegistrationNodeDetails(out ge, out connectionDetails))
            {
                var ctx = new DatabaseConnectionDetailsWithGroup(connectionDetails, ge);
                SetContext(ctx);
            }
        }

        private void RegistrationMenuStripOpening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            registrationMenuSetAsEditorContext.Enabled = !InhibitContextSetting;
        }

        private void RegistrationMenuTakeSnapshotClick(object sender, EventArgs e)
        {
            string connectionDetails;
            if (GetSelectedRegistrationNodeDetails(out _, out connectionDetails))
            {
                TakeSnapshot(connectionDetails);
            }
        }

        private void RemoveRegistration(string dbcd, GroupEntry ge)
        {
            // The event arguments are built from the values before removal. All trees, including
            // this one, then drop the node through ProcessRegistrationDeleted.
            var dtvreaea = new DatabasesTreeRegistrationDeletedEventArgs(dbcd, ge);
            ge.Registrations.Remove(dbcd);
            _dtvs.DistributeEvent(null, dtvreaea);
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle execution.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void SelectiveExecuteOnThisGroupClick(object sender, EventArgs e)
        {
            GroupNode gn = GetSelectedGroupNode();
            if (gn != null && gn.RegistrationGroupEntry != null)
            {
                OnSelectiveExecuteOnGroup(new SelectiveExecuteOnGroupEventArgs(gn.RegistrationGroupEntry));
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle connecting to another server.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void ServerMenuConnectToServerClick(object sender, EventArgs e)
        {
            using (var ctd = new ConnectToDatabase())
            {
                // this will trigger "Server Only Mode"
                ctd.AllowServerOnly = true;

                if (ctd.ShowDialog(Parent) == DialogResult.OK)
                {
                    SetContext(ctd.Result);
                }
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle connecting to a server.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void ServerMenuConnectToThisServerClick(object sender, EventArgs e)
        {
            if (SelectedNode != null && SelectedNode is KnownServerNode)
            {
                var ksn = SelectedNode as KnownServerNode;
                // This connects to the server's master database with the first stored credential.
                // A server with no credentials does nothing.
                if (ksn.ServerEntry != null && ksn.ServerEntry.Credentials.Count > 0)
                {
                    // Just create a connection to master
                    var sqlb = new SqlConnectionStringBuilder
                        {
                            DataSource = ksn.ServerEntry.ServerName,
                            InitialCatalog = "master",
                            UserID = ksn.ServerEntry.Credentials[0].UserName,
                            Password = ksn.ServerEntry.Credentials[0].Password,
                            IntegratedSecurity = ksn.ServerEntry.Credentials[0].UseIntegratedSecurity
                        };

                    string ctx = sqlb.ConnectionString;
                    SetContext(ctx);
                }
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle execution.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void ServerMenuExecuteOnThisServerClick(object sender, EventArgs e)
        {
            if (SelectedNode != null && SelectedNode is KnownServerNode)
            {
                var ksn = SelectedNode as KnownServerNode;
                if (ksn.ServerEntry != null)
                {
                    OnExecuteOnServer(new ExecuteOnServerEventArgs(ksn.ServerEntry));
                }
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle a request to
        /// refresh connectivity status.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void ServerMenuRefreshConnectivityClick(object sender, EventArgs e)
        {
            if (_dtvs == null)
            {
                return;
            }

            _dtvs.BeginConnectivityChecking(false);
        }

        /// <summary>
        /// This menu handler removes a known server from the known server list and from
        /// the tree view.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void ServerMenuRemoveThisServerClick(object sender, EventArgs e)
        {
            if (SelectedNode != null && SelectedNode is KnownServerNode)
            {
                var ksn = SelectedNode as KnownServerNode;
                RemoveServerNode(ksn);
            }
        }

        /// <summary>
        /// This menu handler raises the event to fire to handle selective execution.
        /// </summary>
        /// <param name="sender">
        /// Object that fired this event.
        /// </param>
        /// <param name="e">
        /// Arguments that control this event.
        /// </param>
        private void ServerMenuSelectiveExecuteOnThisServerClick(object sender, EventArgs e)
        {
            if (SelectedNode != null && SelectedNode is KnownServerNode)
            {
                var ksn = SelectedNode as KnownServerNode;
                if (ksn.ServerEntry != null)
                {
                    OnSelectiveExecuteOnServer(new SelectiveExecuteOnServerEventArgs(ksn.ServerEntry));
                }
            }
        }

        private void ServerMenuStripOpening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Same as the group menu. The server-specific items are enabled only when a single
            // known server was clicked, and InhibitContextSetting then overrides both connect
            // items.
            var ksn = _lastMouseDownNode as KnownServerNode;
            if (ksn != null)
            {
                serverMenuConnectToThisServer.Text = String.Format(
                    CultureInfo.CurrentCulture, Strings.DatabasesTreeView__Connect_To__0_,
                    ksn.ServerEntry.ServerName);

                serverMenuConnectToThisServer.Enabled = true;
                serverMenuRefreshConnectivity.Enabled = true;
            }
            else
            {
                serverMenuConnectToThisServer.Text = Strings.DatabasesTreeView__Connect_To_This_Server;
                serverMenuConnectToThisServer.Enabled = false;
                serverMenuRefreshConnectivity.Enabled = false;
            }

            if (InhibitContextSetting)
            {
                serverMenuConnectToThisServer.Enabled = false;
                serverMenuConnectToServer.Enabled = false;
            }
            else
            {
                serverMenuConnectToServer.Enabled = true;
            }
        }

        private void TakeSnapshot(string dbcd)
        {
            // Callers that already checked run the password check a second time here.
            CheckPasswordChangeNeeded(dbcd);
            OnSnapshotRequested(new ConnectionDetailsEventArgs(dbcd));
        }

        #endregion

        #region Other Methods and Operators

        private TreeNode AddKnownServerNode(TreeNode parentNode, KnownServerRecord ksr, bool isNew)
        {
            var ksn = new KnownServerNode(ksr, isNew);
            // Databases are added in ordinal-sorted name order. Each one is checked against the
            // current context so that a context with no group can attach to a known database while
            // the tree is being built.
            foreach (var kdn in ksr.DatabaseNames.OrderBy(x => x).Select(s => new KnownDatabaseNode(s, ksr)))
            {
                kdn.Tag = ksr;
                kdn.CredentialChoiceNeeded += DatabaseNodeCredentialChoiceNeeded;
                ksn.Nodes.Add(kdn);

                if (_context != null)
                {
                    // Only a context with no group is matched here. A context with a group is
                    // matched against registrations in SeedTreeView instead.
                    if (ConnectionStringHelper.ServerAndDatabaseAreEqual(_context.ConnectionDetails, kdn.ConnectionDetails)
                        && _context.Group == null)
                    {
                        SetContextToNode(kdn, new DatabaseConnectionDetailsWithGroup(kdn.ConnectionDetails, null));
                    }
                }
            }

            parentNode.Nodes.Add(ksn);

            return ksn;
        }

        /// <summary>
        /// This method should be called by the database nodes when they would like to get the
        /// credentials to a certain database.
        /// </summary>
        /// <param name="sender">
        /// The originator of the event.
        /// </param>
        /// <param name="e">
        /// The network credential desired.
        /// </param>
        private void DatabaseNodeCredentialChoiceNeeded(object sender, CredentialChoiceNeededEventArgs e)
        {
            OnCredentialChoiceNeeded(e);
        }

        /// <summary>
        /// With matchAnyCredential the first registration for the same server and database in any
        /// group is returned, whatever its credentials. Without it the full connection string must
        /// match. A null dbcd always returns null.
        /// </summary>
        private RegistrationNode GetAnyRegistrationNode(string dbcd, bool matchAnyCredential)
        {
            if (dbcd == null)
            {
                return null;
            }

            GroupsNode gn = GetGroupsNode();
            if (gn != null)
            {
                foreach (RegistrationNode rn in gn.Nodes.OfType<GroupNode>()
                                                  .SelectMany(gn1 => gn1.Nodes.OfType<RegistrationNode>())
                                                  .Where(rn1 => rn1.ConnectionDetails != null))
                {
                    if (matchAnyCredential)
                    {
                        if (!ConnectionStringHelper.ServerAndDatabaseAreEqual(rn.ConnectionDetails, dbcd))
                        {
                            continue;
                        }

                        return rn;
                    }
                    if (ConnectionStringHelper.AreEqual(rn.ConnectionDetails, dbcd))
                    {
                        return rn;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Maps the current context's connection state to a state-image index. Successful splits
        /// into two images depending on whether the context was matched with other credentials.
        /// Connecting, and any other value, falls back to the connecting image.
        /// </summary>
        private int GetConnectionStateImage()
        {
            switch (_currentConnectionState)
            {
                case ConnectedState.Successful:
                    return _alternateCredentialConnection ? (int)StateImages.ConnectedWithAlternateCredential : (int)StateImages.Connected;

                case ConnectedState.Failed:
                    return (int)StateImages.ConnectFailed;

                default:
                    return (int)StateImages.Connecting;
            }
        }

        /// <summary>
        /// This method gets the specific database node.
        /// </summary>
        /// <returns>The specific database node, or null.</returns>
        private KnownDatabaseNode GetDatabaseNode(string serverName, string databaseName)
        {
            if (string.IsNullOrEmpty(serverName))
            {
                return null;
            }

            if (string.IsNullOrEmpty(databaseName))
            {
                return null;
            }

            var serverNode = GetServerNode(serverName);
            if (serverNode == null)
            {
                return null;
            }

            // Database names are compared case-insensitively against the node text, the same way
            // server names are compared in GetServerNode.
            return
                serverNode.Nodes.OfType<KnownDatabaseNode>().FirstOrDefault(
                    kdn => String.Equals(kdn.Text, databaseName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// This method recursively goes throught the entire TreeView using the source node's internal path
        /// to find the equivalent node in this TreeView.
        /// </summary>
        /// <param name="sourceNode">
        /// The source node we're trying to clone to.
        /// </param>
        /// <returns>
        /// Null if not found, or the TreeNode of the equivalent node.
        /// </returns>
        private TreeNode GetEquivalentNode(TreeNode sourceNode)
        {
            // Nodes are matched by their data, not by position. Group by name, server by name,
            // database by server name plus its text, so trees with different ordering or expansion
            // still line up. Registration nodes are not matched and return null.
            if (sourceNode is ServersNode || sourceNode is GroupsNode)
            {
                // The two root nodes are unique per tree, so they are matched by type alone.
                return Nodes.Cast<TreeNode>().FirstOrDefault(tn => (tn.GetType() == sourceNode.GetType()));
            }

            var gn = sourceNode as GroupNode;
            if (gn != null)
            {
                if (gn.RegistrationGroupEntry != null)
                {
                    return GetGroupNode(gn.RegistrationGroupEntry.GroupName);
                }
            }
            else
            {
                var ksn = sourceNode as KnownServerNode;
                if (ksn != null)
                {
                    if (ksn.ServerEntry != null)
                    {
                        return GetServerNode(ksn.ServerEntry.ServerName);
                    }
                }
                else
                {
                    var kdn = sourceNode as KnownDatabaseNode;
                    if (kdn?.ServerEntry != null)
                    {
                        return GetDatabaseNode(kdn.ServerEntry.ServerName, kdn.Text);
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// This method gets a group node with a specific name.
        /// </summary>
        /// <param name="groupName">
        /// The group name we're looking for.
        /// </param>
        /// <returns>
        /// The specified group's node.
        /// </returns>
        private GroupNode GetGroupNode(string groupName)
        {
            if (string.IsNullOrEmpty(groupName))
            {
                return null;
            }

            var groupsNode = GetGroupsNode();
            if (groupsNode == null)
            {
                return null;
            }

            return
                groupsNode.Nodes.OfType<GroupNode>().Where(gn => gn.RegistrationGroupEntry != null).
                    FirstOrDefault(gn => String.Equals(gn.RegistrationGroupEntry.GroupName, groupName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// This method gets the groups node.
        /// </summary>
        /// <returns>
        /// The groups node.
        /// </returns>
        private GroupsNode GetGroupsNode()
        {
            return Nodes.OfType<GroupsNode>().FirstOrDefault();
        }

        /// <summary>
        /// This method gets a registration node with a specific name and dbcd.
        /// </summary>
        /// <param name="groupName">
        /// The group name we're confirming.
        /// </param>
        /// <param name="dbcd">
        /// The connection details for that group.
        /// </param>
        /// <param name="matchAnyCredential">
        /// Whether or not to match any credential against the dbcd (essentially matching server and
        /// database).
        /// </param>
        /// <returns>
        /// The specified registration node.
        /// </returns>
        private RegistrationNode GetRegistrationNode(string groupName, string dbcd, bool matchAnyCredential = false)
        {
            // An empty group name or a null dbcd returns null, so callers can pass a context's
            // group name unchecked.
            if (string.IsNullOrEmpty(groupName))
            {
                return null;
            }

            if (dbcd == null)
            {
                return null;
            }

            // Despite its name, this variable holds one group's node, found by case-insensitive
            // name.
            GroupNode groupsNode = GetGroupNode(groupName);

            if (groupsNode != null)
            {
                // Registrations with null details are skipped so the comparison helpers never see
                // null.
                foreach (RegistrationNode registrationNode in groupsNode.Nodes.OfType<RegistrationNode>().Where(rn => rn.ConnectionDetails != null))
                {
                    if (matchAnyCredential)
                    {
                        if (!ConnectionStringHelper.ServerAndDatabaseAreEqual(registrationNode.ConnectionDetails, dbcd))
                        {
                            continue;
                        }

                        return registrationNode;
                    }
                    if (ConnectionStringHelper.AreEqual(registrationNode.ConnectionDetails, dbcd))
                    {
                        return registrationNode;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// This method gets the specific server node.
        /// </summary>
        /// <returns>
        /// The specific server node.
        /// </returns>
        private KnownServerNode GetServerNode(string serverName)
        {
            if (string.IsNullOrEmpty(serverName))
            {
                return null;
            }

            var serversNode = GetServersNode();
            if (serversNode == null)
            {
                return null;
            }

            return
                serversNode.Nodes.OfType<KnownServerNode>().Where(ksn => ksn.ServerEntry != null).FirstOrDefault(
                    ksn => String.Equals(ksn.ServerEntry.ServerName, serverName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// This method gets the servers node.
        /// </summary>
        /// <returns>
        /// The servers node.
        /// </returns>
        private ServersNode GetServersNode()
        {
            return Nodes.OfType<ServersNode>().FirstOrDefault();
        }

        /// <summary>
        /// This method removes a server node from the tree.
        /// </summary>
        /// <param name="ksn">The known server node.</param>
        private void RemoveServerNode(KnownServerNode ksn)
        {
            if (ksn.ServerEntry != null)
            {
                // The server is removed from the shared list and distributed before its node is
                // removed here. Other trees drop theirs through ProcessKnownServerRemoved.
                _dtvs.DatabaseList.KnownServers.Remove(ksn.ServerEntry);
                _dtvs.DistributeEvent(this, new DatabasesTreeKnownServerRemovedEventArgs(ksn.ServerEntry));
            }

            if (ksn.Parent != null)
            {
                ksn.Parent.Nodes.Remove(ksn);
            }
        }

        /// <summary>
        /// This method seeds the TreeView and clears out what's there.
        /// </summary>
        /// <param name="groupingDataBaseList">
        /// The groupingDataBaseList to use to seed this TreeView.
        /// </param>
        private void SeedTreeView(GroupingDatabaseList groupingDataBaseList)
        {
            // The tree is rebuilt from scratch. Group entries go first so that a context matched
            // to a registration is preferred over known databases, which are only checked for
            // contexts without a group.
            Nodes.Clear();

            // seed the group entries first
            var gsn = new GroupsNode();
            foreach (GroupEntry ge in groupingDataBaseList.GroupEntries)
            {
                var gn = new GroupNode(ge);
                gsn.Nodes.Add(gn);

                foreach (string dbcd in ge.Registrations)
                {
                    var rn = new RegistrationNode(dbcd);
                    // The default image is set only when server, database and group name all
                    // match, the group name compared case-insensitively. A default with no group
                    // never marks a registration.
                    if (_defaultContext != null && ConnectionStringHelper.ServerAndDatabaseAreEqual(_defaultContext.ConnectionDetails, dbcd))
                    {
                        // Set default if they match, have the same dbcd, and same name
                        if (string.Equals(_defaultContext.Group?.GroupName, ge.GroupName, StringComparison.OrdinalIgnoreCase))
                        {
                            rn.ImageIndex = (int)DatabaseImages.DefaultRegistrationNode;
                            rn.SelectedImageIndex = rn.ImageIndex;
                            _defaultContextTreeNode = rn;
                        }
                    }
                    if (_context != null && ConnectionStringHelper.ServerAndDatabaseAreEqual(_context.ConnectionDetails, dbcd))
                    {
                        if (String.Equals(_context.Group?.GroupName, ge.GroupName, StringComparison.OrdinalIgnoreCase))
                        {
                            // found the desired context
                            SetContextToNode(rn, new DatabaseConnectionDetailsWithGroup(dbcd, ge));
                        }
                    }

                    gn.Nodes.Add(rn);
                }

                // Folded groups stay collapsed, matching the state saved by the collapse handler.
                if (!ge.Folded)
                {
                    gn.Expand();
                }
            }

            gsn.Expand();

            // next seed the known server entries
            var ksns = new ServersNode();
            foreach (KnownServerRecord ksr in groupingDataBaseList.KnownServers)
            {
                AddKnownServerNode(ksns, ksr, false);
            }

            // The roots are added to the tree only after they are fully built.
            Nodes.Add(gsn);
            Nodes.Add(ksns);

            // expand to the registration context node if it exists
            _contextTreeNode?.EnsureVisible();
        }

        /// <summary>
        /// This method sets the tree view's context to a provided node and connection details.
        /// </summary>
        /// <param name="dltn">The selected leaf node of the tree where this context is.</param>
        /// <param name="newContext">The new database connection details with group.</param>
        private void SetContextToNode(DatabaseLeafTreeNode dltn, DatabaseConnectionDetailsWithGroup newContext)
        {
            // The old context node gets its normal connectivity image back before the field is
            // overwritten. Otherwise it would keep showing a connecting or connected image.
            if (_contextTreeNode != null)
            {
                _contextTreeNode.StateImageIndex = (int)_contextTreeNode.CurrentStateImage;
            }

            _contextTreeNode = dltn;
            _contextTreeNode.EnsureVisible();

            string currentConnectionDetails = dltn.ConnectionDetails;

            // True only when the node's stored connection string differs from the requested one
            // but both point at the same server and database. Example: the node holds user A and
            // the context asks for user B on the same database, so the connected icon becomes the
            // alternate-credential one.
            _alternateCredentialConnection = !ConnectionStringHelper.AreEqual(currentConnectionDetails, newContext.ConnectionDetails) && ConnectionStringHelper.ServerAndDatabaseAreEqual(currentConnectionDetails, newContext.ConnectionDetails);

            // A new context always starts as Connecting. SetContextSuccess later moves it to
            // Successful or Failed.
            _currentConnectionState = ConnectedState.Connecting;
            _contextTreeNode.StateImageIndex = (int)StateImages.Connecting;
            _context = newContext;
            // The event carries the node's own connection details, not newContext's. When an
            // alternate credential was matched, listeners receive the stored registration string,
            // while _context keeps the requested one.
            OnDatabaseContextSet(new DatabaseContextSetEventArgs(
                        dltn.ParentGroupEntry, dltn.ConnectionDetails));
        }

        #endregion

        #region IDistributionEventProcessor Members

        /// <summary>
        /// Processes a DatabasesTreeCollapseEvent
        /// </summary>
        /// <param name="e">The collapse to process.</param>
        public void ProcessCollapse(DatabasesTreeNodeCollapsedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            TreeNode tn = GetEquivalentNode(e.NodeAffected);
            tn?.Collapse(true);
        }

        /// <summary>
        /// Processes a DatabasesTreeEvent by hooking and unhooking events.
        /// </summary>
        /// <param name="e">The event to process.</param>
        public void ProcessEvent(DatabasesTreeEventArgs e)
        {
            // Distributed events can come from a thread other than the UI thread, for example
            // while connectivity is being checked. Tree nodes may only be changed on the thread
            // that owns the control, so the work is marshalled there first.
            if (InvokeRequired)
            {
                this.InvokeSafe(() => ProcessEventLocal(e));
            }
            else
            {
                ProcessEventLocal(e);
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeExpandEvent
        /// </summary>
        /// <param name="e">The expand to process.</param>
        public void ProcessExpand(DatabasesTreeNodeExpandedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            TreeNode tn = GetEquivalentNode(e.NodeAffected);
            tn?.Expand();
        }

        /// <summary>
        /// Processes a DatabasesTreeGroupAddedEvent
        /// </summary>
        /// <param name="e">The group added event to process.</param>
        public void ProcessGroupAdded(DatabasesTreeGroupAddedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            var gsn = GetGroupsNode();
            if (gsn != null)
            {
                {
                    var gn = new GroupNode(e.Group);
                    gsn.Nodes.Add(gn);
                    gsn.Expand();

                    // The new group's registrations are copied as plain nodes. The default and
                    // context images are not applied here.
                    foreach (RegistrationNode rn in e.Group.Registrations.Select(dbcd => new RegistrationNode(dbcd)))
                    {
                        gn.Nodes.Add(rn);
                    }

                    if (_currentlyAdding)
                    {
                        gn.BeginEdit();
                    }
                }
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeGroupDeleted event.
        /// </summary>
        /// <param name="e">The group added event to process.</param>
        public void ProcessGroupDeleted(DatabasesTreeGroupDeletedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            var gn = GetGroupNode(e.Group.GroupName);
            if (gn != null)
            {
                gn.Remove();
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeKnownServerDatabaseAddedEvent
        /// </summary>
        /// <param name="e">The known server database added event to process.</param>
        public void ProcessKnownDatabaseAdded(DatabasesTreeKnownServerDatabaseAddedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            KnownServerNode ksn = GetServerNode(e.KnownServer.ServerName);
            if (ksn != null)
            {
                // This is the only path that marks the added database with the new flag. Databases
                // added through SetContext are built without it.
                var kdn = new KnownDatabaseNode(e.DatabaseName, ksn.ServerEntry, true) { Tag = ksn.ServerEntry };
                ksn.Nodes.Add(kdn);
            }
            else
            {
                var sn = GetServersNode();
                if (sn != null)
                {
                    AddKnownServerNode(sn, e.KnownServer, false);
                }
            }
        }

        public void ProcessKnownDatabaseRemoved(DatabasesTreeKnownServerDatabaseRemovedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            KnownServerNode ksn = GetServerNode(e.KnownServer.ServerName);

            if (ksn != null)
            {
                // Only the first database with a matching name is removed. ToList copies the
                // matches so that removing a node does not change the collection being read.
                foreach (TreeNode t in ksn.Nodes.Cast<TreeNode>().Where(tn => string.Equals(tn.Text, e.DatabaseName, StringComparison.OrdinalIgnoreCase)).ToList())
                {
                    ksn.Nodes.Remove(t);
                    break;
                }
            }
            else
            {
                var sn = GetServersNode();
                if (sn != null)
                {
                    AddKnownServerNode(sn, e.KnownServer, false);
                }
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeKnownServerAddedEvent
        /// </summary>
        /// <param name="e">The known server added event to process.</param>
        public void ProcessKnownServerAdded(DatabasesTreeKnownServerAddedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            ServersNode sn = GetServersNode();
            if (sn != null)
            {
                TreeNode tn = AddKnownServerNode(sn, e.KnownServer, true);
                tn.Expand();
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeKnownServerAvailabilityDeterminedEvent
        /// </summary>
        /// <param name="e">The known server added event to process.</param>
        public void ProcessKnownServerAvailabilityDetermined(
            DatabasesTreeKnownServerAvailabilityDeterminedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            KnownServerNode ksn = GetServerNode(e.KnownServer.ServerName);
            if (ksn != null)
            {
                ksn.ImageIndex = e.KnownServer.Available ? (int)DatabaseImages.ServerNode : (int)DatabaseImages.ServerNodeNotAvailable;
                ksn.SelectedImageIndex = ksn.ImageIndex;

                foreach (KnownDatabaseNode kdn in ksn.Nodes.OfType<KnownDatabaseNode>())
                {
                    // The availability is written into each database node's server entry, which
                    // may be a separate object from the event's record.
                    kdn.ServerEntry.Available = e.KnownServer.Available;

                    // The context node keeps its connection-state image. Every other database
                    // shows the availability image derived from its server entry.
                    if (kdn != _contextTreeNode)
                    {
                        kdn.StateImageIndex = (int)kdn.CurrentStateImage;
                    }
                    else
                    {
                        kdn.StateImageIndex = GetConnectionStateImage();
                    }
                }
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeKnownServerRemovedEvent
        /// </summary>
        /// <param name="e">The known server removed event to process.</param>
        public void ProcessKnownServerRemoved(DatabasesTreeKnownServerRemovedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            KnownServerNode ksn = GetServerNode(e.KnownServer.ServerName);
            if (ksn != null && ksn.Parent != null)
            {
                ksn.Parent.Nodes.Remove(ksn);
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeRegistrationAddedEvent
        /// </summary>
        /// <param name="e">The registration added event to process.</param>
        public void ProcessRegistrationAdded(DatabasesTreeRegistrationAddedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            GroupNode gn = GetGroupNode(e.RegistrationGroup.GroupName);
            if (gn != null)
            {
                gn.Nodes.Add(new RegistrationNode(e.ConnectionDetails));
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeRegistrationConnectivityCheckedEvent
        /// </summary>
        /// <param name="e">The registration connectivity checked event to process.</param>
        public void ProcessRegistrationConnectivityChecked(
            DatabasesTreeRegistrationConnectivityCheckedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            // This is an exact match on the full connection string, so a registration whose
            // credentials were changed meanwhile is not updated by a stale result.
            RegistrationNode rn = GetRegistrationNode(e.RegistrationGroup.GroupName, e.ConnectionDetails);
            if (rn != null)
            {
                ConnectivityTestStatus cts = ConnectivityChecker.Instance.ConnectivityStatus(e.ConnectionDetails);
                // Connectivity results never overwrite the context node's connect-state image.
                if (rn != _contextTreeNode)
                {
                    rn.StateImageIndex = cts == ConnectivityTestStatus.ConnectedOk
                                             ? (int)StateImages.Available
                                             : (int)StateImages.NotAvailable;
                }
                else
                {
                    rn.StateImageIndex = GetConnectionStateImage();
                }
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeRegistrationConnectivityCheckingEvent
        /// </summary>
        /// <param name="e">The registration connectivity checking event to process.</param>
        public void ProcessRegistrationConnectivityChecking(
            DatabasesTreeRegistrationConnectivityCheckingEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            RegistrationNode rn = GetRegistrationNode(e.RegistrationGroup.GroupName, e.ConnectionDetails);
            if (rn != null && rn.ConnectionDetails != null)
            {
                if (rn != _contextTreeNode)
                {
                    rn.StateImageIndex = (int)StateImages.Checking;
                }
                else
                {
                    rn.StateImageIndex = GetConnectionStateImage();
                }
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeRegistrationCredentialEditedEvent
        /// </summary>
        /// <param name="e">The registration credential edited event to process.</param>
        public void ProcessRegistrationCredentialEdited(DatabasesTreeRegistrationCredentialEditedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            // The match ignores credentials because the event carries the new connection string,
            // while the node still holds the old one.
            RegistrationNode rn = GetRegistrationNode(e.RegistrationGroup.GroupName, e.ConnectionDetails, true);
            if (rn != null && rn.ConnectionDetails != null
                && rn.Parent is GroupNode)
            {
                var gn = rn.Parent as GroupNode;
                if (gn.RegistrationGroupEntry != null)
                {
                    rn.ConnectionDetails = e.ConnectionDetails;

                    // If the edited registration is the current context, the context is
                    // re-established so that listeners get the new credentials. This resets the
                    // state to connecting.
                    if (rn == _contextTreeNode)
                    {
                        SetContextToNode(rn, new DatabaseConnectionDetailsWithGroup(rn.ConnectionDetails, gn.RegistrationGroupEntry));
                    }
                    else
                    {
                        rn.StateImageIndex = (int)rn.CurrentStateImage;
                    }
                }
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeRegistrationDeletedEvent
        /// </summary>
        /// <param name="e">The registration deleted event to process.</param>
        public void ProcessRegistrationDeleted(DatabasesTreeRegistrationDeletedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            RegistrationNode rn = GetRegistrationNode(e.RegistrationGroup.GroupName, e.ConnectionDetails);
            if (rn != null)
            {
                // Removing the context's registration clears the context first, so that the field
                // never points at a detached node.
                if (rn == _contextTreeNode)
                {
                    ClearContext();
                }
                rn.Remove();
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeRegistrationEditedEvent
        /// </summary>
        /// <param name="e">The registration edited event to process.</param>
        public void ProcessRegistrationEdited(DatabasesTreeRegistrationEditedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            // The match uses the old string and ignores credentials, so the node is found even if
            // its password changed in between.
            RegistrationNode rn = GetRegistrationNode(
                e.RegistrationGroup.GroupName, e.OldConnectionDetails, true);

            if (rn != null && rn.ConnectionDetails != null && rn.Parent is GroupNode)
            {
                var gn = rn.Parent as GroupNode;
                if (gn.RegistrationGroupEntry != null)
                {
                    rn.ConnectionDetails = e.ConnectionDetails;
                    rn.Text = new SqlConnectionStringBuilder(e.ConnectionDetails).RepresentativeName();

                    if (rn == _contextTreeNode)
                    {
                        SetContextToNode(rn, new DatabaseConnectionDetailsWithGroup(rn.ConnectionDetails, gn.RegistrationGroupEntry));
                    }
                    else
                    {
                        rn.StateImageIndex = (int)rn.CurrentStateImage;
                    }
                }
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeRegistrationMovedEvent
        /// </summary>
        /// <param name="e">The registration moved event to process.</param>
        public void ProcessRegistrationMoved(DatabasesTreeRegistrationMovedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            RegistrationNode rn = GetRegistrationNode(e.OldRegistrationGroup.GroupName, e.ConnectionDetails);
            GroupNode gn = GetGroupNode(e.RegistrationGroup.GroupName);

            if (gn != null && rn != null)
            {
                // The node is moved by building a new one in the target group. Its state images
                // and default marking are not carried over.
                rn.Remove();
                gn.Nodes.Add(new RegistrationNode(rn.ConnectionDetails));
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeRegistrationSetAsDefaultEvent
        /// </summary>
        /// <param name="e">The registration set as default event to process.</param>
        public void ProcessRegistrationSetAsDefault(DatabasesTreeRegistrationSetAsDefaultEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            var rn = GetRegistrationNode(e.RegistrationGroup.GroupName, e.ConnectionDetails);
            if (rn != null)
            {
                // Only one registration per tree carries the default image. The previous one goes
                // back to the plain registration image.
                if (_defaultContextTreeNode != null)
                {
                    _defaultContextTreeNode.ImageIndex = (int)DatabaseImages.RegistrationNode;
                    _defaultContextTreeNode.SelectedImageIndex = _defaultContextTreeNode.ImageIndex;
                }

                rn.ImageIndex = (int)DatabaseImages.DefaultRegistrationNode;
                rn.SelectedImageIndex = (int)DatabaseImages.DefaultRegistrationNode;

                _defaultContextTreeNode = rn;
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeNodeRenamedEvent
        /// </summary>
        /// <param name="e">The node renamed event to process.</param>
        public void ProcessRename(DatabasesTreeNodeRenamedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            TreeNode tn = GetEquivalentNode(e.NodeAffected);
            if (tn != null)
            {
                tn.Text = e.NewLabel;
            }
        }

        /// <summary>
        /// Processes a DatabasesTreeServerCredentialEditedEvent
        /// </summary>
        /// <param name="e">The server credential edited event to process.</param>
        public void ProcessServerCredentialEdited(DatabasesTreeServerCredentialEditedEventArgs e)
        {
            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            ApplyCredentialEditToGroups(e);
            ApplyCredentialEditToServers(e);
        }

        private void ApplyCredentialEditToGroups(DatabasesTreeServerCredentialEditedEventArgs e)
        {
            var groupsNode = GetGroupsNode();
            if (groupsNode != null)
            {
                // Every child of the groups root is assumed to be a group. The cast to GroupNode
                // below relies on that when the context node is refreshed.
                foreach (DragDropTreeNode dgn in groupsNode.Nodes)
                {
                    foreach (var registrationNode in dgn.Nodes.OfType<RegistrationNode>())
                    {
                        if (registrationNode.ConnectionDetails == null)
                        {
                            continue;
                        }

                        var connectionStringBuilder = new SqlConnectionStringBuilder(registrationNode.ConnectionDetails);
                        // DataSource and UserID are empty strings, not null, when missing, so
                        // these comparisons do not throw. Integrated-security registrations are
                        // excluded.
                        if (connectionStringBuilder.DataSource.Equals(e.ServerName, StringComparison.OrdinalIgnoreCase)
                            && connectionStringBuilder.UserID.Equals(e.UserName, StringComparison.OrdinalIgnoreCase)
                            && !connectionStringBuilder.IntegratedSecurity)
                        {
                            connectionStringBuilder.Password = e.NewPassword;
                            registrationNode.ConnectionDetails = connectionStringBuilder.ConnectionString;

                            if (registrationNode == _contextTreeNode)
                            {
                                SetContextToNode(
                                    registrationNode,
                                    new DatabaseConnectionDetailsWithGroup(
                                        registrationNode.ConnectionDetails, (dgn as GroupNode).RegistrationGroupEntry));
                            }
                        }
                    }
                }
            }
        }

        private void ApplyCredentialEditToServers(DatabasesTreeServerCredentialEditedEventArgs e)
        {
            var serversNode = GetServersNode();
            if (serversNode != null)
            {
                foreach (var dsn in serversNode.Nodes)
                {
                    var ksn = dsn as KnownServerNode;
                    // This assumes a server entry always has a server name. A null ServerName
                    // would throw here.
                    if ((ksn != null) && (ksn.ServerEntry != null) && (ksn.ServerEntry.ServerName.Equals(
                                                                                  e.ServerName, StringComparison.OrdinalIgnoreCase)))
                    {
                        if (ksn.ServerEntry.Credentials == null)
                        {
                            continue;
                        }

                        foreach (KnownServerCredential ksc in ksn.ServerEntry.Credentials)
                        {
                            if ((ksc.UseIntegratedSecurity == false) && (ksc.UserName != null) && (ksc.UserName.Equals(
                                                                                                                e.UserName,
                                                                                                                StringComparison.OrdinalIgnoreCase)))
                            {
                                ksc.Password = e.NewPassword;
                            }
                        }
                    }
                }
            }
        }

        private void HookDistributableEvents()
        {
            AfterCollapse += DatabasesTreeViewAfterCollapse;
            AfterExpand += DatabasesTreeViewAfterExpand;
            CopyDropped += DatabasesTreeViewCopyDropped;
            MoveDropped += DatabasesTreeViewMoveDropped;
        }

        private void ProcessEventLocal(DatabasesTreeEventArgs e)
        {
            // Distribution events are applied with this tree's own collapse, expand and drop
            // handlers detached. Otherwise replaying a change that came from another tree would
            // raise and distribute the same change again, echoing it back to the other trees
            // without end. The handlers are hooked again right after, so every processed event
            // must leave them hooked.
            UnhookDistributableEvents();
            // If Process throws, the hook call below is skipped and this tree stops distributing
            // collapse, expand and drop events from then on.
            e.Process(this);
            HookDistributableEvents();
        }

        private void UnhookDistributableEvents()
        {
            AfterCollapse -= DatabasesTreeViewAfterCollapse;
            AfterExpand -= DatabasesTreeViewAfterExpand;
            CopyDropped -= DatabasesTreeViewCopyDropped;
            MoveDropped -= DatabasesTreeViewMoveDropped;
        }

        #endregion

        /// <summary>
        /// This enumeration determines the connected state on a set connection.
        /// </summary>
        private enum ConnectedState
        {
            /// <summary>
            /// The context is currently being connected
            /// </summary>
            Connecting,

            /// <summary>
            /// The context connection was successful.
            /// </summary>
            Successful,

            /// <summary>
            /// The context connection failed.
            /// </summary>
            Failed
        }

        /// <summary>
        /// This enumeration holds the images that are available for use.
        /// </summary>
        internal enum DatabaseImages
        {
            /// <summary>
            /// Image showing plural servers.
            /// </summary>
            ServersNode = 1,

            /// <summary>
            /// Image showing a single server.
            /// </summary>
            ServerNode,

            /// <summary>
            /// Image showing a database.
            /// </summary>
            DatabaseNode,

            /// <summary>
            /// Images showing plural groups.
            /// </summary>
            GroupsNode,

            /// <summary>
            /// Image showing a group.
            /// </summary>
            GroupNode,

            /// <summary>
            /// Image showing a registration.
            /// </summary>
            RegistrationNode,

            /// <summary>
            /// Image showing the default registration.
            /// </summary>
            DefaultRegistrationNode,

            /// <summary>
            /// Image showing a new database.
            /// </summary>
            NewDatabaseNode,

            /// <summary>
            /// Image showing a server node not available.
            /// </summary>
            ServerNodeNotAvailable,

            /// <summary>
            /// Image showing a new server node available.
            /// </summary>
            NewServerNode
        }

        /// <summary>
        /// This enumeration holds the state images that are available for use.
        /// </summary>
        internal enum StateImages
        {
            /// <summary>
            /// No state image is shown.
            /// </summary>
            None,

            /// <summary>
            /// Showing an image about checking connection information.
            /// </summary>
            Checking,

            /// <summary>
            /// Showing an image about the connection being not available.
            /// </summary>
            NotAvailable,

            /// <summary>
            /// Showing an image about the connection being available.
            /// </summary>
            Available,

            /// <summary>
            /// Showing an image about the connection being available and that the context is connected.
            /// </summary>
            Connected,

            /// <summary>
            /// Showing an image about the connection not existing.
            /// </summary>
            DoesNotExist,

            /// <summary>
            /// Showing an image about the connection existing and being connected, but with a different credential.
            /// Recommend a credential edit be performed.
            /// </summary>
            ConnectedWithAlternateCredential,

            /// <summary>
            /// Connection failed.
            /// </summary>
            ConnectFailed,

            /// <summary>
            /// Currently connectin.
            /// </summary>
            Connecting
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DatabasesTreeView));
            this.iconImageList = new System.Windows.Forms.ImageList(this.components);
            this.stateImageList = new System.Windows.Forms.ImageList(this.components);
            this.registrationMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.registrationMenuSetAsEditorContext = new System.Windows.Forms.ToolStripMenuItem();
            this.registrationMenuSetAsDefaultEditorContext = new System.Windows.Forms.ToolStripMenuItem();
            this.registrationMenuOpenNewEditor = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator14 = new System.Windows.Forms.ToolStripSeparator();
            this.registrationMenuExecuteHere = new System.Windows.Forms.ToolStripMenuItem();
            this.registrationMenuExecuteOnThisGroup = new System.Windows.Forms.ToolStripMenuItem();
            this.registrationMenuSelectiveExecuteOnThisGroup = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem17 = new System.Windows.Forms.ToolStripSeparator();
            this.registrationMenuBrowseObjects = new System.Windows.Forms.ToolStripMenuItem();
            this.registrationMenuDatabaseInformation = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem2 = new System.Windows.Forms.ToolStripSeparator();
            this.registrationMenuAddRegistration = new System.Windows.Forms.ToolStripMenuItem();
            this.registrationMenuEditRegistration = new System.Windows.Forms.ToolStripMenuItem();
            this.registrationMenuEditCredential = new System.Windows.Forms.ToolStripMenuItem();
            this.registrationMenuRemoveRegistration = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem25 = new System.Windows.Forms.ToolStripSeparator();
            this.registrationMenuRefreshConnectivity = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator11 = new System.Windows.Forms.ToolStripSeparator();
            this.registrationMenuHideThisList = new System.Windows.Forms.ToolStripMenuItem();
            this.groupMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.groupMenuAddGroup = new System.Windows.Forms.ToolStripMenuItem();
            this.groupMenuRemoveThisGroup = new System.Windows.Forms.ToolStripMenuItem();
            this.groupMenuRenameThisGroup = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.groupMenuExecuteOnThisGroup = new System.Windows.Forms.ToolStripMenuItem();
            this.groupMenuSelectiveExecuteOnThisGroup = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.groupMenuAddRegistration = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.groupMenuRefreshConnectivity = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.groupMenuHideThisList = new System.Windows.Forms.ToolStripMenuItem();
            this.serverMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.serverMenuConnectToServer = new System.Windows.Forms.ToolStripMenuItem();
            this.serverMenuConnectToThisServer = new System.Windows.Forms.ToolStripMenuItem();
            this.serverMenuRemoveThisServer = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.serverMenuExecuteOnThisServer = new System.Windows.Forms.ToolStripMenuItem();
            this.serverMenuSelectiveExecuteOnThisServer = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.serverMenuRefreshConnectivity = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator12 = new System.Windows.Forms.ToolStripSeparator();
            this.serverMenuHideThisList = new System.Windows.Forms.ToolStripMenuItem();
            this.databaseMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.databaseMenuSetAsEditorContext = new System.Windows.Forms.ToolStripMenuItem();
            this.databaseMenuOpenNewEditor = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            this.databaseMenuExecuteHere = new System.Windows.Forms.ToolStripMenuItem();
            this.databaseMenuExecuteOnThisServer = new System.Windows.Forms.ToolStripMenuItem();
            this.databaseMenuSelectiveExecuteOnThisServer = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
            this.databaseMenuBrowseObjects = new System.Windows.Forms.ToolStripMenuItem();
            this.databaseMenuDatabaseInformation = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator9 = new System.Windows.Forms.ToolStripSeparator();
            this.databaseMenuRefreshConnectivity = new System.Windows.Forms.ToolStripMenuItem();
            this.databaseMenuTakeSnapshot = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator10 = new System.Windows.Forms.ToolStripSeparator();
            this.databaseMenuHideThisList = new System.Windows.Forms.ToolStripMenuItem();
            this.registrationMenuTakeSnapshot = new System.Windows.Forms.ToolStripMenuItem();
            this.registrationMenuStrip.SuspendLayout();
            this.groupMenuStrip.SuspendLayout();
            this.serverMenuStrip.SuspendLayout();
            this.databaseMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // iconImageList
            // 
            this.iconImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iconImageList.ImageStream")));
            this.iconImageList.TransparentColor = System.Drawing.Color.Transparent;
            this.iconImageList.Images.SetKeyName(0, "Transparent.png");
            this.iconImageList.Images.SetKeyName(1, "ServersNode.png");
            this.iconImageList.Images.SetKeyName(2, "ServerNode.png");
            this.iconImageList.Images.SetKeyName(3, "DatabaseNode.png");
            this.iconImageList.Images.SetKeyName(4, "GroupsNode.png");
            this.iconImageList.Images.SetKeyName(5, "GroupNode.png");
            this.iconImageList.Images.SetKeyName(6, "RegistrationNode.png");
            this.iconImageList.Images.SetKeyName(7, "DefaultRegistrationNode.png");
            this.iconImageList.Images.SetKeyName(8, "NewDatabaseNode.png");
            this.iconImageList.Images.SetKeyName(9, "ServerNodeNotAvailable.png");
            this.iconImageList.Images.SetKeyName(10, "NewServerNode.png");
            // 
            // stateImageList
            // 
            this.stateImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("stateImageList.ImageStream")));
            this.stateImageList.TransparentColor = System.Drawing.Color.Transparent;
            this.stateImageList.Images.SetKeyName(0, "SmallGrey.png");
            this.stateImageList.Images.SetKeyName(1, "SmallYellow.png");
            this.stateImageList.Images.SetKeyName(2, "SmallRed.png");
            this.stateImageList.Images.SetKeyName(3, "SmallGreen.png");
            this.stateImageList.Images.SetKeyName(4, "Connected.png");
            this.stateImageList.Images.SetKeyName(5, "DoesNotExist.png");
            this.stateImageList.Images.SetKeyName(6, "ConnectedWithAlternateCredential.png");
            this.stateImageList.Images.SetKeyName(7, "ConnectFailed.png");
            this.stateImageList.Images.SetKeyName(8, "Connecting.png");
            // 
            // registrationMenuStrip
            // 
            this.registrationMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.registrationMenuSetAsEditorContext,
            this.registrationMenuSetAsDefaultEditorContext,
            this.registrationMenuOpenNewEditor,
            this.toolStripSeparator14,
            this.registrationMenuExecuteHere,
            this.registrationMenuExecuteOnThisGroup,
            this.registrationMenuSelectiveExecuteOnThisGroup,
            this.toolStripMenuItem17,
            this.registrationMenuBrowseObjects,
            this.registrationMenuDatabaseInformation,
            this.toolStripMenuItem2,
            this.registrationMenuAddRegistration,
            this.registrationMenuEditRegistration,
            this.registrationMenuEditCredential,
            this.registrationMenuRemoveRegistration,
            this.toolStripMenuItem25,
            this.registrationMenuRefreshConnectivity,
            this.registrationMenuTakeSnapshot,
            this.toolStripSeparator11,
            this.registrationMenuHideThisList});
            this.registrationMenuStrip.Name = "contextMenuStrip1";
            this.registrationMenuStrip.Size = new System.Drawing.Size(253, 364);
            this.registrationMenuStrip.Opening += new System.ComponentModel.CancelEventHandler(this.RegistrationMenuStripOpening);
            // 
            // registrationMenuSetAsEditorContext
            // 
            this.registrationMenuSetAsEditorContext.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuSetAsEditorContext.Image")));
            this.registrationMenuSetAsEditorContext.Name = "registrationMenuSetAsEditorContext";
            this.registrationMenuSetAsEditorContext.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuSetAsEditorContext.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Set_as_Editor__Context;
            // 
            // registrationMenuSetAsDefaultEditorContext
            // 
            this.registrationMenuSetAsDefaultEditorContext.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuSetAsDefaultEditorContext.Image")));
            this.registrationMenuSetAsDefaultEditorContext.Name = "registrationMenuSetAsDefaultEditorContext";
            this.registrationMenuSetAsDefaultEditorContext.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuSetAsDefaultEditorContext.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Set_as__Default_Editor_Context;
            // 
            // registrationMenuOpenNewEditor
            // 
            this.registrationMenuOpenNewEditor.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuOpenNewEditor.Image")));
            this.registrationMenuOpenNewEditor.Name = "registrationMenuOpenNewEditor";
            this.registrationMenuOpenNewEditor.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuOpenNewEditor.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Open__New_Editor___;
            // 
            // toolStripSeparator14
            // 
            this.toolStripSeparator14.Name = "toolStripSeparator14";
            this.toolStripSeparator14.Size = new System.Drawing.Size(249, 6);
            // 
            // registrationMenuExecuteHere
            // 
            this.registrationMenuExecuteHere.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuExecuteHere.Image")));
            this.registrationMenuExecuteHere.Name = "registrationMenuExecuteHere";
            this.registrationMenuExecuteHere.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuExecuteHere.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_E_xecute_Here;
            // 
            // registrationMenuExecuteOnThisGroup
            // 
            this.registrationMenuExecuteOnThisGroup.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuExecuteOnThisGroup.Image")));
            this.registrationMenuExecuteOnThisGroup.Name = "registrationMenuExecuteOnThisGroup";
            this.registrationMenuExecuteOnThisGroup.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuExecuteOnThisGroup.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Execute__On_This_Group;
            // 
            // registrationMenuSelectiveExecuteOnThisGroup
            // 
            this.registrationMenuSelectiveExecuteOnThisGroup.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuSelectiveExecuteOnThisGroup.Image")));
            this.registrationMenuSelectiveExecuteOnThisGroup.Name = "registrationMenuSelectiveExecuteOnThisGroup";
            this.registrationMenuSelectiveExecuteOnThisGroup.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuSelectiveExecuteOnThisGroup.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Selective_Execute_On_This_Group___;
            // 
            // toolStripMenuItem17
            // 
            this.toolStripMenuItem17.Name = "toolStripMenuItem17";
            this.toolStripMenuItem17.Size = new System.Drawing.Size(249, 6);
            // 
            // registrationMenuBrowseObjects
            // 
            this.registrationMenuBrowseObjects.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuBrowseObjects.Image")));
            this.registrationMenuBrowseObjects.Name = "registrationMenuBrowseObjects";
            this.registrationMenuBrowseObjects.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuBrowseObjects.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Browse_Objects___;
            // 
            // registrationMenuDatabaseInformation
            // 
            this.registrationMenuDatabaseInformation.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuDatabaseInformation.Image")));
            this.registrationMenuDatabaseInformation.Name = "registrationMenuDatabaseInformation";
            this.registrationMenuDatabaseInformation.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuDatabaseInformation.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Database__Information___;
            // 
            // toolStripMenuItem2
            // 
            this.toolStripMenuItem2.Name = "toolStripMenuItem2";
            this.toolStripMenuItem2.Size = new System.Drawing.Size(249, 6);
            // 
            // registrationMenuAddRegistration
            // 
            this.registrationMenuAddRegistration.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuAddRegistration.Image")));
            this.registrationMenuAddRegistration.Name = "registrationMenuAddRegistration";
            this.registrationMenuAddRegistration.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuAddRegistration.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Add_Registration___;
            // 
            // registrationMenuEditRegistration
            // 
            this.registrationMenuEditRegistration.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuEditRegistration.Image")));
            this.registrationMenuEditRegistration.Name = "registrationMenuEditRegistration";
            this.registrationMenuEditRegistration.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuEditRegistration.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Edit_Re_gistration___;
            // 
            // registrationMenuEditCredential
            // 
            this.registrationMenuEditCredential.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuEditCredential.Image")));
            this.registrationMenuEditCredential.Name = "registrationMenuEditCredential";
            this.registrationMenuEditCredential.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuEditCredential.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Edi_t_Credential___;
            // 
            // registrationMenuRemoveRegistration
            // 
            this.registrationMenuRemoveRegistration.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuRemoveRegistration.Image")));
            this.registrationMenuRemoveRegistration.Name = "registrationMenuRemoveRegistration";
            this.registrationMenuRemoveRegistration.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuRemoveRegistration.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Remove_Registration;
            // 
            // toolStripMenuItem25
            // 
            this.toolStripMenuItem25.Name = "toolStripMenuItem25";
            this.toolStripMenuItem25.Size = new System.Drawing.Size(249, 6);
            // 
            // registrationMenuRefreshConnectivity
            // 
            this.registrationMenuRefreshConnectivity.Image = global::GarbeNix.UI.Sql.Properties.Images.UpdateConnectivityStatus16;
            this.registrationMenuRefreshConnectivity.Name = "registrationMenuRefreshConnectivity";
            this.registrationMenuRefreshConnectivity.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuRefreshConnectivity.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Update_Connectivity_Status;
            // 
            // toolStripSeparator11
            // 
            this.toolStripSeparator11.Name = "toolStripSeparator11";
            this.toolStripSeparator11.Size = new System.Drawing.Size(249, 6);
            // 
            // registrationMenuHideThisList
            // 
            this.registrationMenuHideThisList.Image = ((System.Drawing.Image)(resources.GetObject("registrationMenuHideThisList.Image")));
            this.registrationMenuHideThisList.Name = "registrationMenuHideThisList";
            this.registrationMenuHideThisList.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuHideThisList.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Hide_This_List;
            // 
            // groupMenuStrip
            // 
            this.groupMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.groupMenuAddGroup,
            this.groupMenuRemoveThisGroup,
            this.groupMenuRenameThisGroup,
            this.toolStripSeparator5,
            this.groupMenuExecuteOnThisGroup,
            this.groupMenuSelectiveExecuteOnThisGroup,
            this.toolStripSeparator2,
            this.groupMenuAddRegistration,
            this.toolStripSeparator4,
            this.groupMenuRefreshConnectivity,
            this.toolStripSeparator3,
            this.groupMenuHideThisList});
            this.groupMenuStrip.Name = "contextMenuStrip1";
            this.groupMenuStrip.Size = new System.Drawing.Size(244, 204);
            // 
            // groupMenuAddGroup
            // 
            this.groupMenuAddGroup.Image = ((System.Drawing.Image)(resources.GetObject("groupMenuAddGroup.Image")));
            this.groupMenuAddGroup.Name = "groupMenuAddGroup";
            this.groupMenuAddGroup.Size = new System.Drawing.Size(243, 22);
            this.groupMenuAddGroup.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Add_Group___;
            // 
            // groupMenuRemoveThisGroup
            // 
            this.groupMenuRemoveThisGroup.Image = ((System.Drawing.Image)(resources.GetObject("groupMenuRemoveThisGroup.Image")));
            this.groupMenuRemoveThisGroup.Name = "groupMenuRemoveThisGroup";
            this.groupMenuRemoveThisGroup.Size = new System.Drawing.Size(243, 22);
            this.groupMenuRemoveThisGroup.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_R_emove_This_Group;
            // 
            // groupMenuRenameThisGroup
            // 
            this.groupMenuRenameThisGroup.Name = "groupMenuRenameThisGroup";
            this.groupMenuRenameThisGroup.Size = new System.Drawing.Size(243, 22);
            this.groupMenuRenameThisGroup.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Rename_This_Group;
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new System.Drawing.Size(240, 6);
            // 
            // groupMenuExecuteOnThisGroup
            // 
            this.groupMenuExecuteOnThisGroup.Image = ((System.Drawing.Image)(resources.GetObject("groupMenuExecuteOnThisGroup.Image")));
            this.groupMenuExecuteOnThisGroup.Name = "groupMenuExecuteOnThisGroup";
            this.groupMenuExecuteOnThisGroup.Size = new System.Drawing.Size(243, 22);
            this.groupMenuExecuteOnThisGroup.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Execute__On_This_Group;
            // 
            // groupMenuSelectiveExecuteOnThisGroup
            // 
            this.groupMenuSelectiveExecuteOnThisGroup.Image = ((System.Drawing.Image)(resources.GetObject("groupMenuSelectiveExecuteOnThisGroup.Image")));
            this.groupMenuSelectiveExecuteOnThisGroup.Name = "groupMenuSelectiveExecuteOnThisGroup";
            this.groupMenuSelectiveExecuteOnThisGroup.Size = new System.Drawing.Size(243, 22);
            this.groupMenuSelectiveExecuteOnThisGroup.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Selective_Execute_On_This_Group;
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(240, 6);
            // 
            // groupMenuAddRegistration
            // 
            this.groupMenuAddRegistration.Image = ((System.Drawing.Image)(resources.GetObject("groupMenuAddRegistration.Image")));
            this.groupMenuAddRegistration.Name = "groupMenuAddRegistration";
            this.groupMenuAddRegistration.Size = new System.Drawing.Size(243, 22);
            this.groupMenuAddRegistration.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_A_dd_Registration___;
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(240, 6);
            // 
            // groupMenuRefreshConnectivity
            // 
            this.groupMenuRefreshConnectivity.Image = global::GarbeNix.UI.Sql.Properties.Images.UpdateConnectivityStatus16;
            this.groupMenuRefreshConnectivity.Name = "groupMenuRefreshConnectivity";
            this.groupMenuRefreshConnectivity.Size = new System.Drawing.Size(243, 22);
            this.groupMenuRefreshConnectivity.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Update_Connectivity_Status;
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(240, 6);
            // 
            // groupMenuHideThisList
            // 
            this.groupMenuHideThisList.Image = ((System.Drawing.Image)(resources.GetObject("groupMenuHideThisList.Image")));
            this.groupMenuHideThisList.Name = "groupMenuHideThisList";
            this.groupMenuHideThisList.Size = new System.Drawing.Size(243, 22);
            this.groupMenuHideThisList.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Hide_This_List;
            // 
            // serverMenuStrip
            // 
            this.serverMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.serverMenuConnectToServer,
            this.serverMenuConnectToThisServer,
            this.serverMenuRemoveThisServer,
            this.toolStripSeparator6,
            this.serverMenuExecuteOnThisServer,
            this.serverMenuSelectiveExecuteOnThisServer,
            this.toolStripSeparator1,
            this.serverMenuRefreshConnectivity,
            this.toolStripSeparator12,
            this.serverMenuHideThisList});
            this.serverMenuStrip.Name = "contextMenuStrip1";
            this.serverMenuStrip.Size = new System.Drawing.Size(243, 176);
            // 
            // serverMenuConnectToServer
            // 
            this.serverMenuConnectToServer.Image = ((System.Drawing.Image)(resources.GetObject("serverMenuConnectToServer.Image")));
            this.serverMenuConnectToServer.Name = "serverMenuConnectToServer";
            this.serverMenuConnectToServer.Size = new System.Drawing.Size(242, 22);
            this.serverMenuConnectToServer.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Connect_To__Server___;
            // 
            // serverMenuConnectToThisServer
            // 
            this.serverMenuConnectToThisServer.Image = global::GarbeNix.UI.Sql.Properties.Images.ConnectToServer16;
            this.serverMenuConnectToThisServer.Name = "serverMenuConnectToThisServer";
            this.serverMenuConnectToThisServer.Size = new System.Drawing.Size(242, 22);
            this.serverMenuConnectToThisServer.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Connect_To_This_Server;
            // 
            // serverMenuRemoveThisServer
            // 
            this.serverMenuRemoveThisServer.Image = global::GarbeNix.UI.Sql.Properties.Images.RemoveServer16;
            this.serverMenuRemoveThisServer.Name = "serverMenuRemoveThisServer";
            this.serverMenuRemoveThisServer.Size = new System.Drawing.Size(242, 22);
            this.serverMenuRemoveThisServer.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Remove_This_Server;
            // 
            // toolStripSeparator6
            // 
            this.toolStripSeparator6.Name = "toolStripSeparator6";
            this.toolStripSeparator6.Size = new System.Drawing.Size(239, 6);
            // 
            // serverMenuExecuteOnThisServer
            // 
            this.serverMenuExecuteOnThisServer.Image = ((System.Drawing.Image)(resources.GetObject("serverMenuExecuteOnThisServer.Image")));
            this.serverMenuExecuteOnThisServer.Name = "serverMenuExecuteOnThisServer";
            this.serverMenuExecuteOnThisServer.Size = new System.Drawing.Size(242, 22);
            this.serverMenuExecuteOnThisServer.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Execute_On_This_Server;
            // 
            // serverMenuSelectiveExecuteOnThisServer
            // 
            this.serverMenuSelectiveExecuteOnThisServer.Image = ((System.Drawing.Image)(resources.GetObject("serverMenuSelectiveExecuteOnThisServer.Image")));
            this.serverMenuSelectiveExecuteOnThisServer.Name = "serverMenuSelectiveExecuteOnThisServer";
            this.serverMenuSelectiveExecuteOnThisServer.Size = new System.Drawing.Size(242, 22);
            this.serverMenuSelectiveExecuteOnThisServer.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Selective_Execute_On_This_Server;
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(239, 6);
            // 
            // serverMenuRefreshConnectivity
            // 
            this.serverMenuRefreshConnectivity.Image = global::GarbeNix.UI.Sql.Properties.Images.UpdateConnectivityStatus16;
            this.serverMenuRefreshConnectivity.Name = "serverMenuRefreshConnectivity";
            this.serverMenuRefreshConnectivity.Size = new System.Drawing.Size(242, 22);
            this.serverMenuRefreshConnectivity.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Update_Connectivity_Status;
            // 
            // toolStripSeparator12
            // 
            this.toolStripSeparator12.Name = "toolStripSeparator12";
            this.toolStripSeparator12.Size = new System.Drawing.Size(239, 6);
            // 
            // serverMenuHideThisList
            // 
            this.serverMenuHideThisList.Image = ((System.Drawing.Image)(resources.GetObject("serverMenuHideThisList.Image")));
            this.serverMenuHideThisList.Name = "serverMenuHideThisList";
            this.serverMenuHideThisList.Size = new System.Drawing.Size(242, 22);
            this.serverMenuHideThisList.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Hide_This_List;
            // 
            // databaseMenuStrip
            // 
            this.databaseMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.databaseMenuSetAsEditorContext,
            this.databaseMenuOpenNewEditor,
            this.toolStripSeparator7,
            this.databaseMenuExecuteHere,
            this.databaseMenuExecuteOnThisServer,
            this.databaseMenuSelectiveExecuteOnThisServer,
            this.toolStripSeparator8,
            this.databaseMenuBrowseObjects,
            this.databaseMenuDatabaseInformation,
            this.toolStripSeparator9,
            this.databaseMenuRefreshConnectivity,
            this.databaseMenuTakeSnapshot,
            this.toolStripSeparator10,
            this.databaseMenuHideThisList});
            this.databaseMenuStrip.Name = "contextMenuStrip1";
            this.databaseMenuStrip.Size = new System.Drawing.Size(243, 248);
            this.databaseMenuStrip.Opening += new System.ComponentModel.CancelEventHandler(this.DatabaseMenuStripOpening);
            // 
            // databaseMenuSetAsEditorContext
            // 
            this.databaseMenuSetAsEditorContext.Image = ((System.Drawing.Image)(resources.GetObject("databaseMenuSetAsEditorContext.Image")));
            this.databaseMenuSetAsEditorContext.Name = "databaseMenuSetAsEditorContext";
            this.databaseMenuSetAsEditorContext.Size = new System.Drawing.Size(242, 22);
            this.databaseMenuSetAsEditorContext.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Set_as_Editor__Context;
            // 
            // databaseMenuOpenNewEditor
            // 
            this.databaseMenuOpenNewEditor.Image = ((System.Drawing.Image)(resources.GetObject("databaseMenuOpenNewEditor.Image")));
            this.databaseMenuOpenNewEditor.Name = "databaseMenuOpenNewEditor";
            this.databaseMenuOpenNewEditor.Size = new System.Drawing.Size(242, 22);
            this.databaseMenuOpenNewEditor.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Open__New_Editor___;
            // 
            // toolStripSeparator7
            // 
            this.toolStripSeparator7.Name = "toolStripSeparator7";
            this.toolStripSeparator7.Size = new System.Drawing.Size(239, 6);
            // 
            // databaseMenuExecuteHere
            // 
            this.databaseMenuExecuteHere.Image = ((System.Drawing.Image)(resources.GetObject("databaseMenuExecuteHere.Image")));
            this.databaseMenuExecuteHere.Name = "databaseMenuExecuteHere";
            this.databaseMenuExecuteHere.Size = new System.Drawing.Size(242, 22);
            this.databaseMenuExecuteHere.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_E_xecute_Here;
            // 
            // databaseMenuExecuteOnThisServer
            // 
            this.databaseMenuExecuteOnThisServer.Image = ((System.Drawing.Image)(resources.GetObject("databaseMenuExecuteOnThisServer.Image")));
            this.databaseMenuExecuteOnThisServer.Name = "databaseMenuExecuteOnThisServer";
            this.databaseMenuExecuteOnThisServer.Size = new System.Drawing.Size(242, 22);
            this.databaseMenuExecuteOnThisServer.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Execute_On_This_Server;
            // 
            // databaseMenuSelectiveExecuteOnThisServer
            // 
            this.databaseMenuSelectiveExecuteOnThisServer.Image = ((System.Drawing.Image)(resources.GetObject("databaseMenuSelectiveExecuteOnThisServer.Image")));
            this.databaseMenuSelectiveExecuteOnThisServer.Name = "databaseMenuSelectiveExecuteOnThisServer";
            this.databaseMenuSelectiveExecuteOnThisServer.Size = new System.Drawing.Size(242, 22);
            this.databaseMenuSelectiveExecuteOnThisServer.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Selective_Execute_On_This_Server;
            // 
            // toolStripSeparator8
            // 
            this.toolStripSeparator8.Name = "toolStripSeparator8";
            this.toolStripSeparator8.Size = new System.Drawing.Size(239, 6);
            // 
            // databaseMenuBrowseObjects
            // 
            this.databaseMenuBrowseObjects.Image = ((System.Drawing.Image)(resources.GetObject("databaseMenuBrowseObjects.Image")));
            this.databaseMenuBrowseObjects.Name = "databaseMenuBrowseObjects";
            this.databaseMenuBrowseObjects.Size = new System.Drawing.Size(242, 22);
            this.databaseMenuBrowseObjects.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Browse_Objects___;
            // 
            // databaseMenuDatabaseInformation
            // 
            this.databaseMenuDatabaseInformation.Image = ((System.Drawing.Image)(resources.GetObject("databaseMenuDatabaseInformation.Image")));
            this.databaseMenuDatabaseInformation.Name = "databaseMenuDatabaseInformation";
            this.databaseMenuDatabaseInformation.Size = new System.Drawing.Size(242, 22);
            this.databaseMenuDatabaseInformation.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Database__Information___;
            // 
            // toolStripSeparator9
            // 
            this.toolStripSeparator9.Name = "toolStripSeparator9";
            this.toolStripSeparator9.Size = new System.Drawing.Size(239, 6);
            // 
            // databaseMenuRefreshConnectivity
            // 
            this.databaseMenuRefreshConnectivity.Image = global::GarbeNix.UI.Sql.Properties.Images.UpdateConnectivityStatus16;
            this.databaseMenuRefreshConnectivity.Name = "databaseMenuRefreshConnectivity";
            this.databaseMenuRefreshConnectivity.Size = new System.Drawing.Size(242, 22);
            this.databaseMenuRefreshConnectivity.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Update_Connectivity_Status;
            // 
            // databaseMenuTakeSnapshot
            // 
            this.databaseMenuTakeSnapshot.Image = global::GarbeNix.UI.Sql.Properties.Images.Snapshot16;
            this.databaseMenuTakeSnapshot.Name = "databaseMenuTakeSnapshot";
            this.databaseMenuTakeSnapshot.Size = new System.Drawing.Size(242, 22);
            this.databaseMenuTakeSnapshot.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Take_Sna_pshot___;
            // 
            // toolStripSeparator10
            // 
            this.toolStripSeparator10.Name = "toolStripSeparator10";
            this.toolStripSeparator10.Size = new System.Drawing.Size(239, 6);
            // 
            // databaseMenuHideThisList
            // 
            this.databaseMenuHideThisList.Image = ((System.Drawing.Image)(resources.GetObject("databaseMenuHideThisList.Image")));
            this.databaseMenuHideThisList.Name = "databaseMenuHideThisList";
            this.databaseMenuHideThisList.Size = new System.Drawing.Size(242, 22);
            this.databaseMenuHideThisList.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView__Hide_This_List;
            // 
            // registrationMenuTakeSnapshot
            // 
            this.registrationMenuTakeSnapshot.Image = global::GarbeNix.UI.Sql.Properties.Images.Snapshot16;
            this.registrationMenuTakeSnapshot.Name = "registrationMenuTakeSnapshot";
            this.registrationMenuTakeSnapshot.Size = new System.Drawing.Size(252, 22);
            this.registrationMenuTakeSnapshot.Text = GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeView_Take_Sna_pshot___;
            // 
            // DatabasesTreeView
            // 
            this.LineColor = System.Drawing.Color.Black;
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.DatabasesTreeViewMouseDown);
            this.registrationMenuStrip.ResumeLayout(false);
            this.groupMenuStrip.ResumeLayout(false);
            this.serverMenuStrip.ResumeLayout(false);
            this.databaseMenuStrip.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
