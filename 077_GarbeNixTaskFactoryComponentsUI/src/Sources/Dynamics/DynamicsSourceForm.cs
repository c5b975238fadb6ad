/*
 * Builds the design-time editor dialog for a Dynamics source pipeline component: settings are read
 * from the component's metadata custom properties and written back when OK is pressed. The
 * constructor keeps the connections, variables, metadata and a design-time wrapper, and the Load
 * event fills the connection list and restores saved properties. Choosing an entity reinitialises
 * metadata through the wrapper, then mOutputRows is rebuilt from the external columns; that list
 * backs both the column grid and the filter editor's columns. ConvertFilterToXml and
 * GetXmlFromFilter turn the filter tree into fetch XML for saving and for preview. On save,
 * mOutputRows decides which output columns are added to or removed from the first output.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Dynamics
{
    /// <summary>
    /// The dialog shows one of two step panels, column choice or filter and preview, on top of the
    /// shared header that BaseForm supplies. Every change to the component goes through mMetaData,
    /// either directly on custom properties or through mDesignTimeComponent for metadata
    /// reinitialisation.
    /// </summary>
    public class DynamicsSourceForm : BaseForm
    {
        /// <summary>
        /// The next five fields are supplied by the designer through the full constructor and are
        /// used by almost every handler. With the parameterless constructor they stay null and only
        /// the layout exists.
        /// </summary>
        private Microsoft.SqlServer.Dts.Runtime.Connections mConnections;
        private Microsoft.SqlServer.Dts.Runtime.Variables mVariables;
        private Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 mMetaData;
        private Microsoft.SqlServer.Dts.Pipeline.Wrapper.CManagedComponentWrapper mDesignTimeComponent;
        private IServiceProvider mServiceProvider;
        /// <summary>
        /// Set for the length of the Load handler, so that the EditValueChanged handlers for the
        /// entity and tracking variable combos return early while saved values are pushed into the
        /// controls.
        /// </summary>
        private bool isLoadingForm;
        /// <summary>
        /// Set while ObjectComboBox is being filled and the saved entity reselected, so
        /// ObjectComboBox_EditValueChanged does not reinitialise metadata for a selection the user
        /// did not make.
        /// </summary>
        private bool isLoadingDropdown;
        /// <summary>
        /// Sentinel entry in the connection combo. Selecting it opens the connection creation
        /// dialog instead of binding a connection, see ConnectionComboBox_SelectedIndexChanged.
        /// </summary>
        private const string CreateDynamicsConnection = "<Create New Dynamics Connection...>";

        private System.ComponentModel.IContainer components;
        internal DevExpress.XtraEditors.LabelControl LabelControl2;
        internal DevExpress.XtraEditors.ComboBoxEdit ConnectionComboBox;
        internal DevExpress.XtraEditors.ComboBoxEdit ObjectComboBox;
        internal DevExpress.XtraEditors.LabelControl LabelControl1;
        internal DevExpress.XtraEditors.GroupControl GroupControl1;
        internal DevExpress.XtraEditors.FilterControl FilterControl1;
        internal DevExpress.XtraEditors.SimpleButton PreviewDataButton;
        internal System.Windows.Forms.DataGridView DataGridView1;
        internal DevExpress.XtraEditors.SimpleButton btnCancelButton;
        internal DevExpress.XtraEditors.SimpleButton SaveButton;
        internal DevExpress.XtraEditors.TextEdit BatchSizeTextbox;
        internal DevExpress.XtraEditors.LabelControl LabelControl6;
        private Alsing.Windows.Forms.SyntaxBoxControl syntaxBoxControl1;
        private Alsing.SourceCode.SyntaxDocument syntaxDocument1;
        internal DevExpress.XtraEditors.GroupControl groupControl3;
        internal DevExpress.XtraEditors.ListBoxControl StepsListbox;
        private DevExpress.XtraEditors.PanelControl FilterPanel;
        private DevExpress.XtraEditors.PanelControl ColumnsPanel;
        private System.Windows.Forms.ToolTip toolTip1;
        internal DevExpress.XtraGrid.GridControl GridControl1;
        internal DevExpress.XtraGrid.Views.Grid.GridView GridView1;
        internal DevExpress.XtraGrid.Columns.GridColumn IncludeInOutput;
        internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit RepositoryItemCheckEdit1;
        internal DevExpress.XtraGrid.Columns.GridColumn OutputColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit RepositoryItemLookUpEdit1;
        internal DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit RepositoryItemPopupContainerEdit1;
        internal DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit RepositoryItemButtonEdit1;
        private DevExpress.XtraEditors.HyperLinkEdit FilterModeLink;
        private DevExpress.XtraEditors.SimpleButton RefreshMetadataButton;
        private DevExpress.XtraEditors.CheckEdit GetChangesCheckbox;
        internal DevExpress.XtraEditors.ComboBoxEdit TrackingVariableCombobox;
        internal DevExpress.XtraEditors.LabelControl TrackingTokenVariableLabel;

        /// <summary>
        /// The getter returns a fixed help key, and the setter discards any assignment, so the key
        /// cannot be changed from outside.
        /// </summary>
        protected override string HelpLinkURL
        {
            get { return "taskfactory-help-dynamicssource"; }
            set { }
        }

        /// <summary>
        /// Rows shown in the column grid, one per external metadata column plus the two
        /// tracking-change rows when Get Changes is on. Null means not built yet; LoadOutputRows
        /// builds it only from null, so callers set it to null to force a rebuild.
        /// </summary>
        List<DynamicsOutputRow> mOutputRows;
        /// <summary>
        /// A check-edit repository item that the constructor registers on the grid. It is used only
        /// to paint the select-all box in the first column header, not as a cell editor.
        /// </summary>
        private DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit mCheckEdit;

        /// <summary>
        /// The values follow the order of the StepsListbox items, so the selected list index can be
        /// cast straight to this enum in StepsListbox_SelectedIndexChanged_1.
        /// </summary>
        enum StepsEnum
        {
            Columns = 0,
            Filter = 1

        }

        /// <summary>
        /// Builds only the designer layout. The connection, variable and metadata fields stay
        /// unset.
        /// </summary>
        public DynamicsSourceForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Exceptions while setting the skin are swallowed, so a skin failure does not stop the
        /// dialog from opening. The loading indicator is shown before InitializeComponent and
        /// hidden in the finally block whether or not setup throws, and setup errors are shown as a
        /// message instead of failing construction.
        /// </summary>
        public DynamicsSourceForm(Microsoft.SqlServer.Dts.Runtime.Connections connections,
            Microsoft.SqlServer.Dts.Runtime.Variables variables, 
            Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 metaData,
            IServiceProvider serviceProvider)
        {
            try
            {
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black";
                DevExpress.Skins.SkinManager.EnableFormSkins();
                DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged();
            }
            catch (Exception ex)
            { }

            // Shown before the controls are created, so the indicator covers the slow part of
            // construction; the finally block below is its only matching hide.
            BaseForm.ShowLoading("Loading Task Factory...", "");

            InitializeComponent();
            FilterControl1.ShowFilterControlMenu += new DevExpress.XtraEditors.Filtering.ShowFilterControlMenuEventHandler(FilterControl1_ShowFilterControlMenu);

            try
            {
                mConnections = connections;
                mVariables = variables;
                mMetaData = metaData;
                mServiceProvider = serviceProvider;

                // Creates the design-time wrapper used later for AcquireConnections,
                // ReinitializeMetaData and ReleaseConnections when an entity is chosen or metadata
                // is refreshed.
                mDesignTimeComponent = mMetaData.Instantiate();

                IsProTask = true;

                //CHECKBOX
                mCheckEdit = (DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit)GridControl1.RepositoryItems.Add("CheckEdit");

                GarbeNix.TaskFactory.Components.UI.TFClasses.ControlsHelper.LoadSyntaxBox("",
                    syntaxBoxControl1, "GarbeNix.TaskFactory.Components.UI.XML.syn", true, true);
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowErrorMessage(ex.Message, "Error", this, false);
            }
            finally
            {
                // Runs after both success and failure, so the loading indicator never stays on
                // screen after construction.
                BaseForm.HideLoading();
            }

        }

        /// <summary>
        /// Paints a select-all checkbox into the header of the first visible column. The header is
        /// drawn normally first, then a 12 by 12 box is drawn at 3 pixels in from the header's
        /// top-left corner, checked when IsAllSelected reports every row included. Setting Handled
        /// stops the grid from painting the header a second time over it.
        /// </summary>
        void GridView1_CustomDrawColumnHeader(object sender, DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs e)
        {
            try
            {
                if (e.Column != null && e.Column.VisibleIndex == 0 )
                {
                    Rectangle r = new Rectangle(e.Bounds.Left + 3, e.Bounds.Top + 3, 12, 12);

                    DevExpress.XtraGrid.Drawing.GridColumnInfoArgs ei = e.Info;

                    // A caption that starts less than 30 pixels from the left would sit under the
                    // box, so it is moved 15 pixels right. For example, a caption at left 5 moves
                    // to left 20, just past the box that ends at left 3 plus 12.
                    if (ei.CaptionRect.Left < 30)
                    {
                        ei.CaptionRect = new Rectangle(new Point(ei.CaptionRect.Left + 15, ei.CaptionRect.Top), ei.CaptionRect.Size);
                    }

                    e.Painter.DrawObject(ei);
                    ZENMEFEN.TaskFactory.ControlsHelper.DrawCheckBox(e.Graphics, mCheckEdit, r, IsAllSelected(GridView1));
                    e.Handled = true;
                }
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowErrorMessage(ex.Message, "Error", null, false);
            }
        }

        /// <summary>
        /// Toggles all rows when a mouse-up lands on the header checkbox drawn by
        /// GridView1_CustomDrawColumnHeader. It returns at once when the grid has no data source,
        /// because CheckOrUncheckRows casts that source to the row list.
        /// </summary>
        void GridView1_MouseUp(object sender, MouseEventArgs e)
        {
            if (GridControl1.DataSource == null)
            {
                return;
            }

            System.Drawing.Point pt = new System.Drawing.Point(e.X, e.Y);

            DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo info = GridView1.CalcHitInfo(pt);

            if (info.Column != null && info.HitTest == DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitTest.Column)
            {
                DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo vi = ((DevExpress.XtraGrid.Views.Grid.GridView)info.Column.View).GetViewInfo() as DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo;

                DevExpress.XtraGrid.Drawing.GridColumnInfoArgs ci = vi.ColumnsInfo[info.Column];

                if(ci != null)
                {
                    // Rebuilds the same 12 by 12 rectangle that the header painter uses, so a hit
                    // test here matches the drawn box. If every row is currently included the
                    // click clears them all; otherwise it includes them all.
                    Rectangle r = new Rectangle(ci.Bounds.Left + 3, vi.Bounds.Top + 3, 12, 12);

                    if (r.Contains(pt))
                    {
                        CheckOrUncheckRows(!IsAllSelected(GridView1));
                        GridView1.RefreshData();
                    }

                }
            }
        }

        /// <summary>
        /// Changes only the rows whose IncludeInOutput differs from the target value. The caller
        /// refreshes the grid afterwards so the new values show.
        /// </summary>
        void CheckOrUncheckRows(bool shouldCheck)
        {
            foreach (DynamicsOutputRow row in ((List<DynamicsOutputRow>)GridControl1.DataSource).Where(row => (row.IncludeInOutput != shouldCheck)))
            {
                row.IncludeInOutput = shouldCheck;
            }
        }

        /// <summary>
        /// Copies the new state of the clicked checkbox to every selected grid row, so several rows
        /// can be included or excluded in one click. BeginUpdate and the EndUpdate in the finally
        /// block pair up even when a row cast throws, and RefreshData then redraws the cells and
        /// the header box.
        /// </summary>
        private void RepositoryItemCheckEdit1_CheckStateChanged(object sender, EventArgs e)
        {
            try
            {
                GridView1.BeginUpdate();

                int[] rows = GridView1.GetSelectedRows();

                foreach (int rowHandle in rows)
                {
                    DynamicsOutputRow row = (DynamicsOutputRow)GridView1.GetRow(rowHandle);

                    if (Convert.ToBoolean(((DevExpress.XtraEditors.CheckEdit)sender).Checked ))
                    {
                        row.IncludeInOutput = true;
                    }
                    else
                    {
                        row.IncludeInOutput = false;
                    }
                }

            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowErrorMessage(ex, "Error", null, false);
            }
            finally
            {
                GridView1.EndUpdate();
                GridView1.RefreshData();
            }


        }

        /// <summary>
        /// True only when there is at least one row and every row is included. An empty list or a
        /// null data source returns false, so the header box shows unchecked. For example, three
        /// rows with two included gives 2 not equal 3, so false.
        /// </summary>
        bool IsAllSelected(DevExpress.XtraGrid.Views.Grid.GridView grid)
        {
            if (GridControl1.DataSource == null)
            {
                return false;
            }

            List<DynamicsOutputRow> rows = (List<DynamicsOutputRow>)GridControl1.DataSource;

            var selRows = rows.OfType<DynamicsOutputRow>().Where(item => item.IncludeInOutput == true);

            if (selRows.Count() > 0)
            {
                if (selRows.Count() == rows.Count)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Looks up the connection manager whose ID is stored on the metadata under
        /// DYNAMICSCONNECTION and returns a Dynamics connection that has already been connected. It
        /// returns null when no manager is bound, and it throws when the package is offline, so
        /// callers treat an exception and a null result separately.
        /// </summary>
        GarbeNix.TaskFactory.ConnectionManagers.Dynamics.DynamicsConnection GetDynamicsConnection()
        {
            Microsoft.SqlServer.Dts.Runtime.ConnectionManager connection = 
                mConnections[GetConnectionManagerID(mMetaData, "DYNAMICSCONNECTION")];

            if (connection != null)
            {
                if (IsPackageInOfflineMode(mConnections[GetConnectionManagerID(mMetaData, "DYNAMICSCONNECTION")]))
                {
                    throw new Exception("Package is in offline mode. Cannot create a connection to the Dynamics Server.");
                }


                // AcquireConnection on this connection manager type yields the Dynamics connection
                // object itself, which the cast relies on; Connect is called before the connection
                // is returned.
                GarbeNix.TaskFactory.ConnectionManagers.Dynamics.DynamicsConnection conn = 
                    (GarbeNix.TaskFactory.ConnectionManagers.Dynamics.DynamicsConnection)connection.AcquireConnection(null);
                conn.Connect();

                return conn;
            }

            return null;
        }

        /// <summary>
        /// Fills the entity list lazily on first click. The first try block only checks that a
        /// connection can be made, so a missing connection or an offline package shows an
        /// information message and the list is not touched.
        /// </summary>
        private void ObjectComboBox_Click(object sender, EventArgs e)
        {
            try
            {
                if (GetDynamicsConnection() == null)
                {
                    GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage("Please choose a connection", "Information",
                        MessageBoxButtons.OK, MessageBoxIcon.Information, null);
                    return;
                }
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage(ex.Message, "Information",
                        MessageBoxButtons.OK, MessageBoxIcon.Information, null);
                return;
            }
            try
            {
                // Entities are fetched only while the list holds at most one item.
                // LoadCustomProperties seeds the list with just the saved entity, so the first
                // click still loads the full list and later clicks reuse it.
                if (ObjectComboBox.Properties.Items.Count <= 1)
                {
                    // The guard flag stays set through the fill, the reselection of the saved
                    // entity and ShowPopup, so none of those changes triggers a metadata
                    // reinitialisation.
                    isLoadingDropdown = true;
                    FillObjectComboBox();

                    string entity = (string)mMetaData.CustomPropertyCollection["Entity"].Value;
                    if (!string.IsNullOrEmpty(entity))
                    {
                        ObjectComboBox.SelectedItem = entity;
                    }

                    ObjectComboBox.ShowPopup();

                    isLoadingDropdown = false;
                }
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowErrorMessage(ex.Message, "Error", null, false);
            }
        }

        
        /// <summary>
        /// Builds mOutputRows from the first output's external metadata columns and binds it to the
        /// grid. A row is marked included when some output column's ExternalMetadataColumnID points
        /// at that external column. For example, external columns with IDs 10, 11 and 12 and output
        /// columns that reference 10 and 12 give rows included, excluded, included.
        /// </summary>
        void LoadOutputRows()
        {
            if (mOutputRows != null)
            {
                return;
            }

            mOutputRows = new List<DynamicsOutputRow>();

            var existingOutputColumnId = new List<int>();

            // Output columns with no external link report an ExternalMetadataColumnID of 0 or less
            // and are skipped, so they never mark a row as included.
            foreach (
                Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100 outputColumn in 
                mMetaData.OutputCollection[0].OutputColumnCollection)
            {
                if (outputColumn.ExternalMetadataColumnID > 0)
                {
                    existingOutputColumnId.Add(outputColumn.ExternalMetadataColumnID);
                }
            }

            foreach (
                Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100 externalColumn in
                mMetaData.OutputCollection[0].ExternalMetadataColumnCollection)
            {
                DynamicsOutputRow row = new DynamicsOutputRow();
                row.Name = externalColumn.Name;
                row.IdentificationString = externalColumn.IdentificationString;
                row.DataType = externalColumn.DataType;
                row.IncludeInOutput = (existingOutputColumnId.Contains(externalColumn.ID));

                mOutputRows.Add(row);
            }

            // Runs after the external columns are added, so the name check inside it also sees any
            // external column already named changetype or entityid and does not add a duplicate
            // row.
            AddTrackingChangesColumnsToOutputRows();
            
            GridControl1.DataSource = mOutputRows;
        }

        /// <summary>
        /// When Get Changes is checked, appends the changetype row as a wide string and the
        /// entityid row as a GUID, both included and flagged as tracking rows. A row is added only
        /// if no row with that name exists yet, so repeated calls add nothing more.
        /// </summary>
        void AddTrackingChangesColumnsToOutputRows()
        {
            if (GetChangesCheckbox.Checked)
            {
                if (mOutputRows.FirstOrDefault(x => x.Name == "changetype") == null)
                {
                    mOutputRows.Add(new DynamicsOutputRow() { DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, Name = "changetype", IncludeInOutput = true, IsTrackingChangesColumn = true });
                }

                if (mOutputRows.FirstOrDefault(x => x.Name == "entityid") == null)
                {
                    mOutputRows.Add(new DynamicsOutputRow() { DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID, Name = "entityid", IncludeInOutput = true, IsTrackingChangesColumn = true });
                }
            }
        }

        /// <summary>
        /// Reacts to the user picking an entity: it writes the entity into the metadata, lets the
        /// design-time component rebuild its columns for that entity, and then rebuilds the grid
        /// rows and filter columns. It returns without doing anything during form load or while the
        /// dropdown is being filled.
        /// </summary>
        private void ObjectComboBox_EditValueChanged(object sender, EventArgs e)
        {
            if (isLoadingDropdown || isLoadingForm)
            {
                return;
            }

            // Captures the newly selected entity name, so the finally block leaves the Entity
            // property set to that name. If reading SelectedItem throws before the capture, the
            // finally block writes an empty string instead.
            string prevEntityValue = string.Empty;

            try
            {
                prevEntityValue = ObjectComboBox.SelectedItem.ToString();

                mMetaData.CustomPropertyCollection["Entity"].Value =
                    ObjectComboBox.SelectedItem.ToString();

                // ReinitializeMetaData needs a connection to read the entity's attributes, so it
                // sits between AcquireConnections and ReleaseConnections. It replaces the external
                // metadata columns that LoadOutputRows reads next.
                mDesignTimeComponent.AcquireConnections(null);
                mDesignTimeComponent.ReinitializeMetaData();
                mDesignTimeComponent.ReleaseConnections();

                // Clearing the list is what lets LoadOutputRows rebuild it, since that method
                // returns early when a list already exists. Enabling the step list lets the user
                // move to the filter step once an entity has columns.
                mOutputRows = null;
                StepsListbox.Enabled = true;

                LoadOutputRows();
                AddFilterColumns();
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowErrorMessage(ex.Message, "Error", null, false);
            }
            finally
            {
                mMetaData.CustomPropertyCollection["Entity"].Value = prevEntityValue;
            }


        }

        /// <summary>
        /// Replaces the entity list with the names the connection returns, sorted. Load errors are
        /// shown as a message, and the connection is closed and the indicator hidden in the finally
        /// block; a failure in GetDynamicsConnection before the try block is left to the caller's
        /// handler.
        /// </summary>
        void FillObjectComboBox()
        {
            BaseForm.ShowLoading("", "Loading Dynamics Entities...");

            GarbeNix.TaskFactory.ConnectionManagers.Dynamics.DynamicsConnection connection =
                    GetDynamicsConnection();
            connection.Connect();

            try
            {
                ObjectComboBox.Properties.Items.Clear();

                var entities = connection.GetEntityList(0);

                Array.Sort(entities);

                foreach (string obj in entities)
                {
                    ObjectComboBox.Properties.Items.Add(obj);
                }

            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowErrorMessage("Could not load entities: " + ex.Message, "Error", null, false);
            }
            finally
            {
                if (connection != null)
                {
                    connection.Close();
                }

                BaseForm.HideLoading();
            }
        }

        /// <summary>
        /// Rebuilds the filter editor's field list from the included rows, mapping each SSIS data
        /// type to a value type and an editor. The current criteria are saved first and put back
        /// afterwards, because clearing the columns also clears criteria that refer to them.
        /// </summary>
        void AddFilterColumns()
        {
            DevExpress.Data.Filtering.CriteriaOperator crop = FilterControl1.FilterCriteria;

            FilterControl1.FilterColumns.Clear();
            FilterControl1.FilterCriteria = null;

            try
            {
                List<DynamicsOutputRow> rows =
                     (List<DynamicsOutputRow>)GridControl1.DataSource;

                DevExpress.XtraEditors.Filtering.FilterColumnCollection fcc =
                new DevExpress.XtraEditors.Filtering.FilterColumnCollection();

                foreach (DynamicsOutputRow row in rows)
                {
                    if (row.IncludeInOutput)
                    {
                        DevExpress.XtraEditors.Repository.RepositoryItem fieldEdit = null;
                        Type type = null;

                        // Maps data types as follows: DT_I4 gives int, DT_R8 double, DT_R4 float,
                        // DT_DECIMAL and DT_NUMERIC decimal, all with a spin edit; DT_BOOL gives
                        // bool with a check edit; DT_DATE and DT_DBTIMESTAMP give DateTime with a
                        // plain text edit; DT_GUID gives Guid with a text edit. String types use a
                        // memo edit, and any other type falls back to string with a text edit.
                        switch (row.DataType)
                        {
                            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4:
                                fieldEdit = new DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit();
                                type = typeof(int);
                                break;

                            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8:
                                fieldEdit = new DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit();
                                type = typeof(double);
                                break;

                            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R4:
                                fieldEdit = new DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit();
                                type = typeof(float);
                                break;

                            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DECIMAL:
                                fieldEdit = new DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit();
                                type = typeof(decimal);
                                break;

                            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL:
                                fieldEdit = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
                                type = typeof(bool);
                                break;

                            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC:
                                fieldEdit = new DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit();
                                type = typeof(decimal);
                                break;

                            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE:

                            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP:
                                fieldEdit = new DevExpress.XtraEditors.Repository.RepositoryItemTextEdit();
                                type = typeof(DateTime);
                                break;


                            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR:

                            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR:
                                fieldEdit = new DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit();
                                type = typeof(string);
                                break;

                            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT:
                                fieldEdit = new DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit();
                                type = typeof(string);
                                break;


                            case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID:
                                fieldEdit = new DevExpress.XtraEditors.Repository.RepositoryItemTextEdit();
                                type = typeof(Guid);
                                break;

                            default:
                                fieldEdit = new DevExpress.XtraEditors.Repository.RepositoryItemTextEdit();
                                type = typeof(string);
                                break;
                        }

                        // Each column is unbound and uses the row name as both field name and
                        // caption. It uses the string clause class whatever its type, which
                        // decides which operators the editor offers.
                        fcc.Add(new DevExpress.XtraEditors.Filtering.UnboundFilterColumn(row.Name, row.Name, type, fieldEdit, DevExpress.Data.Filtering.Helpers.FilterColumnClauseClass.String));
                    }
                }

                FilterControl1.SetFilterColumnsCollection(fcc);
                FilterControl1.RefreshNodes();

                FilterControl1.Refresh();
                FilterControl1.Update();

                // A null saved criteria is not assigned back, so an empty filter stays empty after
                // the rebuild.
                if (crop != null)
                {
                    FilterControl1.FilterCriteria = crop;
                }
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage(ex.Message,
                    "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
        }

        /// <summary>
        /// Trims the filter editor's context menus to the operators GetXmlFromFilter can turn into
        /// XML. It also renames the blank clauses to null clauses and retags them with the IsNull
        /// and IsNotNull clause types, so the resulting criteria become unary null checks.
        /// </summary>
        void FilterControl1_ShowFilterControlMenu(object sender, DevExpress.XtraEditors.Filtering.ShowFilterControlMenuEventArgs e)
        {
            try
            {
                if (e.MenuType == DevExpress.XtraEditors.Filtering.FilterControlMenuType.Group)
                {
                    List<DevExpress.Utils.Menu.DXMenuItem> list = new List<DevExpress.Utils.Menu.DXMenuItem>();

                    // Matches are gathered first and removed in a second loop, because removing
                    // items from a collection while it is being enumerated with foreach throws
                    // InvalidOperationException.
                    foreach (DevExpress.Utils.Menu.DXMenuItem menuItem in e.Menu.Items)
                    {
                        if (ShouldItemBeExcludedFromClauseMenu(menuItem))
                        {
                            list.Add(menuItem);
                        }

                    }

                    foreach (var excludedItem in list)
                    {
                        e.Menu.Items.Remove(excludedItem);
                    }

                }

                if (e.MenuType == DevExpress.XtraEditors.Filtering.FilterControlMenuType.Clause)
                {
                    List<DevExpress.Utils.Menu.DXMenuItem> list = new List<DevExpress.Utils.Menu.DXMenuItem>();

                    foreach (DevExpress.Utils.Menu.DXMenuItem menuItem in e.Menu.Items)
                    {
                        // Renaming happens before the exclusion check, so an item's new caption is
                        // the one compared against the exclusion list.
                        if (menuItem.Caption == "Is blank")
                        {
                            menuItem.Caption = "Is null";
                            menuItem.Tag = DevExpress.Data.Filtering.Helpers.ClauseType.IsNull;
                        }

                        if (menuItem.Caption == "Is not blank")
                        {
                            menuItem.Caption = "Is not null";
                            menuItem.Tag = DevExpress.Data.Filtering.Helpers.ClauseType.IsNotNull;
                        }

                        if (ShouldItemBeExcludedFromClauseMenu(menuItem))
                        {
                            list.Add(menuItem);
                        }
                    }

                    foreach (var excludedItem in list)
                    {
                        e.Menu.Items.Remove(excludedItem);
                    }

                }
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage(ex.ToString(),
                    "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
        }

        /// <summary>
        /// Compares the caption exactly against a fixed list of between, any-of, none-of and
        /// negated group items. A caption that differs in case or wording is not excluded.
        /// </summary>
        bool ShouldItemBeExcludedFromClauseMenu(DevExpress.Utils.Menu.DXMenuItem item)
        {
            foreach (string caption in new string[] {
                "Is between", 
                "Is not between", 
                "Is any of", 
                "Is none of",
                "Not And",
                "Not Or",
            })
            {
                if (caption == item.Caption)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Handles three kinds of selection: the create sentinel opens the platform's connection
        /// creation dialog, a named connection is stored on the metadata under DYNAMICSCONNECTION,
        /// and the SelectConnectionManager entry stores nothing.
        /// </summary>
        private void ConnectionComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (ConnectionComboBox.SelectedItem != null)
                {
                    if (ConnectionComboBox.SelectedItem.ToString() == CreateDynamicsConnection)
                    {
                        Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService svc =
                            mServiceProvider.GetService(typeof(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService))
                            as Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService;

                        if (svc != null)

                        {
                            // CreateConnection returns the new managers; an empty or null result
                            // means the user cancelled, and the combo then returns to index 0.
                            System.Collections.ArrayList arr = svc.CreateConnection("DynamicsCrmConnectionManager");

                            if (arr != null && arr.Count > 0)
                            {
                                Microsoft.SqlServer.Dts.Runtime.ConnectionManager conn =
                                    arr[0] as Microsoft.SqlServer.Dts.Runtime.ConnectionManager;

                                BaseForm.SaveConnectionManager(conn, "DYNAMICSCONNECTION", mMetaData);

                                // Reloads the combo with the new manager's ID as the selection, so
                                // the new connection appears and is chosen without another trip
                                // through the sentinel branch.
                                LoadConnectionManagers("DynamicsCrmConnectionManager", ConnectionComboBox, mConnections, conn.ID,
                                    CreateDynamicsConnection, false);
                            }
                            else
                            {
                                ConnectionComboBox.SelectedIndex = 0;
                            }

                            return;
                        }
                    }

                    if (ConnectionComboBox.SelectedItem.ToString() != SelectConnectionManager)
                    {
                        BaseForm.SaveConnectionManager(
                            GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString(), mConnections),
                            "DYNAMICSCONNECTION", mMetaData);
                    }

                }
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowErrorMessage(ex.Message, "Error", null, false);
            }

        }

        /// <summary>
        /// Pushes saved custom properties into the controls. A saved entity is added as the only
        /// list item and selected, which lets the grid and filter columns be built from existing
        /// metadata without calling the server. The ObjectComboBox change handler stays quiet
        /// because isLoadingForm is set by the caller.
        /// </summary>
        void LoadCustomProperties()
        {

            if (mMetaData.CustomPropertyCollection["Entity"].Value.ToString().Length > 0)
            {
                string entity = Convert.ToString(mMetaData.CustomPropertyCollection["Entity"].Value);

                // Seeding exactly one item keeps ObjectComboBox_Click's count check of at most one
                // true, so the full entity list is still fetched on the first click.
                ObjectComboBox.Properties.Items.Add(entity);
                ObjectComboBox.SelectedIndex = 0;
                StepsListbox.Enabled = true;

                LoadOutputRows();
                AddFilterColumns();
            }

            if (mMetaData.CustomPropertyCollection["BatchSize"].Value != null)
            {
                BatchSizeTextbox.Text = mMetaData.CustomPropertyCollection["BatchSize"].Value.ToString();
            }

            if (mMetaData.CustomPropertyCollection["FilterQuery"].Value != null)
            {
                if (!string.IsNullOrEmpty(mMetaData.CustomPropertyCollection["FilterQuery"].Value.ToString()))
                {

                    // Restores the filter from its saved string form; SaveButton_Click writes
                    // FilterQuery as the editor's FilterString, so the two match.
                    FilterControl1.FilterString = mMetaData.CustomPropertyCollection["FilterQuery"].Value.ToString();
                }
            }

            // Setting Checked raises GetChangesCheckbox_CheckedChanged, which enables the tracking
            // controls and, if rows are already loaded, adds the tracking rows to them.
            GetChangesCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection["Get Changes"].Value);
            BaseForm.LoadVariablesIntoComboBox(TrackingVariableCombobox, mMetaData.CustomPropertyCollection["Changes Token Variable"].Value.ToString(), mVariables, TypeCode.String);

        }

        /// <summary>
        /// Load order matters: the connection list is filled before LoadCustomProperties so a saved
        /// entity can be shown against its connection, and isLoadingForm stays set until both have
        /// run so their control changes do not trigger metadata reinitialisation.
        /// </summary>
        private void DynamicsSourceForm_Load(object sender, EventArgs e)
        {
            try
            {
                isLoadingForm = true;

                syntaxBoxControl1.Dock = DockStyle.Fill;
                FilterControl1.Dock = DockStyle.Fill;
                StepsListbox.SelectedIndex = 0;

                // The columns panel is laid exactly over the filter panel, so ShowStep only has to
                // switch visibility to move between the two steps.
                ColumnsPanel.Left = FilterPanel.Left;
                ColumnsPanel.Top = FilterPanel.Top;
                ColumnsPanel.Width = FilterPanel.Width;
                ColumnsPanel.Height = FilterPanel.Height;

                LoadConnectionManagers("DynamicsCrmConnectionManager", ConnectionComboBox, mConnections, GetConnectionManagerID(mMetaData, "DYNAMICSCONNECTION"), CreateDynamicsConnection, false);
                LoadCustomProperties();

                TaskNameLabel.Text = "Dynamics CRM Source";
                TaskDescriptionLabel.Text = "Configure the properties below to retrieve data from a Dynamics entity";
                IconPictureBox.Image = GarbeNix.TaskFactory.Components.UI.Properties.Resources.ResourceManager.GetObject("DynamicsSource") as System.Drawing.Image;

                isLoadingForm = false;
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowErrorMessage(ex.Message, "Error", null, false);
            }

        }

        /// <summary>
        /// Validates the settings, writes every custom property and then the output columns, and
        /// closes the dialog with OK only when no step throws. A validation failure shows a message
        /// and returns, leaving the dialog open and the metadata as it was.
        /// </summary>
        private void SaveButton_Click(object sender, EventArgs e)
        {
        
            try
            {
                //Make sure we have a connection manager selected
                if (ConnectionComboBox.SelectedItem.ToString() == SelectConnectionManager)
                {
                    GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage("Please select a connection manager.", "Information",
                        MessageBoxButtons.OK, MessageBoxIcon.Information, null);
                    return;
                }

                //Check the batch size
                if (BatchSizeTextbox.Text.Trim().Length == 0)
                {
                    // An empty batch size box is filled with 500 and accepted; a non-empty value
                    // must parse as an int from 1 to 5000. For example, 0 and 6000 are rejected,
                    // and 5000 is accepted.
                    BatchSizeTextbox.Text = "500";
                }
                else
                {
                    int batchSize;

                    if (!int.TryParse(BatchSizeTextbox.Text, out batchSize))
                    {
                        GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage("Please enter a valid number for the batch",
                            "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);

                        return;
                    }

                    if (batchSize <= 0 || batchSize > 5000)
                    {
                        GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage(
                            "The batch size must be between 1 and 5000. The default is 500.",
                            "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);

                        return;
                    }

                }

                // Set Miscellaneous properties.
                if (ObjectComboBox.SelectedItem != null)
                {
                    mMetaData.CustomPropertyCollection["Entity"].Value = ObjectComboBox.SelectedItem.ToString();
                }

                // Resolves the manager by the combo's displayed name; an entity-only change in the
                // combo has already stored the same manager through
                // ConnectionComboBox_SelectedIndexChanged.
                BaseForm.SaveConnectionManager(
                    mConnections[ConnectionComboBox.SelectedItem.ToString()],
                    "DYNAMICSCONNECTION", mMetaData);

                mMetaData.CustomPropertyCollection["BatchSize"].Value = Convert.ToInt32(BatchSizeTextbox.Text);
                // This first assignment stores the criteria object; the FilterString assignment
                // below overwrites FilterQuery, so the value kept is the string form that
                // LoadCustomProperties reads back.
                mMetaData.CustomPropertyCollection["FilterQuery"].Value = FilterControl1.FilterCriteria;

                // Built with replaceValues false, so variable references such as @User::Name stay
                // in the saved XML instead of their current values.
                string filterXml = ConvertFilterToXml(FilterControl1.FilterCriteria,false);

                mMetaData.CustomPropertyCollection["QueryXML"].Value = filterXml;

                // An empty filter turns into exactly the empty and-group, because
                // ConvertFilterToXml wraps the empty string. Either form selects fetch by entity
                // name; any condition selects query mode.
                if (string.IsNullOrEmpty(filterXml) || ( filterXml == "<filter type=\"and\"></filter>"))
                {
                    mMetaData.CustomPropertyCollection["FetchMode"].Value = GarbeNix.TaskFactory.Components.Sources.Dynamics.DynamicsSource.FetchModeEnum.EntityName;
                }
                else
                {
                    mMetaData.CustomPropertyCollection["FetchMode"].Value = GarbeNix.TaskFactory.Components.Sources.Dynamics.DynamicsSource.FetchModeEnum.Query;
                }

                mMetaData.CustomPropertyCollection["FilterQuery"].Value = FilterControl1.FilterString;
                mMetaData.CustomPropertyCollection["Get Changes"].Value = GetChangesCheckbox.Checked;

                // The SelectNewVariable entry is not stored, so choosing it leaves the previous
                // token variable in place.
                if (TrackingVariableCombobox.EditValue != null)   
                {
                    if (TrackingVariableCombobox.EditValue.ToString() != BaseForm.SelectNewVariable) 
                    {
                        mMetaData.CustomPropertyCollection["Changes Token Variable"].Value = TrackingVariableCombobox.EditValue;
                    }
                }

                //save the output columns
                SaveOutputColumns();

                this.DialogResult = DialogResult.OK;
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowErrorMessage(ex.Message,  "Error", null, false);
            }
        }

        /// <summary>
        /// Syncs the first output's columns with the grid: included rows whose external column has
        /// no output column get one, and excluded rows whose external column has an output column
        /// lose it. Tracking columns are handled at the end. Errors are shown as an information
        /// message, so SaveButton_Click still sets DialogResult.OK after a failure here.
        /// </summary>
        void SaveOutputColumns()
        {
            try
            {
                Dictionary<string, Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100> extColumns = new Dictionary<string, Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100>();

                foreach (
                        Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100 externalColumn in
                        mMetaData.OutputCollection[0].ExternalMetadataColumnCollection)
                {
                    // Keyed by IdentificationString; a second external column with the same string
                    // makes Add throw, which ends the sync through the catch block below.
                    extColumns.Add(externalColumn.IdentificationString, externalColumn);
                }

                List<int> existingOutputColumnId = new List<int>();

                foreach (
                        Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100 outputColumn in
                        mMetaData.OutputCollection[0].OutputColumnCollection)
                {
                    if (outputColumn.ExternalMetadataColumnID > 0)
                    {
                        existingOutputColumnId.Add(outputColumn.ExternalMetadataColumnID);
                    }
                }

                foreach (DynamicsOutputRow row in mOutputRows)
                {
                    // Tracking rows have no identification string, so nothing matches,
                    // FirstOrDefault gives a default pair with a null Value, and those rows are
                    // skipped by both branches below.
                    var item = extColumns.Where(a => a.Key == row.IdentificationString);

                    Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100 column =
                        item.FirstOrDefault().Value;

                    if (row.IncludeInOutput)
                    {
                        if (column != null)
                        {
                            if (!existingOutputColumnId.Contains(column.ID))
                            {
                                //Add it as an output column
                                Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100 newOutputColumn =
                                    this.mMetaData.OutputCollection[0].OutputColumnCollection.New();

                                newOutputColumn.Name = column.Name;

                                // Takes length, precision, scale and code page from the external
                                // column, so the output column matches what the external metadata
                                // describes.
                                newOutputColumn.SetDataTypeProperties(
                                    column.DataType,
                                    column.Length,
                                    column.Precision,
                                    column.Scale,
                                    column.CodePage);

                                newOutputColumn.ExternalMetadataColumnID = column.ID;
                                // Errors and truncations on this column fail the component rather
                                // than redirecting the row.
                                newOutputColumn.ErrorRowDisposition =
                                    Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition.RD_FailComponent;

                                newOutputColumn.TruncationRowDisposition =
                                    Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition.RD_FailComponent;

                                newOutputColumn.ErrorOrTruncationOperation = "DynamicsSource";
                            }
                        }
                    }
                    else
                    {
                        // Only output columns linked to this row's external column are removed;
                        // output columns without an external link are left alone.
                        if (column != null)
                        {
                            if (existingOutputColumnId.Contains(column.ID))
                            {
                                //remove it
                                Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100 found =
                                    mMetaData.OutputCollection[0].OutputColumnCollection
                                    .OfType<Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100>().Where(
                                       outputCol =>
                                           outputCol.ExternalMetadataColumnID == column.ID
                                    ).FirstOrDefault();

                                if (found != null)
                                {
                                    mMetaData.OutputCollection[0].
                                        OutputColumnCollection.RemoveObjectByID(found.ID);

                                }
                            }
                        }
                    }
                }

                // Runs after the main loop, so tracking columns are added or removed against the
                // columns that loop has just written.
                if (GetChangesCheckbox.Checked)
                {
                    AddTrackingChangesColumns();
                }
                else
                {
                    RemoveTrackingChangesColumns();
                }
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage(ex.Message,
                    "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
        }

        /// <summary>
        /// For both tracking column names, removes the output column with that name and then the
        /// external metadata column with that name. A name that is not present is skipped, so this
        /// can run when tracking was never enabled.
        /// </summary>
        void RemoveTrackingChangesColumns()
        {
            string[] nameCols = new string[]{
                "changetype",
                "entityid"
            };

            foreach (string column in nameCols)
            {
                Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100 outputColumn =
                    mMetaData.OutputCollection[0].OutputColumnCollection.OfType<Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100>()
                    .FirstOrDefault(item => item.Name == column);

                if (outputColumn != null)
                {
                    mMetaData.OutputCollection[0].OutputColumnCollection.RemoveObjectByID(outputColumn.ID);
                }

                Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100 externalColumn =
                    mMetaData.OutputCollection[0].ExternalMetadataColumnCollection.OfType<Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100>()
                    .FirstOrDefault(x => x.Name == column);

                if (externalColumn != null)
                {
                    mMetaData.OutputCollection[0].ExternalMetadataColumnCollection.RemoveObjectByID(externalColumn.ID);
                }
            }
        }

        /// <summary>
        /// When using changetracking CRM requires to have the entity id and the operation in the function
        /// they need to be added is these columns that usually aren't included in select 
        /// </summary>
        void AddTrackingChangesColumns()
        {
            // Creates a new external metadata column and a linked output column for each included
            // tracking row. Nothing is checked against existing columns with the same name before
            // they are created.
            var list = mOutputRows.Where(x => x.IncludeInOutput && x.IsTrackingChangesColumn);

            foreach (var column in list)
            {
                Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100 externalColumn =
    mMetaData.OutputCollection[0].ExternalMetadataColumnCollection.New();

                externalColumn.Name = column.Name;
                externalColumn.DataType = column.DataType;
                // changetype is a wide string and gets length 50; entityid is a GUID and gets
                // length 0, which is then passed on to the output column.
                externalColumn.Length = column.DataType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR ? 50 : 0;

                Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100 newOutputColumn =
                    this.mMetaData.OutputCollection[0].OutputColumnCollection.New();

                newOutputColumn.Name = column.Name;

                newOutputColumn.SetDataTypeProperties(column.DataType, externalColumn.Length, 0,0,0);

                newOutputColumn.ExternalMetadataColumnID = externalColumn.ID;
                newOutputColumn.ErrorRowDisposition =
                    Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition.RD_FailComponent;

                newOutputColumn.TruncationRowDisposition =
                    Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition.RD_FailComponent;

                newOutputColumn.ErrorOrTruncationOperation = "DynamicsSource";
            }
        }

        /// <summary>
        /// Validates the filter, gets a connected Dynamics connection, runs either a
        /// change-tracking request or a fetch query, and shows the returned rows in the preview
        /// grid. An error message includes the fetch query text when it was built, and the loading
        /// indicator is hidden in the finally block on every path after it is shown.
        /// </summary>
        private void PreviewDataButton_Click(object sender, EventArgs e)
        {
            string query = string.Empty;

            try
            {
                // A true result stops the preview and moves focus to the filter editor, before any
                // connection is made.
                if (CheckForMissingFilterCriteria(FilterControl1.FilterCriteria))
                {
                    GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage("All filter conditions must have criteria defined.", "Information",
                        MessageBoxButtons.OK, MessageBoxIcon.Information, null);

                    FilterControl1.Focus();
                    return;
                }

                BaseForm.ShowLoading("", "Loading Preview Rows...");

                GarbeNix.TaskFactory.ConnectionManagers.Dynamics.DynamicsConnection connection;

                try
                {
                    // Connection failures get their own message here, so the outer message with
                    // the query text is kept for failures after the query has been built.
                    connection = GetDynamicsConnection();

                    if (connection == null)
                    {
                        GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage("Please choose a connection.", "Information",
                            MessageBoxButtons.OK, MessageBoxIcon.Information, null);

                        return;
                    }
                }
                catch (Exception ex)
                {
                    GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage(ex.Message, "Information",
                        MessageBoxButtons.OK, MessageBoxIcon.Information, null);

                    return;
                }

                // Built before the branch, so the query is available for the error message in
                // change-tracking mode too, even though that mode does not send it.
                query = BuildPreviewQueryStatement();
                string xml = string.Empty;

                if (GetChangesCheckbox.Checked)
                {
                    // The two tracking rows are left out of the requested attributes because they
                    // are not entity attributes; they come back from the change-tracking response.
                    var attributes = mOutputRows.Where(x => x.IncludeInOutput && x.Name != "changetype" && x.Name != "entityid").Select(x => x.Name).ToArray();


                    xml = connection.ExecuteChangeTrackingRequest(ObjectComboBox.EditValue.ToString(), attributes, 1, 10, GetTrackingTokenValue());
                }
                else
                {
                    xml = connection.ExecuteFetch(query);
                }

                bool rowsFound = false;
                // The preview grid is bound only when at least one row was parsed; an empty or
                // rowless response clears the grid and shows the no results message.
                if (!string.IsNullOrEmpty(xml))
                {
                    DataTable dt = GetDataTableFromXml(xml);

                    if (dt.Rows.Count > 0) {
                        rowsFound = true;
                        DataGridView1.DataSource = dt;
                    }
                }

                if (!rowsFound)
                {
                    DataGridView1.DataSource = null;
                    GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage("No results returned", "Information", 
                        MessageBoxButtons.OK, MessageBoxIcon.Information, null);
                }

            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage(String.Format("Could not preview. Error was '{0}'.\n\n Query was '{1}'.", ex.Message, query), "Information",
                    MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
            finally
            {
                BaseForm.HideLoading();
            }
        }

        /// <summary>
        /// Returns null when no tracking variable is selected; otherwise it returns the variable's
        /// current value as a string, which the preview passes as the change-tracking token.
        /// </summary>
        string GetTrackingTokenValue()
        {
            object variableName = TrackingVariableCombobox.EditValue;

            if (variableName == null)
            {
                return null;
            }

            return mVariables[variableName].Value.ToString();
        }

        /// <summary>
        /// Turns response XML into a table whose columns are the included grid rows. Each child of
        /// the root element is one record, and each child element of a record whose name matches a
        /// column fills that cell.
        /// </summary>
        DataTable GetDataTableFromXml(string xml)
        {
            DataTable dt = new DataTable("Rows");

            foreach (DynamicsOutputRow row in ((List<DynamicsOutputRow>)GridControl1.DataSource).Where(item => item.IncludeInOutput))
            {
                DataColumn col = new DataColumn(row.Name);
                dt.Columns.Add(col);
            }

            System.Xml.XmlDocument doc = new XmlDocument();
            // With a null resolver, LoadXml does not fetch external DTDs or entities referenced by
            // the response.
            doc.XmlResolver = null;
            doc.LoadXml(xml);

            System.Xml.XmlNodeList recs = doc.DocumentElement.ChildNodes;

            int max = recs.Count;

            for (int i = 0; i < max; i++)
            {
                System.Xml.XmlNodeList nl = recs[i].ChildNodes;

                DataRow row = dt.NewRow();

                foreach (System.Xml.XmlElement node in nl)
                {
                    // Elements that match no included column are skipped; empty inner text leaves
                    // the cell as DBNull.
                    if (dt.Columns.Contains(node.Name))
                    {
                        string innerText = node.InnerText;

                        if (!string.IsNullOrEmpty(innerText))
                        {
                            row[node.Name] = innerText;
                        }

                        // Each attribute may fill its own column, named by FixAttributeName
                        // applied to the element name joined to the attribute name. An attribute
                        // is used only when that column exists and the value is not empty.
                        foreach (System.Xml.XmlAttribute attribute in node.Attributes)
                        {
                            string attributeColumn = GarbeNix.TaskFactory.ConnectionManagers.Dynamics.DynamicsConnection.FixAttributeName(node.Name + attribute.Name);

                            if (dt.Columns.Contains(attributeColumn) && !string.IsNullOrEmpty(attribute.Value))
                            {
                                row[attributeColumn] = attribute.Value;
                            }
                        }
                    }
                }

                // Every record adds a row, even one with no matching element, so the row count
                // equals the number of record elements.
                dt.Rows.Add(row);
            }

            return dt;
        }

        /// <summary>
        /// Assembles the preview fetch query: one attribute element per included row, then the
        /// filter when criteria exist, inside the entity and fetch elements. For example, entity
        /// contact, rows fullname and emailaddress1, batch 500 and no filter give a fetch with
        /// count 500 around the entity element holding two attribute elements. The count is the
        /// batch size text as typed.
        /// </summary>
        string BuildPreviewQueryStatement()
        {
            List<DynamicsOutputRow> rows =
                    (List<DynamicsOutputRow>)GridControl1.DataSource;

            StringBuilder sb = new StringBuilder(100);

            foreach (DynamicsOutputRow row in
                rows.Where(item => item.IncludeInOutput))
            {
                sb.AppendFormat("<attribute name='{0}'/>", row.Name);
            }

            // With no criteria no filter element is added, so the preview reads the entity without
            // conditions.
            if (FilterControl1.FilterCriteria != null )
            {
                String condition = ConvertFilterToXml(FilterControl1.FilterCriteria);
                sb.Append(condition);
            }

            string objectName = ObjectComboBox.SelectedItem.ToString();

            return
                string.Format(
                    "<fetch mapping='logical' count='{0}'><entity name='{1}'>{2}</entity></fetch>",
                    BatchSizeTextbox.Text, objectName, sb.ToString());
        }

        /// <summary>
        /// Set by GetXmlFromFilter when it writes a group element, and read by ConvertFilterToXml
        /// to decide whether a wrapper is still needed.
        /// </summary>
        bool _mDidCreateGroup = false;

        /// <summary>
        /// Makes sure the result is enclosed in one filter element. The flag is reset, the tree is
        /// converted, and the result is wrapped in an and-filter when the root was not a group. For
        /// example, a single equality condition comes back wrapped, while an or-group comes back as
        /// its own or-filter; a null filter gives the empty and-filter.
        /// </summary>
        string ConvertFilterToXml(DevExpress.Data.Filtering.CriteriaOperator filter,bool replaceValues = true)
        {
            _mDidCreateGroup = false;
            string filterXml = GetXmlFromFilter(filter, replaceValues);

            if (!_mDidCreateGroup)
            {
                filterXml = "<filter type=\"and\">" + filterXml + "</filter>";
            }

            return filterXml;
        }

        /// <summary>
        /// Handles a group, unary, binary or in operator at the root; any other type, including
        /// null, returns an empty string. Inside a group, binary, unary and nested group operands
        /// are converted, and operands of other types add nothing. With replaceValues set, variable
        /// references in values are replaced through ReplaceVariables before escaping.
        /// </summary>
        string GetXmlFromFilter(DevExpress.Data.Filtering.CriteriaOperator filter, bool replaceValues = true)
        {
            StringBuilder sb = new StringBuilder(100);

            // Both group types set the creation flag, which stops ConvertFilterToXml from adding
            // its and-wrapper.
            if (filter is DevExpress.Data.Filtering.GroupOperator)
            {
                DevExpress.Data.Filtering.GroupOperator ro = (DevExpress.Data.Filtering.GroupOperator)filter;

                if( ro.OperatorType == DevExpress.Data.Filtering.GroupOperatorType.And)
                {
                    sb.Append("<filter type=\"and\">");
                    _mDidCreateGroup = true;
                }
                else
                {
                    sb.Append("<filter type=\"or\">");
                    _mDidCreateGroup = true;
                }

                foreach (DevExpress.Data.Filtering.CriteriaOperator op2 in ro.Operands)
                {
                     if( op2 is DevExpress.Data.Filtering.BinaryOperator ) { 
                                    var op = op2 as DevExpress.Data.Filtering.BinaryOperator;
                                    var prop = op.LeftOperand as DevExpress.Data.Filtering.OperandProperty;
                                    var valueOper = op.RightOperand as DevExpress.Data.Filtering.OperandValue;
                                    var compareOperator = op.OperatorType;
                                    // The compare operator maps to a short code, so for example
                                    // [statecode] = 0 becomes a condition on statecode with
                                    // operator eq and value 0. SecurityElement.Escape turns quote,
                                    // apostrophe, angle bracket and ampersand characters into XML
                                    // entities so the value stays inside its attribute.
                                    string operatorType = GetCamlCompareOperatorForBinary(compareOperator, Convert.ToString(valueOper.Value));

                                    sb.AppendFormat("<condition attribute=\"{0}\" operator=\"{1}\" value=\"{2}\" />",
                                       prop.PropertyName, operatorType, System.Security.SecurityElement.Escape(replaceValues ?  ReplaceVariables(Convert.ToString(valueOper.Value)) :Convert.ToString(valueOper.Value)));

                     } else if (op2 is DevExpress.Data.Filtering.UnaryOperator)
                     {
                                    string prop = string.Empty;
                                    var oper = op2 as DevExpress.Data.Filtering.UnaryOperator;

                                    // The branch is chosen by the operand's runtime type name in
                                    // upper case, so BinaryOperator, InOperator and the remaining
                                    // operand types each take a separate case.
                                    var operandType = oper.Operand.GetType().Name.ToUpper();

                                    switch (operandType)
                                    {
                                        case "BINARYOPERATOR": 
                                            var op = oper.Operand as DevExpress.Data.Filtering.BinaryOperator;
                                            var prop1 = op.LeftOperand as DevExpress.Data.Filtering.OperandProperty;
                                            var valueOper = op.RightOperand as DevExpress.Data.Filtering.OperandValue;

                                            // A Not over a binary gives not-like and any other
                                            // unary type gives like. The inner binary's own
                                            // operator type is not consulted.
                                            string operatorType = "like";
                                            if (oper.OperatorType == DevExpress.Data.Filtering.UnaryOperatorType.Not)
                                            {
                                                operatorType = "not-like";
                                            }

                                            sb.AppendFormat("<condition attribute=\"{0}\" operator=\"{1}\" value=\"{2}\" />",
                                               prop1.PropertyName, operatorType, System.Security.SecurityElement.Escape(Convert.ToString(replaceValues ? ReplaceVariables(valueOper.Value.ToString()) :  valueOper.Value)));

                                            break;


                                        // An in-list under a unary Not becomes not-in. The values
                                        // are joined as quoted items, so 1 and 2 give '1','2', and
                                        // escaping then turns the apostrophes into entities.
                                        case "INOPERATOR":

                                            var inoper =
                                                 oper.Operand as DevExpress.Data.Filtering.InOperator;

                                            var propX =
                                                 inoper.LeftOperand as DevExpress.Data.Filtering.OperandProperty;

                                            string inOperator = "in";
                                            if (oper.OperatorType == DevExpress.Data.Filtering.UnaryOperatorType.Not)
                                            {
                                                inOperator = "not-in";
                                            }

                                            string inValues = string.Empty;

                                            foreach (DevExpress.Data.Filtering.CriteriaOperator innerOp2 in inoper.Operands)
                                            {
                                                DevExpress.Data.Filtering.OperandValue inOp =
                                                    innerOp2 as DevExpress.Data.Filtering.OperandValue;

                                                if (inValues.Length > 0)
                                                {
                                                    inValues += ",";
                                                }

                                                inValues += string.Format("'{0}'", inOp.Value);
                                            }

                                            sb.AppendFormat("<condition attribute=\"{0}\" operator=\"{1}\" value=\"{2}\" />",
                                               propX.PropertyName, inOperator, System.Security.SecurityElement.Escape(replaceValues ? ReplaceVariables(inValues) :  inValues));


                                            break;

                                        // Here the operand is either a property or a nested unary
                                        // around a property, as with a Not wrapped around IsNull.
                                        // IsNull gives the null operator and Not gives not-null;
                                        // any other unary type leaves the operator empty. No value
                                        // attribute is written for these conditions.
                                        default:
                                            if (oper.Operand.GetType().Name == "UnaryOperator")
                                            {
                                                prop = ((oper.Operand as DevExpress.Data.Filtering.UnaryOperator).Operand as DevExpress.Data.Filtering.OperandProperty).PropertyName;
                                            }
                                            else
                                            {
                                                prop = (oper.Operand as DevExpress.Data.Filtering.OperandProperty).PropertyName;
                                            }

                                            string operatorValue = string.Empty;

                                            switch (oper.OperatorType)
                                            {
                                                case DevExpress.Data.Filtering.UnaryOperatorType.IsNull:
                                                    operatorValue = "null";
                                                    break;

                                                case DevExpress.Data.Filtering.UnaryOperatorType.Not:
                                                    operatorValue = "not-null";
                                                    break;
                                            }

                                            sb.AppendFormat("<condition attribute=\"{0}\" operator=\"{1}\" />", prop, operatorValue);

                                            break;
                                }
                     }  else if (op2 is DevExpress.Data.Filtering.GroupOperator)
                        {
                            // Both branches convert the nested group the same way; the nested call
                            // resets the creation flag and sets it again, so the outer call sees
                            // it set and adds no wrapper.
                            if (((DevExpress.Data.Filtering.GroupOperator)op2).OperatorType == DevExpress.Data.Filtering.GroupOperatorType.And)
                            {
                                sb.Append(ConvertFilterToXml(op2, replaceValues));
                            }
                            else
                            {
                                sb.Append(ConvertFilterToXml(op2, replaceValues));
                            }
                        }
                }

                // Closes the group element opened above; both group types use the same closing
                // tag.
                if (ro.OperatorType == DevExpress.Data.Filtering.GroupOperatorType.And)
                {
                    sb.Append("</filter>");
                }
                else
                {
                    sb.Append("</filter>");
                }

            }
            else if (filter is DevExpress.Data.Filtering.UnaryOperator)
            {
                // Same mapping as the unary branch inside a group, used when the whole filter is a
                // single unary condition, such as one is-null check.
                DevExpress.Data.Filtering.UnaryOperator oper = (DevExpress.Data.Filtering.UnaryOperator)filter;

                string prop = string.Empty;

                var operandType = oper.Operand.GetType().Name.ToUpper();

                switch (operandType)
                {
                    case "BINARYOPERATOR":
                        var op = oper.Operand as DevExpress.Data.Filtering.BinaryOperator;
                        var prop1 = op.LeftOperand as DevExpress.Data.Filtering.OperandProperty;
                        var valueOper = op.RightOperand as DevExpress.Data.Filtering.OperandValue;

                        string operatorType = "like";
                        if (oper.OperatorType == DevExpress.Data.Filtering.UnaryOperatorType.Not)
                        {
                            operatorType = "not-like";
                        }

                        sb.AppendFormat("<condition attribute=\"{0}\" operator=\"{1}\" value=\"{2}\" />",
                           prop1.PropertyName, operatorType, System.Security.SecurityElement.Escape(Convert.ToString(replaceValues ? ReplaceVariables(valueOper.Value.ToString()) :  valueOper.Value)));

                        break;


                    case "INOPERATOR":

                        var inoper = oper.Operand as DevExpress.Data.Filtering.InOperator;
                        var propX = inoper.LeftOperand as DevExpress.Data.Filtering.OperandProperty;

                        string inOperator = "in";
                        if (oper.OperatorType == DevExpress.Data.Filtering.UnaryOperatorType.Not)
                        {
                            inOperator = "not-in";
                        }

                        string inValues = string.Empty;

                        foreach (DevExpress.Data.Filtering.CriteriaOperator innerOp2 in inoper.Operands)
                        {
                            DevExpress.Data.Filtering.OperandValue inOp =
                                innerOp2 as DevExpress.Data.Filtering.OperandValue;

                            if (inValues.Length > 0)
                            {
                                inValues += ",";
                            }

                            inValues += string.Format("'{0}'", inOp.Value);
                        }

                        sb.AppendFormat("<condition attribute=\"{0}\" operator=\"{1}\" value=\"{2}\" />",
                           propX.PropertyName, inOperator, System.Security.SecurityElement.Escape(replaceValues ? ReplaceVariables(inValues) :  inValues));


                        break;

                    default:
                        if (oper.Operand.GetType().Name == "UnaryOperator")
                        {
                            prop = ((oper.Operand as DevExpress.Data.Filtering.UnaryOperator).Operand as DevExpress.Data.Filtering.OperandProperty).PropertyName;
                        }
                        else
                        {
                            prop = (oper.Operand as DevExpress.Data.Filtering.OperandProperty).PropertyName;
                        }

                        string operatorValue = string.Empty;

                        switch (oper.OperatorType)
                        {
                            case DevExpress.Data.Filtering.UnaryOperatorType.IsNull:
                                operatorValue = "null";
                                break;

                            case DevExpress.Data.Filtering.UnaryOperatorType.Not:
                                operatorValue = "not-null";
                                break;
                        }

                        sb.AppendFormat("<condition attribute=\"{0}\" operator=\"{1}\" />", prop, operatorValue);

                        break;
                }
            }
            else if (filter is DevExpress.Data.Filtering.BinaryOperator)
            {
                // A single comparison at the root. ConvertFilterToXml wraps the condition in an
                // and-filter because no group was created.
                DevExpress.Data.Filtering.BinaryOperator op = (DevExpress.Data.Filtering.BinaryOperator)filter;
                var prop = op.LeftOperand as DevExpress.Data.Filtering.OperandProperty;
                var valueOper = op.RightOperand as DevExpress.Data.Filtering.OperandValue;
                var compareOperator = op.OperatorType;
                string operatorType = GetCamlCompareOperatorForBinary(compareOperator, Convert.ToString(valueOper.Value));

                sb.AppendFormat("<condition attribute=\"{0}\" operator=\"{1}\" value=\"{2}\" />",
                   prop.PropertyName, operatorType, System.Security.SecurityElement.Escape(Convert.ToString(replaceValues ?  ReplaceVariables(valueOper.Value.ToString()): valueOper.Value)));
            }
            else if (filter is DevExpress.Data.Filtering.InOperator)
            {
                // An in-list at the root always uses the in operator; not-in is produced only when
                // a unary Not wraps the list.
                DevExpress.Data.Filtering.InOperator inoper = (DevExpress.Data.Filtering.InOperator)filter; var propX = inoper.LeftOperand as DevExpress.Data.Filtering.OperandProperty;

                string inValues = string.Empty;

                foreach (DevExpress.Data.Filtering.CriteriaOperator innerOp2 in inoper.Operands)
                {
                    DevExpress.Data.Filtering.OperandValue inOp =
                        innerOp2 as DevExpress.Data.Filtering.OperandValue;

                    if (inValues.Length > 0)
                    {
                        inValues += ",";
                    }

                    inValues += string.Format("'{0}'", inOp.Value);
                }

                sb.AppendFormat("<condition attribute=\"{0}\" operator=\"{1}\" value=\"{2}\" />",
                propX.PropertyName, "in", System.Security.SecurityElement.Escape(replaceValues ? ReplaceVariables(inValues) :  inValues));
            }


            return sb.ToString();
        }

        internal string ReplaceVariables(string value, bool convertDatesToUTC = true)
        {
            if (!value.Contains("@"))
            {
                return value;
            }

            // Group 1 captures the name without the @, including an optional namespace prefix such
            // as User::, so it can index the variable collection directly.
            System.Text.RegularExpressions.Regex r =
                new System.Text.RegularExpressions.Regex(@"@(([\$a-zA-Z0-9_]+::)?[a-zA-Z0-9_]+)");

            System.Text.RegularExpressions.MatchCollection mc = r.Matches(value);

            foreach (System.Text.RegularExpressions.Match m in mc)
            {
                string variableName = m.Groups[1].Value;

                Microsoft.SqlServer.Dts.Runtime.Variable var = mVariables[variableName];

                string valueForVariable = var.Value.ToString();

                // Only variables typed as DateTime are reformatted; every other type uses the
                // ToString text of its value.
                if (var.DataType == TypeCode.DateTime) 
                {
                    if (convertDatesToUTC)
                    {
                        DateTime dt = Convert.ToDateTime(valueForVariable);
                        dt = dt.ToUniversalTime();
                        
                        //DateTime needs to be in UTC format
                        valueForVariable = dt.ToString("yyyy-MM-ddTHH:mm:ssZ");
                    }
                    else
                    {
                        DateTime dt = Convert.ToDateTime(valueForVariable);
                        valueForVariable = dt.ToString("yyyy-MM-ddTHH:mm:ssZ");
                    }
                }

                // Each match is used as a regex pattern, so the name is escaped first and must not
                // be followed by further name characters. A $ in the value is kept literally.
                // Every occurrence of the same token is replaced in one pass.
                value = System.Text.RegularExpressions.Regex.Replace(value, System.Text.RegularExpressions.Regex.Escape(m.Value) + "(?![a-zA-Z0-9_]|::)", valueForVariable.Replace("$", "$$"));
            }

            return value;
        }

        /// <summary>
        /// Maps filter editor comparison types to fetch condition operator codes: Like to like,
        /// Equal to eq, NotEqual to ne, Greater to gt, GreaterOrEqual to ge, Less to lt, and
        /// LessOrEqual to le.
        /// </summary>
        string GetCamlCompareOperatorForBinary(DevExpress.Data.Filtering.BinaryOperatorType compareOperator, string criteria)
        {
            switch (compareOperator)
            {
                case DevExpress.Data.Filtering.BinaryOperatorType.Like:
                    return "like";

                case DevExpress.Data.Filtering.BinaryOperatorType.Equal:
                    return "eq";

                case DevExpress.Data.Filtering.BinaryOperatorType.NotEqual:
                    return "ne";

                case DevExpress.Data.Filtering.BinaryOperatorType.Greater:
                    return "gt";

                case DevExpress.Data.Filtering.BinaryOperatorType.GreaterOrEqual:
                    return "ge";

                case DevExpress.Data.Filtering.BinaryOperatorType.Less:
                    return "lt";

                case DevExpress.Data.Filtering.BinaryOperatorType.LessOrEqual:
                    return "le";

                // Any comparison type not listed falls back to eq rather than failing.
                default:
                    return "eq";
            }
        }

        /// <summary>
        /// The list index is cast straight to StepsEnum; index 0 shows the columns step and
        /// anything else takes the filter branch in ShowStep.
        /// </summary>
        private void StepsListbox_SelectedIndexChanged_1(object sender, EventArgs e)
        {
            ShowStep((StepsEnum)StepsListbox.SelectedIndex);
            return;
        }

        void ShowStep(StepsEnum step)
        {
            switch (step)
            {
                case StepsEnum.Columns:
                    ColumnsPanel.Visible = true;
                    FilterPanel.Visible = false;
                    break;

                // Rebuilds the filter columns each time the filter step opens, so columns included
                // or excluded on the columns step are offered in the editor.
                default:

                    AddFilterColumns();

                    FilterPanel.Visible = true;
                    ColumnsPanel.Visible = false;

                    break;
            }

        }

        /// <summary>
        /// Switches between the filter editor and a read-only XML view, using the link text as the
        /// current mode. The XML shown is built with variable replacement, so it holds current
        /// variable values rather than the @ references that SaveButton_Click stores.
        /// </summary>
        private void FilterModeLink_OpenLink(object sender, DevExpress.XtraEditors.Controls.OpenLinkEventArgs e)
        {
            try
            {
                if (FilterModeLink.Text == "Show Filter XML")
                {
                    FilterControl1.Visible = false;
                    this.syntaxBoxControl1.Visible = true;
                    GarbeNix.TaskFactory.Components.UI.TFClasses.ControlsHelper.LoadSyntaxBox(ConvertFilterToXml(FilterControl1.FilterCriteria),
                        syntaxBoxControl1, "", false, false);
                    FilterModeLink.Text = "Show Filter Editor";

                }
                else
                {
                    FilterControl1.Visible = true;
                    this.syntaxBoxControl1.Visible = false;
                    FilterModeLink.Text = "Show Filter XML";
                }
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage(ex.Message,
                    "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
        }

        /// <summary>
        /// Rebuilds metadata and grid rows for the selected entity, like
        /// ObjectComboBox_EditValueChanged but started by the user and with a loading indicator. It
        /// returns without action when no entity is selected or no connection is bound; connection
        /// errors are shown as information.
        /// </summary>
        private void RefreshMetadataButton_Click(object sender, EventArgs e)
        {
            string prevEntityValue = string.Empty;

            if (ObjectComboBox.SelectedItem == null || (ObjectComboBox.SelectedItem.ToString()) == string.Empty)
            {
                return;
            }

            try
            {
                GarbeNix.TaskFactory.ConnectionManagers.Dynamics.DynamicsConnection connection = GetDynamicsConnection();

                if (connection == null)
                    return;
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage(ex.Message, "Information",
                        MessageBoxButtons.OK, MessageBoxIcon.Information, null);

                return;
            }

            try
            {
                BaseForm.ShowLoading("", "Refreshing Metadata...");

                prevEntityValue = ObjectComboBox.SelectedItem.ToString();

                mMetaData.CustomPropertyCollection["Entity"].Value =
                    ObjectComboBox.SelectedItem.ToString();

                mDesignTimeComponent.AcquireConnections(null);
                mDesignTimeComponent.ReinitializeMetaData();
                mDesignTimeComponent.ReleaseConnections();

                mOutputRows = null;
                StepsListbox.Enabled = true;

                LoadOutputRows();
                AddFilterColumns();
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowErrorMessage(ex.Message, "Error", null, false);
            }
            finally
            {
                // Writes the captured entity name back into the Entity property on both success
                // and failure, and hides the indicator shown above.
                mMetaData.CustomPropertyCollection["Entity"].Value = prevEntityValue;
                BaseForm.HideLoading();
            }
        }

        /// <summary>
        /// Change tracking and the filter editor are exclusive: checking the box enables the token
        /// variable controls and disables the filter editor. When rows are already loaded, the two
        /// tracking rows are added or removed so the grid matches the checkbox.
        /// </summary>
        private void GetChangesCheckbox_CheckedChanged(object sender, EventArgs e)
        {
            TrackingTokenVariableLabel.Enabled = GetChangesCheckbox.Checked;
            TrackingVariableCombobox.Enabled = GetChangesCheckbox.Checked;

            FilterControl1.Enabled = !GetChangesCheckbox.Checked;

            // Before an entity is loaded there are no rows to change; LoadOutputRows later adds
            // the tracking rows itself if the box is checked.
            if (mOutputRows == null)
            {
                return;
            }

            if(GetChangesCheckbox.Checked){
                AddTrackingChangesColumnsToOutputRows();

            }
            else
            {
                DynamicsOutputRow row = mOutputRows.FirstOrDefault(x => x.Name == "changetype");

                if (row != null)
                {
                    mOutputRows.Remove(row);
                }

                row = mOutputRows.FirstOrDefault(x => x.Name == "entityid");

                if (row != null)
                {
                    mOutputRows.Remove(row);
                }
            }
        }

        /// <summary>
        /// Opens the platform's variable creation prompt when the create-new entry is chosen. A
        /// created variable is reloaded into the combo and selected; a cancelled prompt, or a
        /// missing variable service, returns the combo to index 0. Other selections need no action
        /// here because SaveButton_Click reads the combo directly.
        /// </summary>
        private void TrackingVariableCombobox_EditValueChanged(object sender, EventArgs e)
        {
            if (isLoadingForm)
            {
                return;
            }

            try
            {
                if (TrackingVariableCombobox.SelectedItem.ToString() == BaseForm.CreateNewVariable)
                {
                    Microsoft.SqlServer.Dts.Runtime.DtsContainer containerPoint = null;

                    Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService variableService =
                                mServiceProvider.GetService(typeof(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)) as Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService;

                    if (variableService != null)
                    {
                        Microsoft.SqlServer.Dts.Runtime.Variable newVariable =
                          variableService.PromptAndCreateVariable(this, containerPoint, 
                              "DataToken", // default value
                              "User", // namespace
                              typeof(string) // datatype
                              );

                        if (newVariable != null)
                        {
                            LoadVariablesIntoComboBox(TrackingVariableCombobox, newVariable.QualifiedName, mVariables, TypeCode.String);
                        }
                        else
                        {
                            TrackingVariableCombobox.SelectedIndex = 0;
                        }

                    }
                    else
                    {
                        TrackingVariableCombobox.SelectedIndex = 0;
                    }

                }
            }
            catch (Exception ex)
            {
                GarbeNix.TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage(ex.Message,
                    "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
        }

        /// <summary>
        /// Disposes the designer container's components when disposing, then lets the base form
        /// release its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds and wires the designer layout. The step list and the tracking variable combo
        /// start disabled; they are enabled later by an entity load and by the Get Changes
        /// checkbox, respectively. Event handlers for the combos, buttons, grid header, check edit,
        /// steps list and Load are attached here.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DynamicsSourceForm));
            DevExpress.Utils.SerializableAppearanceObject serializableAppearanceObject1 = new DevExpress.Utils.SerializableAppearanceObject();
            DevExpress.Utils.SerializableAppearanceObject serializableAppearanceObject2 = new DevExpress.Utils.SerializableAppearanceObject();
            this.LabelControl2 = new DevExpress.XtraEditors.LabelControl();
            this.ConnectionComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.ObjectComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.LabelControl1 = new DevExpress.XtraEditors.LabelControl();
            this.GroupControl1 = new DevExpress.XtraEditors.GroupControl();
            this.FilterModeLink = new DevExpress.XtraEditors.HyperLinkEdit();
            this.syntaxBoxControl1 = new Alsing.Windows.Forms.SyntaxBoxControl();
            this.syntaxDocument1 = new Alsing.SourceCode.SyntaxDocument();
            this.FilterControl1 = new DevExpress.XtraEditors.FilterControl();
            this.PreviewDataButton = new DevExpress.XtraEditors.SimpleButton();
            this.DataGridView1 = new System.Windows.Forms.DataGridView();
            this.btnCancelButton = new DevExpress.XtraEditors.SimpleButton();
            this.SaveButton = new DevExpress.XtraEditors.SimpleButton();
            this.BatchSizeTextbox = new DevExpress.XtraEditors.TextEdit();
            this.LabelControl6 = new DevExpress.XtraEditors.LabelControl();
            this.groupControl3 = new DevExpress.XtraEditors.GroupControl();
            this.StepsListbox = new DevExpress.XtraEditors.ListBoxControl();
            this.FilterPanel = new DevExpress.XtraEditors.PanelControl();
            this.ColumnsPanel = new DevExpress.XtraEditors.PanelControl();
            this.GridControl1 = new DevExpress.XtraGrid.GridControl();
            this.GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.IncludeInOutput = new DevExpress.XtraGrid.Columns.GridColumn();
            this.RepositoryItemCheckEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.OutputColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.RepositoryItemLookUpEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.RepositoryItemPopupContainerEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit();
            this.RepositoryItemButtonEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
            this.toolTip1 = new System.Windows.Forms.ToolTip();
            this.RefreshMetadataButton = new DevExpress.XtraEditors.SimpleButton();
            this.GetChangesCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.TrackingVariableCombobox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.TrackingTokenVariableLabel = new DevExpress.XtraEditors.LabelControl();
            ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).BeginInit();
            this.PanelControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IconPictureBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ConnectionComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ObjectComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl1)).BeginInit();
            this.GroupControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.FilterModeLink.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DataGridView1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BatchSizeTextbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl3)).BeginInit();
            this.groupControl3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.StepsListbox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.FilterPanel)).BeginInit();
            this.FilterPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ColumnsPanel)).BeginInit();
            this.ColumnsPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.GridControl1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.GridView1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemCheckEdit1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemLookUpEdit1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemPopupContainerEdit1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemButtonEdit1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.GetChangesCheckbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.TrackingVariableCombobox.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // PanelControl1
            // 
            this.PanelControl1.Appearance.BackColor = System.Drawing.Color.White;
            this.PanelControl1.Appearance.Options.UseBackColor = true;
            this.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
            this.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = false;
            this.PanelControl1.Size = new System.Drawing.Size(735, 59);
            // 
            // IconPictureBox
            // 
            this.IconPictureBox.Location = new System.Drawing.Point(7631, 5);
            // 
            // TaskNameLabel
            // 
            this.TaskNameLabel.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.TaskNameLabel.Appearance.Options.UseFont = true;
            // 
            // LabelControl2
            // 
            this.LabelControl2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.LabelControl2.Location = new System.Drawing.Point(369, 66);
            this.LabelControl2.Name = "LabelControl2";
            this.LabelControl2.Size = new System.Drawing.Size(80, 13);
            this.LabelControl2.TabIndex = 38;
            this.LabelControl2.Text = "Dynamics Entity:";
            // 
            // ConnectionComboBox
            // 
            this.ConnectionComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.ConnectionComboBox.Location = new System.Drawing.Point(76, 63);
            this.ConnectionComboBox.Name = "ConnectionComboBox";
            this.ConnectionComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.ConnectionComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.ConnectionComboBox.Size = new System.Drawing.Size(287, 20);
            this.ConnectionComboBox.TabIndex = 36;
            this.ConnectionComboBox.Tag = "The Dynamics connection to use";
            this.ConnectionComboBox.SelectedIndexChanged += new System.EventHandler(this.ConnectionComboBox_SelectedIndexChanged);
            // 
            // ObjectComboBox
            // 
            this.ObjectComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.ObjectComboBox.Location = new System.Drawing.Point(458, 63);
            this.ObjectComboBox.Name = "ObjectComboBox";
            this.ObjectComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.ObjectComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.ObjectComboBox.Size = new System.Drawing.Size(265, 20);
            this.ObjectComboBox.TabIndex = 35;
            this.ObjectComboBox.Tag = "The Dynamics entity to retreive data from";
            this.ObjectComboBox.EditValueChanged += new System.EventHandler(this.ObjectComboBox_EditValueChanged);
            this.ObjectComboBox.Click += new System.EventHandler(this.ObjectComboBox_Click);
            // 
            // LabelControl1
            // 
            this.LabelControl1.Location = new System.Drawing.Point(12, 68);
            this.LabelControl1.Name = "LabelControl1";
            this.LabelControl1.Size = new System.Drawing.Size(58, 13);
            this.LabelControl1.TabIndex = 37;
            this.LabelControl1.Text = "Connection:";
            // 
            // GroupControl1
            // 
            this.GroupControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.GroupControl1.Controls.Add(this.FilterModeLink);
            this.GroupControl1.Controls.Add(this.syntaxBoxControl1);
            this.GroupControl1.Controls.Add(this.FilterControl1);
            this.GroupControl1.Location = new System.Drawing.Point(173, 122);
            this.GroupControl1.Name = "GroupControl1";
            this.GroupControl1.Size = new System.Drawing.Size(545, 185);
            this.GroupControl1.TabIndex = 41;
            this.GroupControl1.Text = "Filter";
            // 
            // FilterModeLink
            // 
            this.FilterModeLink.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.FilterModeLink.EditValue = "Show Filter XML";
            this.FilterModeLink.Location = new System.Drawing.Point(440, 0);
            this.FilterModeLink.Name = "FilterModeLink";
            this.FilterModeLink.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.FilterModeLink.Properties.Appearance.Options.UseBackColor = true;
            this.FilterModeLink.Properties.Appearance.Options.UseTextOptions = true;
            this.FilterModeLink.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.FilterModeLink.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.FilterModeLink.Size = new System.Drawing.Size(100, 18);
            this.FilterModeLink.TabIndex = 9;
            this.FilterModeLink.OpenLink += new DevExpress.XtraEditors.Controls.OpenLinkEventHandler(this.FilterModeLink_OpenLink);
            // 
            // syntaxBoxControl1
            // 
            this.syntaxBoxControl1.ActiveView = Alsing.Windows.Forms.ActiveView.BottomRight;
            this.syntaxBoxControl1.AutoListPosition = null;
            this.syntaxBoxControl1.AutoListSelectedText = "a123";
            this.syntaxBoxControl1.AutoListVisible = false;
            this.syntaxBoxControl1.BackColor = System.Drawing.Color.White;
            this.syntaxBoxControl1.BorderStyle = Alsing.Windows.Forms.BorderStyle.None;
            this.syntaxBoxControl1.CopyAsRTF = false;
            this.syntaxBoxControl1.Document = this.syntaxDocument1;
            this.syntaxBoxControl1.FontName = "Courier new";
            this.syntaxBoxControl1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.syntaxBoxControl1.InfoTipCount = 1;
            this.syntaxBoxControl1.InfoTipPosition = null;
            this.syntaxBoxControl1.InfoTipSelectedIndex = 1;
            this.syntaxBoxControl1.InfoTipVisible = false;
            this.syntaxBoxControl1.Location = new System.Drawing.Point(5, 22);
            this.syntaxBoxControl1.LockCursorUpdate = false;
            this.syntaxBoxControl1.Name = "syntaxBoxControl1";
            this.syntaxBoxControl1.ShowScopeIndicator = false;
            this.syntaxBoxControl1.Size = new System.Drawing.Size(211, 160);
            this.syntaxBoxControl1.SmoothScroll = false;
            this.syntaxBoxControl1.SplitviewH = -4;
            this.syntaxBoxControl1.SplitviewV = -4;
            this.syntaxBoxControl1.TabGuideColor = System.Drawing.Color.FromArgb(((int)(((byte)(233)))), ((int)(((byte)(233)))), ((int)(((byte)(233)))));
            this.syntaxBoxControl1.TabIndex = 8;
            this.syntaxBoxControl1.Text = "syntaxBoxControl1";
            this.syntaxBoxControl1.Visible = false;
            this.syntaxBoxControl1.WhitespaceColor = System.Drawing.SystemColors.ControlDark;
            // 
            // syntaxDocument1
            // 
            this.syntaxDocument1.Lines = new string[] {
        ""};
            this.syntaxDocument1.MaxUndoBufferSize = 1000;
            this.syntaxDocument1.Modified = false;
            this.syntaxDocument1.UndoStep = 0;
            // 
            // FilterControl1
            // 
            this.FilterControl1.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.FilterControl1.Location = new System.Drawing.Point(222, 19);
            this.FilterControl1.Name = "FilterControl1";
            this.FilterControl1.Size = new System.Drawing.Size(324, 163);
            this.FilterControl1.TabIndex = 7;
            this.FilterControl1.Text = "FilterControl1";
            // 
            // PreviewDataButton
            // 
            this.PreviewDataButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.PreviewDataButton.Location = new System.Drawing.Point(475, 196);
            this.PreviewDataButton.Name = "PreviewDataButton";
            this.PreviewDataButton.Size = new System.Drawing.Size(75, 23);
            this.PreviewDataButton.TabIndex = 40;
            this.PreviewDataButton.Text = "Preview Data";
            this.PreviewDataButton.Click += new System.EventHandler(this.PreviewDataButton_Click);
            // 
            // DataGridView1
            // 
            this.DataGridView1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.DataGridView1.Location = new System.Drawing.Point(5, 225);
            this.DataGridView1.Name = "DataGridView1";
            this.DataGridView1.RowTemplate.ReadOnly = true;
            this.DataGridView1.Size = new System.Drawing.Size(545, 124);
            this.DataGridView1.TabIndex = 39;
            // 
            // btnCancelButton
            // 
            this.btnCancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancelButton.Location = new System.Drawing.Point(646, 477);
            this.btnCancelButton.Name = "btnCancelButton";
            this.btnCancelButton.Size = new System.Drawing.Size(75, 23);
            this.btnCancelButton.TabIndex = 43;
            this.btnCancelButton.Text = "&Cancel";
            // 
            // SaveButton
            // 
            this.SaveButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.SaveButton.Location = new System.Drawing.Point(565, 477);
            this.SaveButton.Name = "SaveButton";
            this.SaveButton.Size = new System.Drawing.Size(75, 23);
            this.SaveButton.TabIndex = 42;
            this.SaveButton.Text = "OK";
            this.SaveButton.Click += new System.EventHandler(this.SaveButton_Click);
            // 
            // BatchSizeTextbox
            // 
            this.BatchSizeTextbox.Location = new System.Drawing.Point(76, 90);
            this.BatchSizeTextbox.Name = "BatchSizeTextbox";
            this.BatchSizeTextbox.Size = new System.Drawing.Size(62, 20);
            this.BatchSizeTextbox.TabIndex = 45;
            this.BatchSizeTextbox.Tag = "The number of records to retrieve for each trip to the Dynamics Server";
            // 
            // LabelControl6
            // 
            this.LabelControl6.Location = new System.Drawing.Point(17, 92);
            this.LabelControl6.Name = "LabelControl6";
            this.LabelControl6.Size = new System.Drawing.Size(53, 13);
            this.LabelControl6.TabIndex = 44;
            this.LabelControl6.Text = "Batch Size:";
            // 
            // groupControl3
            // 
            this.groupControl3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)));
            this.groupControl3.Controls.Add(this.StepsListbox);
            this.groupControl3.Location = new System.Drawing.Point(12, 115);
            this.groupControl3.Name = "groupControl3";
            this.groupControl3.Size = new System.Drawing.Size(152, 356);
            this.groupControl3.TabIndex = 46;
            this.groupControl3.Text = "Steps";
            // 
            // StepsListbox
            // 
            this.StepsListbox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.StepsListbox.Enabled = false;
            this.StepsListbox.Items.AddRange(new object[] {
            "Choose Columns",
            "Filter & Preview Rows"});
            this.StepsListbox.Location = new System.Drawing.Point(2, 22);
            this.StepsListbox.Name = "StepsListbox";
            this.StepsListbox.Size = new System.Drawing.Size(148, 332);
            this.StepsListbox.TabIndex = 8;
            this.StepsListbox.SelectedIndexChanged += new System.EventHandler(this.StepsListbox_SelectedIndexChanged_1);
            // 
            // FilterPanel
            // 
            this.FilterPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.FilterPanel.Controls.Add(this.DataGridView1);
            this.FilterPanel.Controls.Add(this.PreviewDataButton);
            this.FilterPanel.Location = new System.Drawing.Point(168, 117);
            this.FilterPanel.Name = "FilterPanel";
            this.FilterPanel.Size = new System.Drawing.Size(555, 354);
            this.FilterPanel.TabIndex = 47;
            // 
            // ColumnsPanel
            // 
            this.ColumnsPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.ColumnsPanel.Controls.Add(this.GridControl1);
            this.ColumnsPanel.Location = new System.Drawing.Point(222, 113);
            this.ColumnsPanel.Name = "ColumnsPanel";
            this.ColumnsPanel.Size = new System.Drawing.Size(534, 351);
            this.ColumnsPanel.TabIndex = 48;
            // 
            // GridControl1
            // 
            this.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GridControl1.Location = new System.Drawing.Point(2, 2);
            this.GridControl1.MainView = this.GridView1;
            this.GridControl1.Name = "GridControl1";
            this.GridControl1.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.RepositoryItemLookUpEdit1,
            this.RepositoryItemPopupContainerEdit1,
            this.RepositoryItemButtonEdit1,
            this.RepositoryItemCheckEdit1});
            this.GridControl1.Size = new System.Drawing.Size(530, 347);
            this.GridControl1.TabIndex = 1;
            this.GridControl1.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.GridView1});
            // 
            // GridView1
            // 
            this.GridView1.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.IncludeInOutput,
            this.OutputColumn});
            this.GridView1.GridControl = this.GridControl1;
            this.GridView1.Name = "GridView1";
            this.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False;
            this.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False;
            this.GridView1.OptionsCustomization.AllowColumnMoving = false;
            this.GridView1.OptionsCustomization.AllowFilter = false;
            this.GridView1.OptionsCustomization.AllowGroup = false;
            this.GridView1.OptionsCustomization.AllowQuickHideColumns = false;
            this.GridView1.OptionsCustomization.AllowSort = false;
            this.GridView1.OptionsFilter.AllowColumnMRUFilterList = false;
            this.GridView1.OptionsFilter.AllowFilterEditor = false;
            this.GridView1.OptionsFilter.AllowMRUFilterList = false;
            this.GridView1.OptionsView.ShowGroupExpandCollapseButtons = false;
            this.GridView1.OptionsView.ShowGroupPanel = false;
            this.GridView1.CustomDrawColumnHeader += new DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventHandler(this.GridView1_CustomDrawColumnHeader);
            this.GridView1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.GridView1_MouseUp);
            // 
            // IncludeInOutput
            // 
            this.IncludeInOutput.Caption = "Include In Output";
            this.IncludeInOutput.ColumnEdit = this.RepositoryItemCheckEdit1;
            this.IncludeInOutput.FieldName = "IncludeInOutput";
            this.IncludeInOutput.Name = "IncludeInOutput";
            this.IncludeInOutput.Visible = true;
            this.IncludeInOutput.VisibleIndex = 0;
            this.IncludeInOutput.Width = 58;
            // 
            // RepositoryItemCheckEdit1
            // 
            this.RepositoryItemCheckEdit1.AutoHeight = false;
            this.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1";
            this.RepositoryItemCheckEdit1.CheckedChanged += new System.EventHandler(this.RepositoryItemCheckEdit1_CheckStateChanged);
            // 
            // OutputColumn
            // 
            this.OutputColumn.Caption = "External Metadata Column";
            this.OutputColumn.FieldName = "Name";
            this.OutputColumn.Name = "OutputColumn";
            this.OutputColumn.OptionsColumn.AllowEdit = false;
            this.OutputColumn.OptionsColumn.ReadOnly = true;
            this.OutputColumn.Visible = true;
            this.OutputColumn.VisibleIndex = 1;
            this.OutputColumn.Width = 150;
            // 
            // RepositoryItemLookUpEdit1
            // 
            this.RepositoryItemLookUpEdit1.AutoHeight = false;
            this.RepositoryItemLookUpEdit1.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.RepositoryItemLookUpEdit1.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat;
            this.RepositoryItemLookUpEdit1.Name = "RepositoryItemLookUpEdit1";
            this.RepositoryItemLookUpEdit1.NullText = "";
            // 
            // RepositoryItemPopupContainerEdit1
            // 
            this.RepositoryItemPopupContainerEdit1.AutoHeight = false;
            this.RepositoryItemPopupContainerEdit1.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo),
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo),
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.RepositoryItemPopupContainerEdit1.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat;
            this.RepositoryItemPopupContainerEdit1.CloseOnLostFocus = false;
            this.RepositoryItemPopupContainerEdit1.CloseOnOuterMouseClick = false;
            this.RepositoryItemPopupContainerEdit1.Name = "RepositoryItemPopupContainerEdit1";
            // 
            // RepositoryItemButtonEdit1
            // 
            this.RepositoryItemButtonEdit1.AutoHeight = false;
            this.RepositoryItemButtonEdit1.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(),
            new DevExpress.XtraEditors.Controls.EditorButton(),
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, true, true, false, DevExpress.XtraEditors.ImageLocation.MiddleCenter, ((System.Drawing.Image)(resources.GetObject("RepositoryItemButtonEdit1.Buttons"))), new DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), serializableAppearanceObject1, "Move Up", "Up", null, true),
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, true, true, false, DevExpress.XtraEditors.ImageLocation.MiddleCenter, ((System.Drawing.Image)(resources.GetObject("RepositoryItemButtonEdit1.Buttons1"))), new DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), serializableAppearanceObject2, "Move Down", "Down", null, true)});
            this.RepositoryItemButtonEdit1.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat;
            this.RepositoryItemButtonEdit1.Name = "RepositoryItemButtonEdit1";
            this.RepositoryItemButtonEdit1.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            // 
            // RefreshMetadataButton
            // 
            this.RefreshMetadataButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.RefreshMetadataButton.Location = new System.Drawing.Point(429, 477);
            this.RefreshMetadataButton.Name = "RefreshMetadataButton";
            this.RefreshMetadataButton.Size = new System.Drawing.Size(130, 23);
            this.RefreshMetadataButton.TabIndex = 50;
            this.RefreshMetadataButton.Text = "Refresh Metadata";
            this.RefreshMetadataButton.Click += new System.EventHandler(this.RefreshMetadataButton_Click);
            // 
            // GetChangesCheckbox
            // 
            this.GetChangesCheckbox.Location = new System.Drawing.Point(144, 91);
            this.GetChangesCheckbox.Name = "GetChangesCheckbox";
            this.GetChangesCheckbox.Properties.Caption = "Get Changes";
            this.GetChangesCheckbox.Size = new System.Drawing.Size(88, 18);
            this.GetChangesCheckbox.TabIndex = 51;
            this.GetChangesCheckbox.CheckedChanged += new System.EventHandler(this.GetChangesCheckbox_CheckedChanged);
            // 
            // TrackingVariableCombobox
            // 
            this.TrackingVariableCombobox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.TrackingVariableCombobox.Enabled = false;
            this.TrackingVariableCombobox.Location = new System.Drawing.Point(361, 89);
            this.TrackingVariableCombobox.Name = "TrackingVariableCombobox";
            this.TrackingVariableCombobox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.TrackingVariableCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.TrackingVariableCombobox.Size = new System.Drawing.Size(362, 20);
            this.TrackingVariableCombobox.TabIndex = 52;
            this.TrackingVariableCombobox.Tag = "The Dynamics entity to retreive data from";
            this.TrackingVariableCombobox.EditValueChanged += new System.EventHandler(this.TrackingVariableCombobox_EditValueChanged);
            // 
            // TrackingTokenVariableLabel
            // 
            this.TrackingTokenVariableLabel.Enabled = false;
            this.TrackingTokenVariableLabel.Location = new System.Drawing.Point(238, 93);
            this.TrackingTokenVariableLabel.Name = "TrackingTokenVariableLabel";
            this.TrackingTokenVariableLabel.Size = new System.Drawing.Size(117, 13);
            this.TrackingTokenVariableLabel.TabIndex = 53;
            this.TrackingTokenVariableLabel.Text = "Tracking Token Variable:";
            // 
            // DynamicsSourceForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(735, 580);
            this.Controls.Add(this.TrackingTokenVariableLabel);
            this.Controls.Add(this.TrackingVariableCombobox);
            this.Controls.Add(this.GetChangesCheckbox);
            this.Controls.Add(this.RefreshMetadataButton);
            this.Controls.Add(this.ColumnsPanel);
            this.Controls.Add(this.GroupControl1);
            this.Controls.Add(this.FilterPanel);
            this.Controls.Add(this.groupControl3);
            this.Controls.Add(this.BatchSizeTextbox);
            this.Controls.Add(this.LabelControl6);
            this.Controls.Add(this.btnCancelButton);
            this.Controls.Add(this.SaveButton);
            this.Controls.Add(this.LabelControl2);
            this.Controls.Add(this.ConnectionComboBox);
            this.Controls.Add(this.ObjectComboBox);
            this.Controls.Add(this.LabelControl1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "DynamicsSourceForm";
            this.Text = "TF - Dynamics CRM Source";
            this.Load += new System.EventHandler(this.DynamicsSourceForm_Load);
            this.Controls.SetChildIndex(this.LabelControl1, 0);
            this.Controls.SetChildIndex(this.ObjectComboBox, 0);
            this.Controls.SetChildIndex(this.ConnectionComboBox, 0);
            this.Controls.SetChildIndex(this.LabelControl2, 0);
            this.Controls.SetChildIndex(this.SaveButton, 0);
            this.Controls.SetChildIndex(this.btnCancelButton, 0);
            this.Controls.SetChildIndex(this.LabelControl6, 0);
            this.Controls.SetChildIndex(this.BatchSizeTextbox, 0);
            this.Controls.SetChildIndex(this.groupControl3, 0);
            this.Controls.SetChildIndex(this.FilterPanel, 0);
            this.Controls.SetChildIndex(this.GroupControl1, 0);
            this.Controls.SetChildIndex(this.ColumnsPanel, 0);
            this.Controls.SetChildIndex(this.RefreshMetadataButton, 0);
            this.Controls.SetChildIndex(this.PanelControl1, 0);
            this.Controls.SetChildIndex(this.GetChangesCheckbox, 0);
            this.Controls.SetChildIndex(this.TrackingVariableCombobox, 0);
            this.Controls.SetChildIndex(this.TrackingTokenVariableLabel, 0);
            ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).EndInit();
            this.PanelControl1.ResumeLayout(false);
            this.PanelControl1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IconPictureBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ConnectionComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ObjectComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl1)).EndInit();
            this.GroupControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.FilterModeLink.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DataGridView1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BatchSizeTextbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl3)).EndInit();
            this.groupControl3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.StepsListbox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.FilterPanel)).EndInit();
            this.FilterPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ColumnsPanel)).EndInit();
            this.ColumnsPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.GridControl1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.GridView1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemCheckEdit1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemLookUpEdit1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemPopupContainerEdit1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemButtonEdit1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.GetChangesCheckbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.TrackingVariableCombobox.Properties)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
