/*
 * Base dialog for the editors of SSIS tasks and data flow components, built on DevExpress
 * controls, with a white header panel at the top and a footer help panel at the bottom. The
 * constructor applies the global skin, builds the controls and hooks Load, and Load runs InitUi.
 * InitUi routes mouse-enter and focus events so each control's Tag text appears in the footer,
 * sets the edition text from licensing, and appends a version to the title. Derived editors call
 * the protected helpers to fill combo boxes and lookup edits from enums, connection managers,
 * variables and virtual input columns, and to read and write component metadata. A static loading
 * window is shared by every form.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.OleDb;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.DXErrorProvider;
using DevExpress.XtraEditors.Repository;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Tasks.UI.TFClasses;
using GarbeNix.TaskFactory.Tasks.UI.TFControls;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

namespace GarbeNix.TaskFactory.Tasks.UI
{
    public class BaseForm : XtraForm
    {
        #region ColumnMappingListViewColumns enum
        /// <summary>
        /// Index positions of the key, input and destination columns in a column mapping list view,
        /// for derived forms to use instead of bare numbers.
        /// </summary>
        protected enum ColumnMappingsListViewColumnsEnum
        {
            KeyColumn = 0,
            InputColumn = 1,
            DestinationColumn = 2
        } ;
        #endregion

        #region Html Help
        /// <summary>
        /// Relative help page id; while it stays empty, CheckLicenseAndSetFooter does not touch the
        /// footer help link.
        /// </summary>
        private string mHelpLinkURL = "";

        /// <summary>
        /// Derived forms override this to give a help id, which is appended to the base redirect
        /// address together with "&amp;ver=" and the file version.
        /// </summary>
        protected virtual string HelpLinkURL
        {
            get { return mHelpLinkURL; }
            set { mHelpLinkURL = value; }
        }
        #endregion

        #region _mIsFreeTask, _mIsProTask
        /// <summary>
        /// Edition flags read only by CheckLicenseAndSetFooter during Load, so a derived form must
        /// give them their values before the form loads.
        /// </summary>
        private bool _mIsFreeTask;
        private bool _mIsProTask;

        protected virtual bool IsFreeTask
        {
            get { return _mIsFreeTask; }
            set { _mIsFreeTask = value; }
        }

        protected virtual bool IsProTask
        {
            get { return _mIsProTask; }
            set { _mIsProTask = value; }
        }
        #endregion

        #region Constants

        /// <summary>
        /// Placeholder entries. LoadConnectionManagers puts SelectConnectionManager at index 0, so
        /// index 0 means no manager is chosen; the Create entries are meant to be passed in as
        /// newConnectionText.
        /// </summary>
        protected const string SelectConnectionManager = "<Select Connection Manager>";

        protected const string CreateNewConnectionManager = "<Create New Connection Manager...>";
        protected const string CreateLocalFileConnectionManager = "<Create New FILE Connection...>";
        protected const string CreateLocalFlatfileConnectionManager = "<Create New FLATFILE Connection...>";

        /// <summary>
        /// Both variable loaders put SelectNewVariable at index 0 and CreateNewVariable at index 1,
        /// so real variables start at index 2.
        /// </summary>
        protected const string CreateNewVariable = "<Create New Variable...>";
        protected const string SelectNewVariable = "<Select Variable>";

        #endregion

        #region Components

        /// <summary>
        /// Public so that derived forms can set the task name, the description and the icon in the
        /// header.
        /// </summary>
        public PanelControl PanelControl1;
        public PictureBox IconPictureBox;
        public LabelControl TaskDescriptionLabel;
        public LabelControl TaskNameLabel;
        public LabelControl SpaceLabel;
        private FooterControl HelpPanel;
        private IContainer components;
        #endregion 

        #region Members
        /// <summary>
        /// Prefix for help links; CheckLicenseAndSetFooter appends the help id, "&amp;ver=" and the
        /// file version.
        /// </summary>
        private const string BaseRedirectorUrlHelp = "http://www.vendor.example/pages/?src=taskfactory-help&id=";
        private const string BaseRedirectorUrlVideohelp = "http://www.vendor.example/pages/?src=taskfactory-videohelp&id=";

        #endregion

        /// <summary>
        /// InitSkin runs before InitializeComponent, so the default skin is already set when the
        /// controls are created; the real setup waits for Load.
        /// </summary>
        public BaseForm()
        {
            this.Load += BaseForm_Load;
            InitSkin();
            this.InitializeComponent();
        }

        /// <summary>
        /// Gets the Package from the components of the manager's site container by matching the
        /// type name, then returns its OfflineMode. Returns false for a null manager, a manager
        /// with no site, or a container that holds no Package.
        /// </summary>
        protected bool IsPackageInOfflineMode(Microsoft.SqlServer.Dts.Runtime.ConnectionManager manager)
        {
            if (manager?.Site == null)
            {
                return false;
            }

            foreach (System.ComponentModel.IComponent tempComponent in manager.Site.Container.Components)
            {
                if (tempComponent.GetType().Name == "Package")
                {
                    return ((Package)tempComponent).OfflineMode; //get the package tied to the task and check its offline mode
                }
            }
            return false;
        }

        /// <summary>
        /// Any exception from InitUi is shown in a message box instead of escaping the Load event.
        /// </summary>
        private void BaseForm_Load(object sender, EventArgs e)
        {
            try
            {
                this.InitUi();
            }
            catch (Exception ex)
            {
                MessageHandler.ShowErrorMessage(ex.Message);
            }
        }

        /// <summary>
        /// Handlers are hooked before the footer is set up. The version is the ProductVersion of
        /// the derived form's assembly file, else its FileVersion, else the assembly version. If
        /// Location were null the version stays null, String.Format renders it as empty, and the
        /// title ends in " - ".
        /// </summary>
        public void InitUi()
        {
            AddMouseEnterEvent(this);
            CheckLicenseAndSetFooter();

            Assembly executingAssem = this.GetType().Assembly;
            string version = null;

            if (executingAssem.Location != null)
                version = FileVersionInfo.GetVersionInfo(executingAssem.Location).ProductVersion ?? FileVersionInfo.GetVersionInfo(executingAssem.Location).FileVersion ?? this.GetType().Assembly.GetName().Version.ToString();

            this.Text = this.Text + String.Format(" - {0}", version);

            //set the task icon
            this.IconPictureBox.Bounds = new Rectangle(
                this.PanelControl1.Width - 60,
                5, 50, 50);
        }

        #region Helper Functions

        /// <summary>
        /// Outcomes: trial or unregistered with a free task gives Community; trial otherwise gives
        /// the Professional or Standard trial text and shows the explain link; licensed with a pro
        /// task gives Professional, or the Professional trial text when the edition name contains
        /// "Standard"; licensed otherwise gives Standard, even when IsFreeTask is set.
        /// </summary>
        private void CheckLicenseAndSetFooter()
        {
            // Hidden first, so only the trial, non-free branch shows the explain link.
            HelpPanel.ShowExplainLink(false);

            //check license
            if (Licensing.IsTrialOrNotRegistered())
            {
                if (this.IsFreeTask)
                {
                    HelpPanel.EditionLink.Text = "Community Edition Task";
                }
                else
                {
                    HelpPanel.EditionLink.Text = this.IsProTask ? "Professional Edition Task (Trial Mode – BIDS Only)" : "Standard Edition Task (Trial Mode – BIDS Only)";
                    HelpPanel.ShowExplainLink(true);
                }
            }
            else
            {
                if (this.IsProTask)
                {
                    HelpPanel.EditionLink.Text = "Professional Edition Task";

                    if (Licensing.GetEditionName().Contains("Standard"))
                    {
                        HelpPanel.EditionLink.Text = "Professional Edition Task (Trial Mode – BIDS Only)";
                    }
                }
                else
                {
                    HelpPanel.EditionLink.Text = "Standard Edition Task";
                }

                //since we are already licensed, we don't need to show the upgrage link at the bottom
                HelpPanel.EditionLinkUrl = "";
                // A licensed user sees neither the edition link nor the upgrade link.
                HelpPanel.UpgradeLink.Visible = false;
            }

            if (HelpLinkURL.Length > 0)
            {
                // This version comes from the assembly that holds BaseForm, while the title uses
                // the derived form's assembly, so the two can differ.
                HelpPanel.HelpLinkURL = (BaseRedirectorUrlHelp + HelpLinkURL + "&ver=" + FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion);
            }
        }

        /// <summary>
        /// OLE DB overload. The restriction array limits the fourth schema column (the table type)
        /// to "TABLE", then Select filters again and sorts by schema and then by name. If no table
        /// is found it shows a message and returns null rather than an empty array, so callers must
        /// check for null.
        /// </summary>
        protected DataRow[] GetTablesFromDatabase(OleDbConnection SqlConnection)
        {
            DataRow[] foundTables = SqlConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new object[] { null, null, null, "TABLE" }).Select("table_type='TABLE'", "table_schema, table_name");

            if (foundTables.Length == 0)
            {
                MessageHandler.ShowMessage("Could not find any tables in " + SqlConnection.Database);
                return null;
            }

            return foundTables;
        }

        /// <summary>
        /// DbConnection overload. It keeps rows whose table_type is "BASE TABLE", sorted by schema
        /// and then by name, and likewise returns null after a message when none are found.
        /// </summary>
        protected DataRow[] GetTablesFromDatabase(System.Data.Common.DbConnection sqlConnection)
        {
            DataRow[] foundTables = sqlConnection.GetSchema("Tables").Select("table_type='BASE TABLE'", "table_schema, table_name");

            if (foundTables.Length == 0)
            {
                MessageHandler.ShowMessage("Could not find any tables in " + sqlConnection.Database);
                return null;
            }

            return foundTables;
        }

        /// <summary>
        /// Variant for repository items used inside grids. The display text is the Description
        /// attribute, else the member name with underscores turned into spaces when
        /// removeUnderscores is set, and textToReplace is then removed from it. Example: member
        /// Date_Time with textToReplace " Time" becomes "Date Time" and then "Date". Item values
        /// are the boxed enum values.
        /// </summary>
        protected void LoadComboBoxWithEnum(RepositoryItemLookUpEdit comboBox, Type enumType, string dropDownCaption,
                                            string textToReplace = "", bool removeUnderscores = true,
                                            string[] valuesToExclude = null)
        {
            // A set DataSource means the list is already built, so a second call changes nothing,
            // even if it passes other arguments.
            if (comboBox.DataSource != null) return; //been loaded already, this is always the same so just return

            List<global::ListItem> itemList = new List<global::ListItem>();
            foreach (object enumValue in Enum.GetValues(enumType))
            {
                // Reads the DescriptionAttribute from the enum field that has the same name as the
                // value.
                DescriptionAttribute[] attributes = (DescriptionAttribute[])enumValue.GetType().
                       GetField(enumValue.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);

                string textToShow;

                if (attributes.Length > 0)
                {
                    textToShow = attributes[0].Description;
                }
                else
                {
                    textToShow = removeUnderscores ? Enum.GetName(enumType, enumValue).Replace("_", " ") : Enum.GetName(enumType, enumValue);
                }

                if (textToReplace.Length > 0)
                {
                    textToShow = textToShow.Replace(textToReplace, "");
                }

                // Exclusion compares member names as strings, for example "None", not the enum
                // values.
                if ((valuesToExclude == null) || !valuesToExclude.Contains(enumValue.ToString()))
                    itemList.Add(new global::ListItem() { Value = enumValue, Text = textToShow });
            }

            // Indexes 0 and 1 point to these two new columns only if the collection was empty. The
            // Value column is hidden, so the list shows only the Text column under the caption.
            comboBox.Columns.Add(new LookUpColumnInfo("Value"));
            comboBox.Columns[0].Visible = false;
            comboBox.Columns.Add(new LookUpColumnInfo("Text"));
            comboBox.Columns[1].Caption = dropDownCaption;

            comboBox.DisplayMember = "Text";
            comboBox.ValueMember = "Value";
            comboBox.DataSource = itemList;
        }

        /// <summary>
        /// Same as the four-argument overload with nothing excluded.
        /// </summary>
        protected void LoadLookupEditWithEnum(LookUpEdit lookupEdit, Type enumType, string dropDownCaption)
        {
            this.LoadLookupEditWithEnum(lookupEdit, enumType, dropDownCaption, null);
        }

        /// <summary>
        /// Unlike the repository variant, exclusions are the keys of a Hashtable, matched as boxed
        /// enum values of the same type, underscores are always turned into spaces, and no text is
        /// removed.
        /// </summary>
        protected void LoadLookupEditWithEnum(LookUpEdit lookupEdit, Type enumType, string dropDownCaption, Hashtable excludeItems)
        {
            if (lookupEdit.Properties.DataSource != null) return; //been loaded already, this is always the same so just return

            var itemList = new List<global::ListItem>();
            foreach (object enumItem in Enum.GetValues(enumType))
            {
                if ((excludeItems == null) || (!(excludeItems.ContainsKey(enumItem))))
                {
                    DescriptionAttribute[] attributes = (DescriptionAttribute[])enumItem.GetType().
                       GetField(enumItem.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);

                    string textToShow = (attributes.Length > 0) ? attributes[0].Description : Enum.GetName(enumType, enumItem).Replace("_", " ");

                    itemList.Add(new global::ListItem() { Value = enumItem, Text = textToShow });
                }
            }

            lookupEdit.Properties.Columns.Add(new LookUpColumnInfo("Value"));
            lookupEdit.Properties.Columns[0].Visible = false;
            lookupEdit.Properties.Columns.Add(new LookUpColumnInfo("Text"));
            lookupEdit.Properties.Columns[1].Caption = dropDownCaption;

            lookupEdit.Properties.DisplayMember = "Text";
            lookupEdit.Properties.ValueMember = "Value";
            lookupEdit.Properties.DataSource = itemList;
        }

        /// <summary>
        /// In replace mode it clears the list, adds the Select placeholder and, if given, the
        /// new-connection entry. Managers match when CreationName contains the type string as a
        /// substring. Example: Select, New, A, B where B has the wanted ID gives selectedIndex 3;
        /// with no match it stays 0, the placeholder.
        /// </summary>
        protected void LoadConnectionManagers(string connectionManagerType, ComboBoxEdit LocalConnectionManagerComboBox,
                                              Connections connections, string selectedConnectionManagerID,
                                              string newConnectionText = "", bool bAppendList = false)
        {

            if (!bAppendList)
            {
                LocalConnectionManagerComboBox.Properties.Items.Clear();

                LocalConnectionManagerComboBox.Properties.Items.Add(SelectConnectionManager);

                if (newConnectionText.Length > 0)
                    LocalConnectionManagerComboBox.Properties.Items.Add(newConnectionText);
            }

            int i = 0;
            int selectedIndex = 0;

            foreach (Microsoft.SqlServer.Dts.Runtime.ConnectionManager connection in connections)
            {
                if ((connection.CreationName != null) && (connection.CreationName.Contains(connectionManagerType)))
                {
                    // Items.Add returns the index of the new item; if several managers have the
                    // wanted ID, the last one is kept.
                    i = LocalConnectionManagerComboBox.Properties.Items.Add(connection.Name);
                    if (connection.ID == selectedConnectionManagerID)
                    {
                        selectedIndex = i;
                    }
                }
            }

            if (!bAppendList)
            {
                LocalConnectionManagerComboBox.SelectedIndex = selectedIndex;
            }
            else
            {
                // In append mode the selection changes only when nothing real is selected (index 0
                // or -1) and a match was found in this pass.
                if ((LocalConnectionManagerComboBox.SelectedIndex <= 0) && (selectedIndex > 0))
                {
                    LocalConnectionManagerComboBox.SelectedIndex = selectedIndex;
                }
            }
        }

        /// <summary>
        /// Loads the expressions editor by reflection from a strong-named assembly, calls its
        /// non-public Initialize with the task host, the host's variables and its variable
        /// dispenser, then shows it modally with this form as owner. Any failure, such as a missing
        /// assembly or a method that isn't found, ends as a message box with the given caption.
        /// </summary>
        protected void ShowExpressionsWindow(TaskHost taskHost)
        {
            try
            {
                AssemblyName expressionsAssemblyName = new AssemblyName("Microsoft.DataTransformationServices.Controls, Version=10.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91");
                Assembly expressionsAssembly = Assembly.Load(expressionsAssemblyName);

                object expressionsEditor = expressionsAssembly.CreateInstance("Microsoft.DataTransformationServices.Controls.PropertyExpressionsEditor");

                Type expressionsEditorType = expressionsEditor.GetType();

                MethodInfo initMethodInfo = expressionsEditorType.GetMethod("Initialize", BindingFlags.NonPublic | BindingFlags.Instance);
                initMethodInfo.Invoke(expressionsEditor, new object[] { taskHost, taskHost.Variables, taskHost.VariableDispenser });

                MethodInfo showDialogMethodInfo = expressionsEditorType.GetMethod("ShowDialog", new[] { typeof(IWin32Window) });
                showDialogMethodInfo.Invoke(expressionsEditor, new[] { this });
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Error opening expressions window");
            }
        }

        /// <summary>
        /// Type-code lists for the List&lt;TypeCode&gt; overload of LoadVariablesIntoComboBox:
        /// strings only, or 32- and 64-bit integers.
        /// </summary>
        protected List<TypeCode> GetStringTypeCodes()
        {
            return new List<TypeCode> { TypeCode.String };
        }

        protected List<TypeCode> GetIntTypeCodes()
        {
            return new List<TypeCode> { TypeCode.Int32, TypeCode.Int64 };
        }

        /// <summary>
        /// Returns the first item equal to valueToFind, or default(T) (null for strings) when there
        /// is none. Items are cast to T, so the combo box must hold items of type T.
        /// </summary>
        protected T FindValueInComboBox<T>(ComboBoxEdit comboBox, T valueToFind)
        {
            return comboBox.Properties.Items.Cast<T>().Where(a => Convert.ChangeType(a, typeof(T)).Equals(valueToFind))
                           .FirstOrDefault();
        }

        /// <summary>
        /// Adds non-system variables whose type is in typeCodes, using the plain Name and not the
        /// qualified name. A default value is selected only if an item matches it exactly;
        /// otherwise the selection is left as the cleared list leaves it. With no default, the
        /// placeholder at index 0 is selected.
        /// </summary>
        protected void LoadVariablesIntoComboBox(Variables variables, ComboBoxEdit targetComboBox,
                                                 List<TypeCode> typeCodes, string defaultValue = "")
        {
            targetComboBox.Properties.Items.Clear();

            targetComboBox.Properties.Items.Add(SelectNewVariable);
            targetComboBox.Properties.Items.Add(CreateNewVariable);

            foreach (Variable variable in variables)
            {
                if (typeCodes.Contains(variable.DataType) && !variable.SystemVariable)
                {
                    targetComboBox.Properties.Items.Add(variable.Name);
                }
            }

            if (!String.IsNullOrEmpty(defaultValue))
            {
                // Exact, case-sensitive comparison; this can also match a placeholder text.
                string selectedVariableName =
                    targetComboBox.Properties.Items.Cast<string>().Where(a => a == defaultValue).FirstOrDefault();
                if (selectedVariableName != null)
                    targetComboBox.SelectedItem = selectedVariableName;
            }
            else
            {
                targetComboBox.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Same as the next overload with system variables left out.
        /// </summary>
        protected static void LoadVariablesIntoComboBox(ComboBoxEdit comboBox, string defaultValue, Variables variables, TypeCode type)
        {
            LoadVariablesIntoComboBox(comboBox, defaultValue, variables, type, false);
        }

        /// <summary>
        /// Adds QualifiedName entries, and TypeCode.Empty accepts every type. System variables come
        /// after all user variables, and only when loadSysVars is set. The default value is given
        /// to SelectedItem as is, so it must be a qualified name to match an item.
        /// </summary>
        protected static void LoadVariablesIntoComboBox(ComboBoxEdit comboBox, string defaultValue, Variables variables, TypeCode type, bool loadSysVars)
        {
            comboBox.Properties.Items.Clear();

            comboBox.Properties.Items.Add(SelectNewVariable);
            comboBox.Properties.Items.Add(CreateNewVariable);

            foreach (Variable variable in variables)
            {
                if (!variable.SystemVariable)
                    if ((type == TypeCode.Empty) || (variable.DataType == type))
                    {
                        comboBox.Properties.Items.Add(variable.QualifiedName);
                    }
            }

            if (loadSysVars)
            {
                foreach (Variable variable in variables)
                {
                    if (variable.SystemVariable)
                        if ((type == TypeCode.Empty) || (variable.DataType == type))
                        {
                            comboBox.Properties.Items.Add(variable.QualifiedName);
                        }
                }
            }

            if (defaultValue.Length > 0)
            {
                comboBox.SelectedItem = defaultValue;
            }
            else
            {
                comboBox.SelectedIndex = 0;
            }
        }
        #endregion

        #region METHOD - Form Loading - Show - Hide
        /// <summary>
        /// A single loading form for the whole AppDomain, created on first access through
        /// LoadingWindow and then reused by every form.
        /// </summary>
        private static Form mLoadingWindow;

        public static Form LoadingWindow
        {
            get
            {
                if (mLoadingWindow == null)
                    mLoadingWindow = new LoadingForm();

                return mLoadingWindow;
            }
        }

        /// <summary>
        /// Shows the loading form
        /// </summary>
        /// <param name="sAssemblyToVerify">Name of an Assembly, if this Assembly exist in the current domain, the form will not display</param>
        /// <param name="labelText">Text to display beneath the "Loading" label</param>
        public static void ShowLoading(string sAssemblyToVerify, string labelText = "")
        {
            // Does nothing if any loaded assembly's full name contains sAssemblyToVerify, ignoring
            // case. DoEvents after setting the label and after Show lets the window paint while
            // the caller keeps the UI thread busy. All exceptions are swallowed, so a failure only
            // means no loading window.
            try
            {
                bool assemblyFound = false;
                if (!string.IsNullOrEmpty(sAssemblyToVerify))
                {
                    Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();
                    foreach (Assembly assem in assemblies)
                    {
                        if (assem.FullName.IndexOf(sAssemblyToVerify, StringComparison.InvariantCultureIgnoreCase) >= 0)
                        {
                            assemblyFound = true;
                            break;
                        }
                    }
                }
                if (assemblyFound) return;

                if (labelText.Length > 0)
                {
                    ((LoadingForm)LoadingWindow).SetLabelText(labelText);
                    System.Windows.Forms.Application.DoEvents();
                }

                LoadingWindow.Show();
                System.Windows.Forms.Application.DoEvents();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Hides the loading window
        /// </summary>
        public static void HideLoading()
        {
            // Resets the label to its default text so that a later ShowLoading call without text
            // does not show stale text. It creates the window if none exists yet, and swallows
            // exceptions.
            try
            {
                ((LoadingForm)LoadingWindow).SetLabelText("Loading Task Factory...");
                LoadingWindow.Hide();
                System.Windows.Forms.Application.DoEvents();
            }
            catch (Exception)
            {
            }

        }

        #endregion

        #region General Helper Functions

        /// <summary>
        /// Looks up the runtime connection by name and returns its manager ID. Returns an empty
        /// string when the ID is unset or the lookup throws, for example when no connection has
        /// that name.
        /// </summary>
        protected string GetConnectionManagerID(IDTSComponentMetaData100 metaData, string connectionType)
        {
            try
            {
                if (!String.IsNullOrEmpty(metaData.RuntimeConnectionCollection[connectionType].ConnectionManagerID))
                {
                    return metaData.RuntimeConnectionCollection[connectionType].ConnectionManagerID;
                }
                else
                {
                    return string.Empty;
                }
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Expects the TextEdit's first child control to be its inner TextBoxMaskBox; the cast
        /// throws if it isn't. The custom source is replaced only when one is given.
        /// </summary>
        protected void SetAutoCompleteMode(TextEdit txtEdit, AutoCompleteSource iAutoCompleteSource, AutoCompleteMode iAutoCompleteMode, AutoCompleteStringCollection source)
        {
            TextBoxMaskBox textBox = (TextBoxMaskBox)txtEdit.Controls[0];
            textBox.AutoCompleteMode = iAutoCompleteMode;
            textBox.AutoCompleteSource = iAutoCompleteSource;
            if (source != null)
                textBox.AutoCompleteCustomSource = source;
        }

        /// <summary>
        /// A null manager leaves the metadata as it is. Otherwise both the extended interface
        /// object from DtsConvert and the manager ID are stored on the runtime connection picked by
        /// name or index.
        /// </summary>
        public static void SaveConnectionManager(ConnectionManager manager, object nameOfRuntimeConnection, IDTSComponentMetaData100 metaData)
        {
            if (manager == null)
                return;

            metaData.RuntimeConnectionCollection[nameOfRuntimeConnection].ConnectionManager = Microsoft.SqlServer.Dts.Runtime.DtsConvert.GetExtendedInterface(manager);
            metaData.RuntimeConnectionCollection[nameOfRuntimeConnection].ConnectionManagerID = manager.ID;
        }

        /// <summary>
        /// First manager with exactly this name, or null if there is none.
        /// </summary>
        protected ConnectionManager GetConnectionManagerByName(string connectionManagerName, Connections connections)
        {
            ConnectionManager connectionManager =
                connections.Cast<ConnectionManager>().Where(
                    manager => manager.Name == connectionManagerName).FirstOrDefault();
            return connectionManager;
        }

        /// <summary>
        /// First custom property with exactly this name, or null if there is none.
        /// </summary>
        protected static IDTSCustomProperty100 GetCustomPropertyInCollection(IDTSCustomPropertyCollection100 customPropertyCollection, string customPropertyName)
        {
            return customPropertyCollection.Cast<IDTSCustomProperty100>().Where(prop => prop.Name == customPropertyName).FirstOrDefault();
        }

        /// <summary>
        /// Returns the default when the property is missing; otherwise Convert.ChangeType converts
        /// its value, so a stored 5 read as string gives "5", and a value that can't be converted
        /// throws.
        /// </summary>
        protected static T GetCustomPropertyValueInCollection<T>(IDTSCustomPropertyCollection100 customPropertyCollection, string customPropertyName, T defaultValueIfNotFound)
        {
            IDTSCustomProperty100 property = GetCustomPropertyInCollection(customPropertyCollection, customPropertyName);
            return (property == null) ? defaultValueIfNotFound : (T)Convert.ChangeType(property.Value, typeof(T));
        }
        #endregion

        #region Control Events
        #region Init Controls, etc
        /// <summary>
        /// Adds a 'MouseEnter' and 'GotFocus' event to all child controls (Used for showing the description in the footer panel)
        /// </summary>
        /// <param name="control">> Form the control is form</param>
        internal void AddMouseEnterEvent(Control control)
        {
            // Iterate through all elements in the form's control array and call AddMouseEnterEvent if any controls have children.  
            // This will allow us to add the event to nested controls
            foreach (Control c in control.Controls)
            {
                // GotFocus uses the same handler, so moving with the keyboard also updates the
                // footer text.
                c.MouseEnter += new EventHandler(Control_MouseEnter);
                c.GotFocus += new EventHandler(Control_MouseEnter);
                
                // Recursion reaches nested controls, the header and footer included. It runs once
                // per Load, so controls added later are not hooked.
                if (c.HasChildren)
                    this.AddMouseEnterEvent(c);
            }
        }

        /// <summary>
        ///  Called whenever the mouse cursor enters the control. (Used for showing the description in the footer panel)
        /// </summary>
        /// <param name="sender">Control that fired the event</param>
        /// <param name="e">(Not Used) Event Arguments</param>
        internal void Control_MouseEnter(object sender, EventArgs e)
        {
            try
            {
                // Any Tag object counts through its ToString; a null or empty Tag leaves the
                // footer as it is, and exceptions are swallowed.
                if (((Control)sender).Tag == null || ((Control)sender).Tag.ToString().Length == 0) return;

                this.ShowHelpLabel(((Control)sender).Tag.ToString());
            }
            catch
            {

            }

        }

        /// <summary>
        /// Sets the text of the HelpPanel (the quick description panel at the bottom of the form)
        /// </summary>
        /// <param name="message">Text to set the Helppanel to</param>
        internal void ShowHelpLabel(string message)
        {
            // The footer control shows the text given through its Text property.
            this.HelpPanel.Text = message;
        }

        #endregion

        #region VirtualColumns

        /// <summary>
        /// Lists names that occur more than once among the first input's virtual columns, each name
        /// once, in the order of its second occurrence. Example: A, B, A, A gives [A].
        /// </summary>
        protected List<string> GetDuplicateColumnNames(IDTSComponentMetaData100 metaData)
        {
            List<string> allColumnNames = new List<string>();
            List<string> duplicateColumnNames = new List<string>();

            foreach (IDTSVirtualInputColumn100 virtualInputColumn in metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection)
            {
                if (allColumnNames.Contains(virtualInputColumn.Name))
                {
                    if (duplicateColumnNames.Contains(virtualInputColumn.Name) == false)
                        duplicateColumnNames.Add(virtualInputColumn.Name);
                }

                allColumnNames.Add(virtualInputColumn.Name);
            }

            return duplicateColumnNames;
        }

        /// <summary>
        /// Each item's Value is the column's LineageID as a string. A duplicated name shows as
        /// "upstream component.name" so that equal names can be told apart. A null dataTypes
        /// accepts every column.
        /// </summary>
        protected void LoadVirtualColumnsIntoLookupEdit(IDTSComponentMetaData100 metaData, LookUpEdit lookupEdit,
                                                        List<DataType> dataTypes, bool includeIgnoreOption = false)
        {
            if (lookupEdit.Properties.DataSource != null) return; //been loaded already, this is always the same so just return

            // Clearing first keeps Columns[0] and Columns[1] on the two columns added below.
            lookupEdit.Properties.Columns.Clear();

            var columnListItems = new List<global::ListItem>();
            List<string> duplicateColumnNames = GetDuplicateColumnNames(metaData);
            foreach (IDTSVirtualInputColumn100 virtualInputColumn in metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection)
            {
                if ((dataTypes == null) || dataTypes.Contains(virtualInputColumn.DataType))
                {
                    string lineageValue = virtualInputColumn.Name;

                    if (duplicateColumnNames.Contains(virtualInputColumn.Name))
                        lineageValue = String.Format("{0}.{1}", virtualInputColumn.UpstreamComponentName, virtualInputColumn.Name);

                    columnListItems.Add(new global::ListItem { Value = virtualInputColumn.LineageID.ToString(), Text = lineageValue });
                }
            }

            // The "<ignore>" item comes last and has an empty value, so the user can map no
            // column.
            if (includeIgnoreOption) columnListItems.Add(new global::ListItem { Value = "", Text = "<ignore>" });

            lookupEdit.Properties.Columns.Add(new LookUpColumnInfo("Value"));
            lookupEdit.Properties.Columns[0].Visible = false;
            lookupEdit.Properties.Columns.Add(new LookUpColumnInfo("Text"));
            lookupEdit.Properties.Columns[1].Caption = "Select Column";

            lookupEdit.Properties.DisplayMember = "Text";
            lookupEdit.Properties.ValueMember = "Value";
            lookupEdit.Properties.DataSource = columnListItems;
        }

        /// <summary>
        /// Same as the other overload with every data type allowed.
        /// </summary>
        protected void LoadVirtualColumnsIntoLookupEdit(IDTSComponentMetaData100 metaData, LookUpEdit lookupEdit,
                                                        bool includeIgnoreOption = false)
        {
            LoadVirtualColumnsIntoLookupEdit(metaData, lookupEdit, null, includeIgnoreOption);
        }
        #endregion
        #endregion

        #region Control Events

        /// <summary>
        /// Sets the default skin for every DevExpress control in the process, turns on skinned form
        /// borders and forces a look-and-feel change notification. Exceptions are swallowed so that
        /// a skin failure does not stop form construction.
        /// </summary>
        static void InitSkin()
        {
            try
            {
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black";
                DevExpress.Skins.SkinManager.EnableFormSkins();

                DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged();
            }
            catch
            {
            }
        }
        #endregion

        #region Designer

        /// <summary>
        /// Disposes the designer container's components before the base form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The 59 px header is docked to the top, holding the name and description labels and the
        /// icon anchored top right; the footer control is docked to the bottom. The label texts and
        /// footer link addresses are defaults, and derived forms or CheckLicenseAndSetFooter
        /// replace them.
        /// </summary>
        private void InitializeComponent()
        {
            this.PanelControl1 = new DevExpress.XtraEditors.PanelControl();
            this.IconPictureBox = new System.Windows.Forms.PictureBox();
            this.TaskDescriptionLabel = new DevExpress.XtraEditors.LabelControl();
            this.TaskNameLabel = new DevExpress.XtraEditors.LabelControl();
            this.SpaceLabel = new DevExpress.XtraEditors.LabelControl();
            this.HelpPanel = new GarbeNix.TaskFactory.Tasks.UI.TFControls.FooterControl();
            this.PanelControl1.SuspendLayout();
            this.SuspendLayout();
            // 
            // PanelControl1
            // 
            this.PanelControl1.Appearance.BackColor = System.Drawing.Color.White;
            this.PanelControl1.Appearance.Options.UseBackColor = true;
            this.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.PanelControl1.Controls.Add(this.IconPictureBox);
            this.PanelControl1.Controls.Add(this.TaskDescriptionLabel);
            this.PanelControl1.Controls.Add(this.TaskNameLabel);
            this.PanelControl1.Controls.Add(this.SpaceLabel);
            this.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelControl1.Location = new System.Drawing.Point(0, 0);
            this.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
            this.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = false;
            this.PanelControl1.Name = "PanelControl1";
            this.PanelControl1.Size = new System.Drawing.Size(587, 59);
            this.PanelControl1.TabIndex = 1;
            // 
            // IconPictureBox
            // 
            this.IconPictureBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.IconPictureBox.BackColor = System.Drawing.Color.White;
            this.IconPictureBox.Location = new System.Drawing.Point(533, 5);
            this.IconPictureBox.Name = "IconPictureBox";
            this.IconPictureBox.Size = new System.Drawing.Size(50, 50);
            this.IconPictureBox.TabIndex = 21;
            this.IconPictureBox.TabStop = false;
            // 
            // TaskDescriptionLabel
            // 
            this.TaskDescriptionLabel.Location = new System.Drawing.Point(37, 31);
            this.TaskDescriptionLabel.Name = "TaskDescriptionLabel";
            this.TaskDescriptionLabel.Size = new System.Drawing.Size(209, 13);
            this.TaskDescriptionLabel.TabIndex = 16;
            this.TaskDescriptionLabel.Text = "Set the TaskDescription Property in MyBase";
            // 
            // TaskNameLabel
            // 
            this.TaskNameLabel.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.TaskNameLabel.Appearance.Options.UseFont = true;
            this.TaskNameLabel.Location = new System.Drawing.Point(16, 12);
            this.TaskNameLabel.Name = "TaskNameLabel";
            this.TaskNameLabel.Size = new System.Drawing.Size(216, 13);
            this.TaskNameLabel.TabIndex = 17;
            this.TaskNameLabel.Text = "Set the TaskName Property in MyBase";
            // 
            // SpaceLabel
            // 
            this.SpaceLabel.Location = new System.Drawing.Point(577, 31);
            this.SpaceLabel.Name = "SpaceLabel";
            this.SpaceLabel.Size = new System.Drawing.Size(6, 13);
            this.SpaceLabel.TabIndex = 18;
            this.SpaceLabel.Text = "  ";
            // 
            // HelpPanel
            // 
            this.HelpPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.HelpPanel.EditionLinkUrl = "http://www.vendor.example/pages/?id=taskfactory&ver=3.1.1.0";
            this.HelpPanel.HelpLinkURL = "";
            this.HelpPanel.Location = new System.Drawing.Point(0, 464);
            this.HelpPanel.Name = "HelpPanel";
            this.HelpPanel.Size = new System.Drawing.Size(587, 74);
            this.HelpPanel.TabIndex = 2;
            this.HelpPanel.UpgradeLinkUrl = "http://www.vendor.example/pages/?id=taskfactory-buy&ver=3.1.1.0";
            this.HelpPanel.VideoHelpLinkURL = "";
            // 
            // BaseForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(587, 538);
            this.Controls.Add(this.HelpPanel);
            this.Controls.Add(this.PanelControl1);
            this.MinimumSize = new System.Drawing.Size(400, 300);
            this.Name = "BaseForm";
            this.Text = "BaseForm";
            this.PanelControl1.ResumeLayout(false);
            this.PanelControl1.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
    }


}
