using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using DevExpress.Data.Filtering;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.Skins;
using Microsoft.SqlServer.Dts.Design;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using ConnectionManagerAdoNet = Microsoft.SqlServer.Dts.Runtime.Wrapper.ConnectionManagerAdoNet;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
using SourceUI = Microsoft.SqlServer.Dts.Pipeline;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components;
using GarbeNix.TaskFactory.Components.UI.TFControls;
using System.ComponentModel;
using FooterControl = ZENMEFEN.TaskFactory.FooterControl;
using LoadingForm = ZENMEFEN.TaskFactory.LoadingForm;

namespace GarbeNix.TaskFactory.Components.UI
{
  public class BaseForm : XtraForm
  {
    protected enum ColumnMappingsListViewColumnsEnum
    {
      KeyColumn,
      InputColumn,
      DestinationColumn
    } ;

    // Field to track if this is a 'free' task or not
    private bool _mIsFreeTask = false;

    // Field to track if this is a 'pro' task or not
    private bool _mIsProTask = false;

    // const values for connection managers
    protected const string SelectConnectionManager = "<Select Connection Manager>";
    protected const string CreateNewConnectionManager = "<Create New Connection Manager...>";
    protected const string CreateLocalFileConnectionManager = "<Create New FILE Connection...>";
    protected const string CreateLocalFlatfileConnectionManager = "<Create New FLATFILE Connection...>";

    // const values for variables
    protected const string CreateNewVariable = "<Create New Variable...>";
    protected const string SelectNewVariable = "<Select Variable>";

    // open browser to this address
    private string mHelpLinkURL = string.Empty;
    private const string BaseRedirectorUrlHelp = @"http://www.vendor.example/pages/?src=taskfactory-help&id=";
    private const string BaseRedirectorUrlVideohelp = @"http://www.vendor.example/pages/?src=taskfactory-videohelp&id=";

    // Loading window
    private static Form mLoadingWindow;

    // Designer fields
    private System.ComponentModel.IContainer components;
    public PanelControl PanelControl1;
    public PictureBox IconPictureBox;
    public LabelControl TaskDescriptionLabel;
    public LabelControl TaskNameLabel;
    public LabelControl SpaceLabel;
    private FooterControl HelpPanel;

    #region ' Constructors '

    /// <summary>
    /// Initializes a new instance of the <see cref="BaseForm"/> class.
    /// </summary>
    public BaseForm()
    {
      // The Load handler is attached before the skin and controls are set up. InitUi then runs
      // once the derived form's controls exist.
      Load += BaseForm_Load;
      // The skin is applied before InitializeComponent, so that the controls created there pick up
      // the default look and feel.
      InitSkin();
      InitializeComponent();
    }

    #endregion

    #region ' Properties '

    /// <summary>
    /// The URL opened in the browser when the "Documentation" url is clicked
    /// </summary>
    protected virtual string HelpLinkURL
    {
      get { return mHelpLinkURL; }
      set { mHelpLinkURL = value; }
    }

    /// <summary>
    /// Flag to track if this is a free task
    /// </summary>
    protected virtual bool IsFreeTask 
    {
      get { return _mIsFreeTask; }
      set { _mIsFreeTask = value; }
    }

    /// <summary>
    /// Flag to track if this is a pro task
    /// </summary>
    protected virtual bool IsProTask
    {
      get { return _mIsProTask; }
      set { _mIsProTask = value; }
    }
    #endregion
    #region BooleanFunctions(0)
    #endregion
    #region CheckForMissingParameterFilters(3)

    /// <summary>
    /// Returns false if no parameters are missing, otherwise true
    /// </summary>
    private bool CheckBinaryOperator(BinaryOperator operand)
    {
      // RightOperand is dereferenced without a null check, so a binary operator with no right
      // operand throws here instead of reporting missing.
      var value = operand.RightOperand.ToString();
      if (string.IsNullOrEmpty(value) || IsDefaultValueForFilter(value))
        return true;
      else
        return false;
    }

    /// <summary>
    /// Returns true if the string value is equal to one of the "default" values for a main filter parameter mapping
    /// </summary>
    /// <param name="value"></param>
    /// <returns></returns>
    private bool IsDefaultValueForFilter(string value)
    {
      // The values compared here are the ToString() forms of criteria operands, so the quoted
      // entries match string literals and the bare ? matches a parameter placeholder.
      return new[] {"'%'", "'?'", "?", "'%%'"}.Contains(value);
    }

    private bool CheckBetweenOperator(BetweenOperator operand)
    {
      var bopOperand = operand;
      var beginExpression = bopOperand.BeginExpression.ToString();
      var endExpression = bopOperand.EndExpression.ToString();

      if (string.IsNullOrEmpty(beginExpression) || string.IsNullOrEmpty(endExpression) ||
          IsDefaultValueForFilter(beginExpression) || IsDefaultValueForFilter(endExpression))
        return true;
      else
        return false;
    }

    private bool CheckUnaryOperator(UnaryOperator operand)
    {
      var uop = operand;

      OperandProperty wholeArgument;
      if (uop.Operand is UnaryOperator)
      {
        // Only one level of nested unary operator is unwrapped. If the inner operand is not an
        // OperandProperty, wholeArgument is null and the operand is checked as criteria below.
        wholeArgument = (uop.Operand as UnaryOperator).Operand as OperandProperty;
      }
      else if (uop.Operand is BinaryOperator)
      {
        // A unary operator wrapping a binary one, such as a negation, is judged by the binary
        // operator's right operand, in the same way as CheckBinaryOperator.
        var whole = uop.Operand as BinaryOperator;
        return (string.IsNullOrEmpty(whole.RightOperand.ToString()) ||
                IsDefaultValueForFilter(whole.RightOperand.ToString()));
      }
      else
        wholeArgument = uop.Operand as OperandProperty;

      if (wholeArgument == null)
        return CheckForMissingFilterCriteria(uop.Operand);
      if (string.IsNullOrEmpty(wholeArgument.PropertyName))
        return true;
      else
        return false;
    }

    private bool CheckGroupOperator(GroupOperator group)
    {
      bool returnValue = false;

      foreach (var currentOperand in group.Operands)
      {
        if (currentOperand is BinaryOperator)
        {
          if (CheckBinaryOperator(currentOperand as BinaryOperator))
          {
            returnValue = true;
            break;
          }
        }
        else if (currentOperand is BetweenOperator)
        {
          if (CheckBetweenOperator(currentOperand as BetweenOperator))
          {
            returnValue = true;
            break;
          }
        }
        else if (currentOperand is UnaryOperator)
        {
          if (CheckUnaryOperator(currentOperand as UnaryOperator))
          {
            returnValue = true;
            break;
          }
        }
        else if (currentOperand is GroupOperator)
        {
          // Unlike the other branches, a nested group does not break the loop, but it keeps an
          // earlier true result. A later sibling group that returns false does not overwrite a
          // true found by an earlier nested group.
          returnValue = returnValue || CheckGroupOperator(currentOperand as GroupOperator);
        }
      }

      return returnValue;
    }

    /// <summary>
    /// Returns true if the filter criteria has missing or default parameter values
    /// </summary>
    protected bool CheckForMissingFilterCriteria(CriteriaOperator operand)
    {
      // Operator types not listed here, such as function or in operators, are treated as having no
      // missing values.
      if (operand is BinaryOperator)
        return CheckBinaryOperator(operand as BinaryOperator);
      else if (operand is BetweenOperator)
        return CheckBetweenOperator(operand as BetweenOperator);
      else if (operand is UnaryOperator)
        return CheckUnaryOperator(operand as UnaryOperator);
      else if (operand is GroupOperator)
        return CheckGroupOperator(operand as GroupOperator);
      else
        return false;
    }

    #endregion

    /// <summary>
    /// Creates and returns a custom property inside the custom property collection
    /// If the property already exists in the collection it will be returned.
    /// </summary>
    protected static IDTSCustomProperty100 CreateCustomPropertyInCollection<T>(IDTSCustomPropertyCollection100 customPropertyCollection, string customPropertyName, string description, T defaultValue, string typeConverter,
                                                                            bool supportsExpression)
    {
      // try to get the custom property from the collection
      IDTSCustomProperty100 existingProperty = GetCustomPropertyInCollection(customPropertyCollection, customPropertyName);

      // if the property already exists in the collection, return it
      if (existingProperty != null)
      {
        return existingProperty;
      }

      // if the property does not already exist, create it
      IDTSCustomProperty100 customProperty = customPropertyCollection.New();
      customProperty.Name = customPropertyName;
      customProperty.Description = description;
      customProperty.Value = defaultValue;

      if (!string.IsNullOrEmpty(typeConverter))
      {
        customProperty.TypeConverter = typeConverter;
      }

      // CPET_NOTIFY lets the property be set by an expression in the package.
      if (supportsExpression)
        customProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

      return customProperty;
    }

    /// <summary>
    /// Returns true if the package owning the connection manager is in offline mode.
    /// </summary>
    /// <param name="manager"></param>
    /// <returns></returns>
    protected bool IsPackageInOfflineMode(ConnectionManager manager)
    {
      if (manager == null || manager.Site == null)
        return false;

      // The Package is found by runtime type name among the site container's components. If no
      // Package is present, the package is treated as online.
      foreach (var component in manager.Site.Container.Components)
      {
        if (component.GetType().Name == "Package")
          return ((Package) component).OfflineMode;
      }

      return false;
    }

    #region ' Events '

    /// <summary>
    /// Handles the Load event of the BaseForm control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void BaseForm_Load(object sender, EventArgs e)
    {
      try
      {
        InitUi();
      }
      catch (Exception ex)
      {
        MessageHandler.ShowErrorMessage(ex.Message);
      }
    }

    #endregion

    /// <summary>
    /// Initializes the UI.
    /// </summary>
    public void InitUi()
    {
      // Handlers are attached only to controls that exist at Load. Controls added later do not
      // update the footer help text.
      AddMouseEnterEvent(this);
      CheckLicenseAndSetFooter();

      // Set title with asssembly version
      var assembly = GetType().Assembly;
      string assemblyVersion = null;
      if (assembly.Location != null)
      {
        // The version text falls back from product version to file version to assembly version. An
        // empty location makes GetVersionInfo throw, and the Load handler reports that error.
        assemblyVersion = FileVersionInfo.GetVersionInfo(assembly.Location).ProductVersion ??
                          FileVersionInfo.GetVersionInfo(assembly.Location).FileVersion ??
                          GetType().Assembly.GetName().Version.ToString();
      }
      Text = Text + string.Format(" - {0}", assemblyVersion);

      // Set the position of the image box
      IconPictureBox.Bounds = new Rectangle(PanelControl1.Width - 60, 5, 50, 50);
    }

    /// <summary>
    /// Checks the license and sets footer.
    /// </summary>
    private void CheckLicenseAndSetFooter()
    {
      // Don't show explain unless trial
      HelpPanel.ShowExplainLink(false);

      // Check license
      if (Licensing.IsTrialOrNotRegistered())
      {
        // Trial mode.  If this is a free task, mark it off as a free task
        if (IsFreeTask)
        {
          HelpPanel.EditionLink.Text = @"Community Edition Task";
        }
        else
        {
          if (IsProTask)
          {
            HelpPanel.EditionLink.Text = @"Professional Edition Task (Developer Mode – BIDS Only)";
          }
          else
          {
            HelpPanel.EditionLink.Text = @"Standard Edition Task (Developer Mode – BIDS Only)";
          }
          HelpPanel.ShowExplainLink(true);
        }
      }
      else
      {
        // Full edition
        if (IsProTask)
        {
          HelpPanel.EditionLink.Text = @"Professional Edition Task";
          // When a Pro task runs under a Standard license, it is marked as developer mode only.
          if (Licensing.GetEditionName().Contains("Standard"))
          {
              HelpPanel.EditionLink.Text += @" (Developer Mode – BIDS Only)";
          }
        }
        else
          HelpPanel.EditionLink.Text = @"Standard Edition Task";
        HelpPanel.EditionLinkUrl = "";
        HelpPanel.UpgradeLink.Visible = false;
      }

      // Set the help URL
      if (HelpLinkURL.Length > 0)
      {
        HelpPanel.HelpLinkURL = BaseRedirectorUrlHelp + HelpLinkURL + @"&ver=" +
                                FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;
      }
    }         

    /// <summary>
    /// Gets the selected connection manager.
    /// </summary>
    /// <param name="connectionManagerName">Name of the connection manager.</param>
    /// <param name="connections">The connections.</param>
    /// <returns></returns>
    protected ConnectionManager GetSelectedConnectionManager(string connectionManagerName, Connections connections)
    {
      // These placeholder texts must stay identical to the items added by
      // LoadAdoNetConnectionsList and the derived forms. Choosing one yields null so that the
      // caller can create the connection.
      if (connectionManagerName == "<Create New ADO.net Connection>")
      {
        return null;
      }
      else if (connectionManagerName == "<Create New Oracle ADO.NET Connection>")
      {
        return null;
      }
      else if (connectionManagerName.Length > 0)
      {
        // The Connections indexer is assumed to resolve the name. Offline mode is checked before
        // the manager is returned, so no database work starts for an offline package.
        var manager = connections[connectionManagerName];

        if (IsPackageInOfflineMode(manager))
        {
          throw new Exception("Package is in offline mode. No connections will be made to the database.");
        }

        return manager;
      }
      else
      {
        return null;
      }
    }

    /// <summary>
    /// Gets the list of tables in the selected database.
    /// </summary>
    /// <param name="SqlConnection">The SQL connection.</param>
    /// <param name="includeViews">if set to <c>true</c> include views in the returned results.</param>
    /// <returns></returns>
    protected DataRow[] GetTablesFromDatabase(OleDbConnection SqlConnection, bool includeViews)
    {
      // The restriction already limits the schema rows to TABLE, so the VIEW clause added when
      // includeViews is true matches nothing from this query.
      var restriction = new Object[] {null, null, null, "TABLE"};
      var tableSchema = SqlConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, restriction);
      string expression = "table_type='TABLE'";

      if (includeViews)
      {
        expression += " OR table_type='VIEW'";
      }

      var rows = tableSchema.Select(expression, "table_schema, table_name");

      if (rows.Length > 0)
      {
        return rows;
      }
      else
      {
        // No tables
        MessageHandler.ShowMessage(string.Format("Could not find any tables in {0}", SqlConnection.Database));
        return null;
      }
    }

    /// <summary>
    /// Gets a sql connection from a connection manager.
    /// </summary>
    /// <param name="manager">The manager.</param>
    protected DbConnection GetSqlConnectionFromConnectionManager(ConnectionManager manager)
    {
      // Only SQL Server ADO.NET managers are handled. Every other creation name returns null, and
      // callers must cope with a null connection.
      if (manager.CreationName.Contains("ADO.NET:SQL") ||
          manager.CreationName.Contains("ADO.NET:System.Data.SqlClient"))
      {
        var wrapper = manager.InnerObject as ConnectionManagerAdoNet;

        try
        {
          var sqlStorageConnection = wrapper.AcquireConnection(null) as DbConnection;

          if (sqlStorageConnection == null)
          {
            throw new Exception(string.Format("Could not open ADO.NET connection using the {0} connection manager",
                                              manager.Name));
          }

          return sqlStorageConnection;
        }
        catch (Exception ex)
        {
          // The hex code is matched against the message text, so only that failure becomes a login
          // error. Every other exception is swallowed, and the method falls through to return
          // null.
          if (ex.Message.Contains("0x80131904"))
          {
            throw new Exception(string.Format("Failed to login into connection using the {0} connection manager",
                                              manager.Name));
          }
        }
      }

      return null;
    }

    /// <summary>
    /// Checks the version of the target SQL server machine.
    /// </summary>
    /// <param name="minVersion">The minimum major version of the server.</param>
    /// <param name="sqlConnection">The SQL connection.</param>
    /// <returns></returns>
    protected bool CheckSqlServerVersion(int minVersion, IDbConnection sqlConnection)
    {
      if (sqlConnection == null)
      {
        throw new ArgumentNullException("sqlConnection");
      }

      var productCommand = DbFunctions.GetCommand(sqlConnection, @"select SERVERPROPERTY('productversion') as ProductVersion");

      // The command is created before the connection is opened. Only a Closed state triggers Open,
      // so a Broken connection is passed through as is.
      if (sqlConnection.State == ConnectionState.Closed)
      {
        sqlConnection.Open();
      }

      var productVersion = productCommand.ExecuteScalar();

      if (productVersion != null)
      {
        // The major version is the text before the first dot. For example, "11.0.2100.60" gives
        // 11. A value without a dot makes IndexOf return -1, and Substring then throws.
        string majorVersion = productVersion.ToString().Substring(0, productVersion.ToString().IndexOf('.'));
        // Convert.ToByte throws for a major version above 255 or for non-numeric text.
        if (Convert.ToByte(majorVersion) < minVersion)
        {
          return false;
        }
      }

      return true;
    }

    /// <summary>
    /// Loads the tables from connection manager.
    /// </summary>
    /// <param name="manager">The manager.</param>
    /// <param name="comboBox">The combo box.</param>
    /// <param name="includeViews">if set to <c>true</c> include views in the returned results.</param>
    protected void LoadTablesFromConnectionManagerIntoCombobox(ConnectionManager manager, ComboBoxEdit comboBox,
                                                               bool includeViews)
    {
      if (manager == null)
      {
        return;
      }

      var connection = GetSqlConnectionFromConnectionManager(manager);
      try
      {
        DataRow[] rows = null;
        // GetSqlConnectionFromConnectionManager only returns ADO.NET connections, so the OleDb
        // branch is reached only if such a connection is also an OleDbConnection. Otherwise the
        // DbConnection overload is used.
        if (connection as OleDbConnection != null)
        {
          rows = GetTablesFromDatabase(connection as OleDbConnection, includeViews);
        }
        else
        {
          // When connection is null, this call throws a NullReferenceException, which the catch
          // below reports as a message.
          rows = GetTablesFromDatabase(connection, includeViews);
        }

        if (rows != null && rows.Length > 0)
        {
          for (int i = 0; i <= rows.Length - 1; i++)
          {
            var dr = rows[i];
            comboBox.Properties.Items.Add(string.Format("[{0}].[{1}]", dr["table_schema"], dr["table_name"]));
          }
        }
        else
        {
          // The GetTablesFromDatabase overloads have already shown a message when they return
          // null, so an empty result shows two messages.
          MessageHandler.ShowMessage(string.Format("Could not find any tables in {0}", connection.Database));
        }
      }
      catch (System.Exception ex)
      {
        MessageHandler.ShowMessage(string.Format("Error occurred in LoadTablesFromConnectionManager: {0}", ex.ToString()));
        return;
      }
      finally
      {
        // The connection is closed only if it is open. It is not disposed, so ownership stays with
        // the connection manager that supplied it.
        if (connection != null && connection.State == ConnectionState.Open)
        {
          connection.Close();
        }
      }
    }

    /// <summary>
    /// Loads the tables from connection manager.
    /// </summary>
    /// <param name="manager">The manager.</param>
    /// <param name="comboBox">The combo box.</param>
    protected void LoadTablesFromConnectionManagerIntoCombobox(ConnectionManager manager, ComboBoxEdit comboBox)
    {
      LoadTablesFromConnectionManagerIntoCombobox(manager, comboBox, false);
    }

    /// <summary>
    /// Gets the tables from database.
    /// </summary>
    /// <param name="SqlConnection"></param>
    /// <param name="includeViews"></param>
    protected DataRow[] GetTablesFromDatabase(DbConnection SqlConnection, bool includeViews)
    {
      var tableSchema = SqlConnection.GetSchema("Tables");
      // The ADO.NET schema reports ordinary tables as 'BASE TABLE', unlike the OLE DB overload,
      // which uses 'TABLE'.
      string expression = "table_type='BASE TABLE'";

      if (includeViews)
      {
        expression += " OR table_type='VIEW'";
      }

      var rows = tableSchema.Select(expression, "table_schema, table_name");


      if (rows.Length > 0)
      {
        return rows;
      }
      else
      {
        // No tables
        MessageHandler.ShowMessage(string.Format("Could not find any tables in {0}", SqlConnection.Database));

        return null;
      }
    }

    /// <summary>
    /// Loads the combo box with enum.
    /// </summary>
    /// <param name="ComboBox">The combo box.</param>
    /// <param name="enumType">Type of the enum.</param>
    /// <param name="dropDownCaption">The drop down caption.</param>
    protected void LoadComboBoxWithEnum(LookUpEdit ComboBox, Type enumType, string dropDownCaption, string textToReplace = "", bool removeUnderscores = true, string[] valuesToExclude = null)
    {
      // The drop-down is built only when no DataSource is set, so repeated calls do not add
      // duplicate columns. Column 0 holds the hidden enum value, and column 1 holds the visible
      // text.
      if (ComboBox.Properties.DataSource == null)
      {
        var values = new List<ListItem>();

        foreach (var enumValue in Enum.GetValues(enumType))
        {
          // A Description attribute wins over the enum name. The underscore replacement and
          // textToReplace apply only to the fallback name, or to the description afterwards.
          var attributes = (DescriptionAttribute[]) enumValue.GetType().GetField(enumValue.ToString()).GetCustomAttributes(typeof (DescriptionAttribute), false);
          var enumDescription = string.Empty;
          if (attributes.Length > 0)
            enumDescription = attributes[0].Description;
          else
            if (removeUnderscores)
              enumDescription = Enum.GetName(enumType, enumValue).Replace("_", " ");
            else
              enumDescription = Enum.GetName(enumType, enumValue);
         // Allow for specific text to be replaced in the description, mainly to remove things like "Explicit"
         // "File Entire Batch" is the one where it replaces
         if (textToReplace.Length > 0)
           enumDescription = enumDescription.Replace(textToReplace, "");

         // Exclusions are compared against the enum member name produced by ToString(), not its
         // numeric value.
         if (valuesToExclude == null || !valuesToExclude.Contains(enumValue.ToString()))
          values.Add(new ListItem() {Value = enumValue, Text = enumDescription});
        }

        ComboBox.Properties.Columns.Add(new LookUpColumnInfo {FieldName = "Value"});
        ComboBox.Properties.Columns[0].Visible = false;

        ComboBox.Properties.Columns.Add(new LookUpColumnInfo {FieldName = "Text"});
        ComboBox.Properties.Columns[1].Caption = dropDownCaption;

        ComboBox.Properties.DisplayMember = "Text";
        ComboBox.Properties.ValueMember = "Value";

        ComboBox.Properties.DataSource = values;
      }
    }

    /// <summary>
    /// Loads the combo box with enum.
    /// </summary>
    /// <param name="ComboBox">The combo box.</param>
    /// <param name="enumType">Type of the enum.</param>
    /// <param name="dropDownCaption">The drop down caption.</param>
    protected void LoadComboBoxWithEnum(RepositoryItemLookUpEdit ComboBox, Type enumType, string dropDownCaption, string textToReplace = "", bool removeUnderscores = true, string[] valuesToExclude = null)
    {
      if (ComboBox.DataSource == null)
      {
        var values = new List<ListItem>();

        foreach (var enumValue in Enum.GetValues(enumType))
        {
          var attributes = (DescriptionAttribute[])enumValue.GetType().GetField(enumValue.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
          var enumDescription = string.Empty;
          if (attributes.Length > 0)
            enumDescription = attributes[0].Description;
          else
            if (removeUnderscores)
              enumDescription = Enum.GetName(enumType, enumValue).Replace("_", " ");
            else
              enumDescription = Enum.GetName(enumType, enumValue);

          // Allow for specific text to be replaced in the description, mainly to remove things like "Explicit"
          // "File Entire Batch" is the one where it replaces
          if (textToReplace.Length > 0)
            enumDescription = enumDescription.Replace(textToReplace, "");

          if (valuesToExclude == null || !valuesToExclude.Contains(enumValue.ToString()))
            values.Add(new ListItem() { Value = enumValue, Text = enumDescription });
        }

        ComboBox.Columns.Add(new LookUpColumnInfo { FieldName = "Value" });
        ComboBox.Columns[0].Visible = false;

        ComboBox.Columns.Add(new LookUpColumnInfo { FieldName = "Text" });
        ComboBox.Columns[1].Caption = dropDownCaption;

        ComboBox.DisplayMember = "Text";
        ComboBox.ValueMember = "Value";

        ComboBox.DataSource = values;
      }
    }

    /// <summary>
    /// Loads the lookup edit with enum.
    /// </summary>
    /// <param name="lookupEdit">The lookup edit.</param>
    /// <param name="enumType">Type of the enum.</param>
    /// <param name="dropDownCaption">The drop down caption.</param>
    protected void LoadLookupEditWithEnum(LookUpEdit lookupEdit, Type enumType, string dropDownCaption)
    {
      LoadLookupEditWithEnum(lookupEdit, enumType, dropDownCaption, null);
    }

    /// <summary>
    /// Loads the lookup edit with enum.
    /// </summary>
    /// <param name="lookupEdit">The lookup edit.</param>
    /// <param name="enumType">Type of the enum.</param>
    /// <param name="dropDownCaption">The drop down caption.</param>
    /// <param name="excludeItems">The exclude items.</param>
    protected void LoadLookupEditWithEnum(LookUpEdit lookupEdit, Type enumType, string dropDownCaption, Hashtable excludeItems)
    {
      if (lookupEdit.Properties.DataSource == null)
      {
        var values = new List<ListItem>();

        foreach (object enumValue in Enum.GetValues(enumType))
        {
          // Here the Hashtable keys are the boxed enum values themselves, unlike valuesToExclude
          // in LoadComboBoxWithEnum, which uses names.
          if (excludeItems == null || !excludeItems.ContainsKey(enumValue))
          {
            var attributes = (DescriptionAttribute[]) enumValue.GetType().GetField(enumValue.ToString()).GetCustomAttributes(typeof (DescriptionAttribute), false);
            string enumDescription = string.Empty;
            if (attributes.Length > 0)
              enumDescription = attributes[0].Description;
            else
              enumDescription = Enum.GetName(enumType, enumValue).Replace("_", " ");

            values.Add(new ListItem() {Value = enumValue, Text = enumDescription});
          }
        }

        lookupEdit.Properties.Columns.Add(new LookUpColumnInfo {FieldName = "Value"});
        lookupEdit.Properties.Columns[0].Visible = false;

        lookupEdit.Properties.Columns.Add(new LookUpColumnInfo {FieldName = "Text"});
        lookupEdit.Properties.Columns[1].Caption = dropDownCaption;

        lookupEdit.Properties.DisplayMember = "Text";
        lookupEdit.Properties.ValueMember = "Value";

        lookupEdit.Properties.DataSource = values;
      }
    }

    /// <summary>
    /// Converts the virtual columns to list items.
    /// </summary>
    /// <param name="metaData">The meta data.</param>
    /// <returns></returns>
    protected List<ListItem> ConvertVirtualColumnsToListItems(IDTSComponentMetaData100 metaData)
    {
      // Columns whose names occur more than once across upstream components are shown with a
      // component-name prefix. Unique names stay bare. The value is always the lineage ID as a
      // string.
      var dupeColumnNames = GetDuplicateColumnNames(metaData);
      var items = new List<ListItem>();

      var virtualColumns = metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection;
      foreach (IDTSVirtualInputColumn100 virtualInputColumn in virtualColumns)
      {
        string columnName = virtualInputColumn.Name;
        if (dupeColumnNames.Contains(virtualInputColumn.Name))
        {
          columnName = string.Format("{0}.{1}", virtualInputColumn.UpstreamComponentName, virtualInputColumn.Name);
        }
        
        items.Add(new ListItem() { Value = virtualInputColumn.LineageID.ToString(), Text = columnName});
      }

      return items;
    }

    /// <summary>
    /// Create an ExternalMetadataColumn
    /// </summary>
    protected static IDTSExternalMetadataColumn100 CreateExternalMetaDataColumn(IDTSInput100 inputMain, string columnName, ExternalMetadataColumnCopy exColumnCopy)
    {
      IDTSExternalMetadataColumn100 exColumn = null;

      // Try to get the IDTSExternalMetadataColumn object from the collection
      // If it doesn't exist, it throws an exception... ugh..
      try
      {
        // The indexer throws for an unknown name, so the exception is the "not found" signal. Any
        // other exception also leads to a new column.
        exColumn = inputMain.ExternalMetadataColumnCollection[columnName];
      }
      catch
      {
        // Create new external column
        exColumn = inputMain.ExternalMetadataColumnCollection.New();

        // Set details
        exColumn.Name = columnName;
        exColumn.DataType = exColumnCopy.DataType;
        exColumn.Length = exColumnCopy.Length;
        exColumn.Precision = exColumnCopy.Precision;
        exColumn.Scale = exColumnCopy.Scale;
        exColumn.CodePage = exColumnCopy.CodePage;
      }

      return exColumn;
    }

    /// <summary>
    /// Create an ExternalMetadataColumn
    /// </summary>
    protected static IDTSExternalMetadataColumn100 CreateExternalMetaDataColumn(IDTSInput100 inputMain, IDTSInputColumn100 inColumn)
    {
      IDTSExternalMetadataColumn100 exColumn = null;

      // Try to get the IDTSExternalMetadataColumn object from the collection
      // If it doesn't exist, it throws an exception... ugh..
      try
      {
        exColumn = inputMain.ExternalMetadataColumnCollection[inColumn.Name];
      }
      catch
      {
        // Create new external column
        exColumn = inputMain.ExternalMetadataColumnCollection.New();

        // Set details
        exColumn.Name = inColumn.Name;
        exColumn.DataType = inColumn.DataType;
        exColumn.Length = inColumn.Length;
        exColumn.Precision = inColumn.Precision;
        exColumn.Scale = inColumn.Scale;
        exColumn.CodePage = inColumn.CodePage;
      }

      return exColumn;
    }

    protected void RemoveExternalMetadataColumnIDFromInputColumns(IDTSInput100 input)
    {
      foreach (IDTSInputColumn100 inColumn in input.InputColumnCollection)
      {
        // ID 0 clears the link to an external column, so CreateColumnMappingsFromMetadata then
        // finds no attached input column.
        inColumn.ExternalMetadataColumnID = 0;
      }
    }

    protected void RemovePropertiesFromInputColumns(IDTSInput100 input)
    {
      foreach (IDTSInputColumn100 inColumn in input.InputColumnCollection)
      {
        // Get rid of any extra properties we've set on this column (typically 'ColumnMapped')
        inColumn.CustomPropertyCollection.RemoveAll();
      }
    }

    /// <summary>
    /// Sets the custom property of the input column with the destination column name
    /// </summary>
    protected void AddOrUpdateMappingProperty(string destinationColumnName, IDTSInputColumn100 inputColumn)
    {
      AddOrUpdateColumnProperty(destinationColumnName, inputColumn, "DestinationColumn", "Mapped Column for Destination");
    }

    /// <summary>
    /// Sets a custom property to an input column
    /// </summary>
    protected void AddOrUpdateColumnProperty(object propertyValue, IDTSInputColumn100 inputColumn, string propertyName,
                                             string description)
    {
      IDTSCustomProperty100 customProperty = null;

      // Try to get the custom column property from this input column object.  If it
      // doesn't exist, it throws an exception... ugh..
      try
      {
        // The lookup is by name, and a failed lookup creates the property. The value below is then
        // written in both cases.
        customProperty = inputColumn.CustomPropertyCollection[propertyName];
      }
      catch
      {
        customProperty = inputColumn.CustomPropertyCollection.New();
        customProperty.Name = propertyName;
        customProperty.Description = description;
      }

      customProperty.Value = propertyValue;
    }

    /// <summary>
    /// Sets a custom property to an ExternalMetaData column
    /// </summary>
    protected void AddOrUpdateColumnProperty(object propertyValue, IDTSExternalMetadataColumn100 exColumn, string propertyName, string description)
    {
      IDTSCustomProperty100 customProperty = null;

      // Try to get the custom column property from this input column object.  If it
      // doesn't exist, it throws an exception... ugh..
      try
      {
        customProperty = exColumn.CustomPropertyCollection[propertyName];
      }
      catch
      {
        customProperty = exColumn.CustomPropertyCollection.New();
        customProperty.Name = propertyName;
        customProperty.Description = description;
      }

      customProperty.Value = propertyValue;
    }

    /// <summary>
    /// Load the list of connection managers into the passed in combo box.
    /// </summary>
    /// <param name="LocalConnectionManagerComboBox">Combo box to load.</param>
    /// <param name="connections">The connections.</param>
    /// <param name="selectedConnectionManager">The selected connection manager.</param>
    protected void LoadFileConnectionManagers(ComboBoxEdit LocalConnectionManagerComboBox, Connections connections,
                                              string selectedConnectionManager, bool createFlatFileConnections = true)
    {
      LocalConnectionManagerComboBox.Properties.Items.Clear();

      LocalConnectionManagerComboBox.Properties.Items.Add(SelectConnectionManager);
      LocalConnectionManagerComboBox.Properties.Items.Add(CreateLocalFileConnectionManager);

      if (createFlatFileConnections)
      {
        LocalConnectionManagerComboBox.Properties.Items.Add(CreateLocalFlatfileConnectionManager);
      }

      var localConnectionsEnumerator = connections.GetEnumerator();
      while (localConnectionsEnumerator.MoveNext())
      {
        var conn = localConnectionsEnumerator.Current;

        // The substring test on "FILE" matches both FILE and FLATFILE creation names.
        if (conn.CreationName != null && conn.CreationName.Contains(@"FILE"))
        {
          LocalConnectionManagerComboBox.Properties.Items.Add(conn.Name);
        }
      }

      // The selected name must already be in the list, or SelectedItem does not change. A null
      // value throws on Length.
      if (selectedConnectionManager.Length > 0)
      {
        LocalConnectionManagerComboBox.SelectedItem = selectedConnectionManager;
      }
      else
      {
        LocalConnectionManagerComboBox.SelectedIndex = 0;
      }
    }

    protected void LoadAdoNetConnectionsList(ComboBoxEdit comboBox, Connections connections, string selectedConnectionManagerId = "")
    {
      var itemIndex = 0;

      comboBox.Properties.Items.Clear();
      
      comboBox.Properties.Items.Add(SelectConnectionManager);
      comboBox.Properties.Items.Add(@"<Create New ADO.net Connection>");

      if(connections != null)
      {
        var connectionsEnumerator = connections.GetEnumerator();
        while(connectionsEnumerator.MoveNext())
        {
          var conn = connectionsEnumerator.Current;

          if(conn.CreationName.Contains(@"ADO.NET:SQL") ||
            conn.CreationName.Contains(@"ADO.NET:System.Data.SqlClient"))
          {
            int newIndex = comboBox.Properties.Items.Add(conn.Name);
            if(conn.ID == selectedConnectionManagerId)
            {
              itemIndex = newIndex;
            }
          }
        }
      }

      // The index stays 0, the select header, when no connection ID matches. A null connections
      // collection yields only the two header rows.
      comboBox.SelectedIndex = itemIndex;
    }

    /// <summary>
    /// Loads the list of all connection managers into the passed in combo box.
    /// </summary>
    /// <param name="connectionManagerType">Type of the connection manager.  Filter based on "ADO.NET", "OLE DB, "ODBC", etc.</param>
    /// <param name="LocalConnectionManagerComboBox">Name of the ComboBox control to use.</param>
    /// <param name="connections">The connection collection.</param>
    /// <param name="selectedConnectionManagerID">ID of the item to auto select.</param>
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

      // localConnIndex 0 means no ID matched. Because index 0 is also the header row in non-append
      // mode, it doubles as the "nothing selected" choice.
      int localConnIndex = 0;

      var localConnectionsEnumerator = connections.GetEnumerator();
      while (localConnectionsEnumerator.MoveNext())
      {
        var conn = localConnectionsEnumerator.Current;

        if (conn.CreationName != null && conn.CreationName.Contains(connectionManagerType))
        {
          var currIndex = LocalConnectionManagerComboBox.Properties.Items.Add(conn.Name);

          if (conn.ID == selectedConnectionManagerID)
          {
            localConnIndex = currIndex;
          }
        }
      }

      // In append mode the existing items and selection are kept. The selection moves only when it
      // is still on the header or nothing, and a matching connection was added.
      if (!bAppendList)
      {
        LocalConnectionManagerComboBox.SelectedIndex = localConnIndex;
      }
      else
      {
        if (LocalConnectionManagerComboBox.SelectedIndex <= 0 && localConnIndex > 0)
        {
          LocalConnectionManagerComboBox.SelectedIndex = localConnIndex;
        }

      }

    }

    protected List<TypeCode> GetStringTypeCodes()
    {
      return new List<TypeCode>() { TypeCode.String };
    }

    protected List<TypeCode> GetIntTypeCodes()
    {
      return new List<TypeCode>() { TypeCode.Int32, TypeCode.Int64 };
    }

    protected T FindValueInComboBox<T>(ComboBoxEdit comboBox, T valueToFind)
    {
      // Cast<T> throws if any item in the combo box is not a T. When nothing matches, default(T)
      // is returned, which for strings is null.
      return comboBox.Properties.Items.Cast<T>().Where(a => Convert.ChangeType(a, typeof(T)).Equals(valueToFind)).FirstOrDefault();
    }

    /// <summary>
    /// Loads the passed in variables into the passed in combo box.
    /// </summary>
    /// <param name="variables">The variables.</param>
    /// <param name="targetComboBox">The target combo box.</param>
    /// <param name="typeCodes">The type codes.</param>
    /// <param name="defaultValue">Optional default value.</param>
    /// <returns></returns>
    protected void LoadVariablesIntoComboBox(Variables variables, ComboBoxEdit targetComboBox, List<TypeCode> typeCodes, string defaultValue = "")
    {
      // Clear out items in combo box
      targetComboBox.Properties.Items.Clear();

      // Re-add header names for first two rows of combobox
      targetComboBox.Properties.Items.Add(SelectNewVariable);
      targetComboBox.Properties.Items.Add(CreateNewVariable);

      // Load variables into combo box, depending on if a connection already exists
      var variablesEnumerator = variables.GetEnumerator();

      while (variablesEnumerator.MoveNext())
      {
        var currentVar = variablesEnumerator.Current;
        // Variables are filtered on DataType through the TypeCode list. The helpers above supply
        // String, or Int32 and Int64.
        if (typeCodes.Contains(currentVar.DataType) && currentVar.SystemVariable == false)
        {            
          targetComboBox.Properties.Items.Add(currentVar.Name);
        }
      }
      
      if (defaultValue != null && defaultValue.Length > 0)
      {
          // The item list holds strings only, because every entry above is added by name. If the
          // default is not in the list, the selection is left unchanged instead of being reset to
          // the header.
          var selectedVariable = targetComboBox.Properties.Items.Cast<string>().Where(a => a == defaultValue).FirstOrDefault();
          if (selectedVariable != null)
          {
            targetComboBox.SelectedItem = selectedVariable;
          }
      }
      else
      {
          targetComboBox.SelectedIndex = 0; // Select the head item
      }
    }

    /// <summary>
    /// Loads the variables into combo box.
    /// </summary>
    /// <param name="comboBox">The combo box.</param>
    /// <param name="defaultValue">The default value.</param>
    /// <param name="variables">The variables.</param>
    /// <param name="type">The type.</param>
    protected static void LoadVariablesIntoComboBox(ComboBoxEdit comboBox, string defaultValue, Variables variables, TypeCode type)
    {
        LoadVariablesIntoComboBox(comboBox, defaultValue, variables, type, false);
    }

    protected static void LoadVariablesIntoComboBox(ComboBoxEdit comboBox, string defaultValue, Variables variables, TypeCode type, bool loadSysVars)
    {
      // Clear out items in combo box
      comboBox.Properties.Items.Clear();

      // Re-add header names for first two rows of combobox
      comboBox.Properties.Items.Add(SelectNewVariable);
      comboBox.Properties.Items.Add(CreateNewVariable);

      // Load variables into combo box, depending on if a connection already exists
      var variablesEnumerator = variables.GetEnumerator();

      while (variablesEnumerator.MoveNext())
      {

        var currentVar = variablesEnumerator.Current;

        if (currentVar.SystemVariable == false)
        {
          // TypeCode.Empty acts as a wildcard and loads variables of every type.
          if (type == TypeCode.Empty || currentVar.DataType == type)
          {            
            // This overload lists QualifiedName, whereas the overload above lists Name. Callers
            // must compare against the matching form.
            comboBox.Properties.Items.Add(currentVar.QualifiedName);
          }
        }

      }
      // System variables are added in a second pass, so they always appear after all user
      // variables.
      if (loadSysVars)
      {
          variablesEnumerator = variables.GetEnumerator();

          while (variablesEnumerator.MoveNext())
          {

              var currentVar = variablesEnumerator.Current;

              if (currentVar.SystemVariable == true)
              {
                  if (type == TypeCode.Empty || currentVar.DataType == type)
                  {
                      comboBox.Properties.Items.Add(currentVar.QualifiedName);
                  }
              }

          }
      }
      // defaultValue must not be null, because Length is read without a check.
      if (defaultValue.Length > 0)
      {
          comboBox.SelectedItem = defaultValue;
      }
      else
      {
          comboBox.SelectedIndex = 0; // Select the head item
      }
    }

    /// <summary>
    /// Removes input columns that are not being used in the mapping list
    /// </summary>
    protected void RemoveMappedInputColumnsNotInUse(IDTSVirtualInput100 virtualInput, IDTSInput100 input, IDTSDesigntimeComponent100 designTimeComponent)
    {
      try
      {
        // An input column counts as unused when it has no DestinationColumn custom property,
        // whatever that property's value.
        var badColumnLineages =
          input.InputColumnCollection.Cast<IDTSInputColumn100>().Where(inColumn => GetCustomPropertyInCollection(inColumn.CustomPropertyCollection, "DestinationColumn") == null).Select(inColumn => inColumn.LineageID).ToList();

        foreach (int id in badColumnLineages)
        {
          IDTSVirtualInputColumn100 virtualInputColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(id);
          // SetUsageType with UT_IGNORED removes the input column. This is why the lineage IDs are
          // copied into a list first, instead of changing the collection while enumerating it.
          designTimeComponent.SetUsageType(input.ID, virtualInput, virtualInputColumn.LineageID, DTSUsageType.UT_IGNORED);
        }
      }
      catch (Exception ex)
      {
        MessageHandler.ShowMessage(ex.Message);
      }
    }

    /// <summary>
    /// Show the loading window
    /// </summary>
    public static Form LoadingWindow
    {
      get
      {
        if (mLoadingWindow == null)
        {
          // The window is a single shared instance per AppDomain, created lazily and then hidden
          // and reshown, never disposed here.
          mLoadingWindow = new LoadingForm();
        }

        return mLoadingWindow;
      }
    }

    /// <summary>
    /// Shows the loading.
    /// </summary>
    /// <param name="sAssemblyToVerify">The s assembly to verify.</param>
    /// <param name="labelText">The label text.</param>
    public static void ShowLoading(string sAssemblyToVerify, string labelText = "")
    {
      try
      {
        bool bAssemblyFound = false;
        bool bVerifyTurnOffFlag = false;

        //If the task DLL assembly to verify is empty, then this is the Control Flow Task. Turn off verification and override to true
        if (string.IsNullOrEmpty(sAssemblyToVerify))
        {
          bVerifyTurnOffFlag = true;
        }

        //Only verify the loaded dll if the VerifyTurnOffFlag equals false
        if (!bVerifyTurnOffFlag)
        {
          var loadedAssemblies = AppDomain.CurrentDomain.GetAssemblies();

          foreach (var thisAssembly in loadedAssemblies)
          {
            // The name is found by substring match on the full name. Any loaded assembly whose
            // name contains the text counts, and then the window is not shown.
            if (thisAssembly.FullName.IndexOf(sAssemblyToVerify) >= 0)
            {
              bAssemblyFound = true;
              break;
            }
          }
        }

        // If assembly is not loaded, show loading window
        if (bAssemblyFound == false || bVerifyTurnOffFlag )
        {
          if (labelText.Length > 0)
          {
            ((LoadingForm)LoadingWindow).SetLabelText(labelText);
          }

          LoadingWindow.Show();
          // DoEvents lets the window paint before the caller continues with blocking work on the
          // UI thread.
          System.Windows.Forms.Application.DoEvents();
          
        }

      }
      catch (System.Exception) { }

    }

    /// <summary>
    /// Hides the loading.
    /// </summary>
    public static void HideLoading()
    {
      try
      {
        ((LoadingForm)LoadingWindow).SetLabelText("Loading Task Factory...");
        LoadingWindow.Hide();
        System.Windows.Forms.Application.DoEvents();

      }
      catch (System.Exception) { }

    }

    /// <summary>
    /// Returns a connection manager if exists, otherwise returns null
    /// </summary>
    protected string GetConnectionManagerID(IDTSComponentMetaData100 metaData, string connectionType)
    {
      try
      {
        // The indexer throws for an unknown connection name. That case, like an unset ID, yields
        // an empty string.
        return metaData.RuntimeConnectionCollection[connectionType].ConnectionManagerID ?? string.Empty;
      }
      catch
      {
        return string.Empty;
      }
    }

    /// <summary>
    /// Tells the textbox which object containes the possible AutoComplete possibillities.
    /// </summary>
    /// <param name="txtEdit">The txt edit.</param>
    /// <param name="iAutoCompleteSource">The i auto complete source.</param>
    /// <param name="iAutoCompleteMode">The i auto complete mode.</param>
    /// <param name="source">The source.</param>
    protected void SetAutoCompleteMode(TextEdit txtEdit, AutoCompleteSource iAutoCompleteSource, AutoCompleteMode iAutoCompleteMode, AutoCompleteStringCollection source)
    {
      // TextBoxMaskBox is the control inside the text editor we need to get a
      // handle to 
      TextBoxMaskBox maskBox;
      // This relies on the editor's first child control being its inner mask box. The cast throws
      // if it is not.
      maskBox = (TextBoxMaskBox) txtEdit.Controls[0];

      // Set the auto complete properties on it
      maskBox.AutoCompleteMode = iAutoCompleteMode;
      maskBox.AutoCompleteSource = iAutoCompleteSource;
      if (source != null)
        maskBox.AutoCompleteCustomSource = source;
    }

    /// <summary>
    /// Saving XProperty connection manager
    /// </summary>
    public static void SaveConnectionManager(ConnectionManager manager, object nameOfRuntimeConnection, IDTSComponentMetaData100 metaData)
    {
      if (manager == null)
      {
        return;
      }

      // The runtime connection stores both the extended interface and the ID. A null manager
      // leaves any existing assignment in place.
      metaData.RuntimeConnectionCollection[nameOfRuntimeConnection].ConnectionManager = DtsConvert.GetExtendedInterface(manager);
      metaData.RuntimeConnectionCollection[nameOfRuntimeConnection].ConnectionManagerID = manager.ID;
    }

    /// <summary>
    /// Gets the connection manager by name.
    /// </summary>
    /// <param name="connectionManagerName">Name of the connection manager.</param>
    /// <param name="connections">The connections.</param>
    /// <returns></returns>
    protected ConnectionManager GetConnectionManagerByName(string connectionManagerName, Connections connections)
    {
      var connectionsEnumerator = connections.GetEnumerator();

      while (connectionsEnumerator.MoveNext())
      {
        var conn = connectionsEnumerator.Current;

        if (conn.Name == connectionManagerName)
        {
          return conn;
        }
      }

      return null;
    }

    /// <summary>
    /// Returns the configured custom component property, returns null if not found
    /// </summary>
    protected static IDTSCustomProperty100 GetCustomPropertyInCollection(
      IDTSCustomPropertyCollection100 customPropertyCollection, string customPropertyName)
    {
      // The first property with a matching name wins, and null is returned when none exists, so
      // duplicate names are never seen.
      return customPropertyCollection.Cast<IDTSCustomProperty100>().FirstOrDefault(prop => prop.Name == customPropertyName);
    }

    protected static T GetCustomPropertyValueInCollection<T>(IDTSCustomPropertyCollection100 CustomPropertyCollection, string customPropertyName, T defaultValueIfNotFound)
    {
      var returnProperty = GetCustomPropertyInCollection(CustomPropertyCollection, customPropertyName);

      if (returnProperty == null)
        return defaultValueIfNotFound;
      else
        return (T)Convert.ChangeType(returnProperty.Value, typeof(T));        
    }

    /// <summary>
    /// Creates the column mappings from the metadata.
    /// </summary>
    /// <param name="metaData">The meta data.</param>
    /// <returns></returns>
    protected static List<ColumnMapping> CreateColumnMappingsFromMetadata(IDTSComponentMetaData100 metaData)
    {
      List<ColumnMapping> ColumnMappings = new List<ColumnMapping>();

      try
      {
        foreach (IDTSExternalMetadataColumn100 column in metaData.InputCollection[0].ExternalMetadataColumnCollection)
        {
          // An external column is linked to its input column through ExternalMetadataColumnID.
          // RemoveExternalMetadataColumnIDFromInputColumns sets that link to 0, which breaks this
          // match.
          var attachedInputColumn = metaData.InputCollection[0].InputColumnCollection.Cast<IDTSInputColumn100>().Where(a => a.ExternalMetadataColumnID == column.ID).FirstOrDefault();

          var colMapping = new ColumnMapping();

          // A missing DestinationColumn property and the literal "<ignore>" are treated alike. In
          // both cases the row keeps only the destination name and has an empty input.
          if (attachedInputColumn != null && GetCustomPropertyValueInCollection(attachedInputColumn.CustomPropertyCollection, "DestinationColumn", "<ignore>") != "<ignore>")
          {
            colMapping.InputColumn = attachedInputColumn.Name;
            colMapping.InputColumnID = attachedInputColumn.LineageID.ToString();
            colMapping.DestinationColumn = GetCustomPropertyValueInCollection(attachedInputColumn.CustomPropertyCollection, "DestinationColumn", "<ignore>");
            colMapping.IsDestinationIdentity = GetCustomPropertyValueInCollection(
              attachedInputColumn.CustomPropertyCollection, "IsIdentityColumn", false);
            colMapping.IsKey = GetCustomPropertyValueInCollection(attachedInputColumn.CustomPropertyCollection, "IsKeyColumn", false);
          }
          else
          {
            colMapping.InputColumn = string.Empty;
            colMapping.InputColumnID = string.Empty;
            colMapping.DestinationColumn = column.Name;
          }

          ColumnMappings.Add(colMapping);
        }
      }
      catch (Exception) { }

      // Callers get null rather than an empty list, both when there are no external columns and
      // when an exception was swallowed above.
      if (ColumnMappings.Count == 0)
      {
        ColumnMappings = null;
      }

      return ColumnMappings;
    }

    #region ' Private Methods '

    /// <summary>
    /// Adds the mouse enter event.
    /// </summary>
    /// <param name="control">The control.</param>
    internal void AddMouseEnterEvent(Control control)
    {
      foreach (Control controlElement in control.Controls)
      {
        controlElement.MouseEnter += Control_MouseEnter;
        controlElement.GotFocus += Control_MouseEnter;

        if (controlElement.HasChildren)
        {
          AddMouseEnterEvent(controlElement);
        }
      }
    }


    /// <summary>
    /// Controls the MouseEnter event
    /// </summary>
    internal void Control_MouseEnter(object sender, EventArgs e)
    {
      try
      {
        // The text shown in the footer comes from each control's Tag. A control with an empty or
        // null Tag leaves the current text in place.
        if (((Control)sender).Tag == null || ((Control)sender).Tag.ToString().Length == 0)
          return;

        ShowHelpLabel(((Control)sender).Tag.ToString());
      }
      catch { }
    }

    /// <summary>
    /// Shows the help label.
    /// </summary>
    /// <param name="message">The message.</param>
    internal void ShowHelpLabel(string message)
    {
      HelpPanel.Text = message;
    }

    /// <summary>
    /// Gets the name of the duplicate column.
    /// </summary>
    /// <param name="metaData">The meta data.</param>
    /// <returns></returns>
    protected List<string> GetDuplicateColumnNames(IDTSComponentMetaData100 metaData)
    {
      List<string> allColumnNames = new List<string>();
      List<string> dupeNames = new List<string>();

      foreach (IDTSVirtualInputColumn100 vColumn in metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection)
      {
        // Each repeated name is recorded once. For example, the names A, B, A, A give the list
        // [A].
        if (allColumnNames.Contains(vColumn.Name))
        {
          if (!dupeNames.Contains(vColumn.Name))
          {
            dupeNames.Add(vColumn.Name);
          }
        }
        allColumnNames.Add(vColumn.Name);
      }
      return dupeNames;
    }

    /// <summary>
    /// Loads the virtual columns into lookup edit.
    /// </summary>
    /// <param name="metaData">The meta data.</param>
    /// <param name="lookupEdit">The lookup edit.</param>
    /// <param name="dataTypes">The data types.</param>
    /// <param name="includeIgnoreOption">if set to <c>true</c> [include ignore option].</param>
    protected void LoadVirtualColumnsIntoLookupEdit(IDTSComponentMetaData100 metaData, LookUpEdit lookupEdit, List<DataType> dataTypes, bool includeIgnoreOption = false)
    {
      // The lookup is filled only once. A later call with different data types has no effect while
      // a DataSource is already set.
      if (lookupEdit.Properties.DataSource == null)
      {
        lookupEdit.Properties.Columns.Clear();
        var dupeColumnNames = GetDuplicateColumnNames(metaData);
        var values = new List<ListItem>();

        var virtualColumns = metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection;
        foreach (IDTSVirtualInputColumn100 virtualInputColumn in virtualColumns)
        {
          if (dataTypes == null || dataTypes.Contains(virtualInputColumn.DataType))
          {
            string columnName = virtualInputColumn.Name;
            if (dupeColumnNames.Contains(virtualInputColumn.Name))
            {
              columnName = string.Format("{0}.{1}", virtualInputColumn.UpstreamComponentName, virtualInputColumn.Name);
            }

            values.Add(new ListItem() {Value = virtualInputColumn.LineageID.ToString(), Text = columnName});
          }
        }

        if (includeIgnoreOption)
        {
          // The ignore entry has an empty string as its value, which distinguishes it from any
          // lineage ID.
          values.Add(new ListItem() { Value = "", Text = "<ignore>" });
        }

        lookupEdit.Properties.Columns.Add(new LookUpColumnInfo {FieldName = "Value"});
        lookupEdit.Properties.Columns[0].Visible = false;

        lookupEdit.Properties.Columns.Add(new LookUpColumnInfo {FieldName = "Text"});
        lookupEdit.Properties.Columns[1].Caption = @"Select Column";

        lookupEdit.Properties.DisplayMember = "Text";
        lookupEdit.Properties.ValueMember = "Value";

        lookupEdit.Properties.DataSource = values;
      }
    }

    /// <summary>
    /// Loads the virtual columns into lookup edit.
    /// </summary>
    /// <param name="metaData">The meta data.</param>
    /// <param name="lookupEdit">The lookup edit.</param>
    /// <param name="includeIgnoreOption">if set to <c>true</c> [include ignore option].</param>
    protected void LoadVirtualColumnsIntoLookupEdit(IDTSComponentMetaData100 metaData, LookUpEdit lookupEdit, bool includeIgnoreOption = false)
    {
      LoadVirtualColumnsIntoLookupEdit(metaData, lookupEdit, null, includeIgnoreOption);
    }

    /// <summary>
    /// Converts the Data record type to the associated buffer type
    /// </summary>
    protected static DataType DataRecordTypeToBufferType(Type type)
    {
      // The position of each entry must match the position of its partner type in the
      // idxOfDataRecordType map. For example, int is at index 9 in that map, so it resolves to
      // DT_I4, which is also at index 9 here. Reordering or inserting into only one of the two
      // arrays silently mismaps every later type.
      return new[]
      {
        DataType.DT_WSTR,
        DataType.DT_BYTES,
        DataType.DT_DBTIMESTAMP,
        DataType.DT_DBTIMESTAMPOFFSET,
        DataType.DT_DBTIME2,
        DataType.DT_NUMERIC,
        DataType.DT_GUID,
        DataType.DT_I1,
        DataType.DT_I2,
        DataType.DT_I4,
        DataType.DT_I8,
        DataType.DT_BOOL,
        DataType.DT_R4,
        DataType.DT_R8,
        DataType.DT_UI1,
        DataType.DT_UI2,
        DataType.DT_UI4,
        DataType.DT_UI8
      }[idxOfDataRecordType(type)];
    }

    /// <summary>
    /// Simple function that is used for Data Record Type
    /// </summary>
    protected static int idxOfDataRecordType(Type type)
    {
      // Any type from the Microsoft.SqlServer.Types assembly is mapped to index 1, the byte[]
      // slot, so those values become DT_BYTES. This check runs before the exact-match loop.
      if (type.FullName.Contains("Microsoft.SqlServer.Types")) return 1;

      // Index order is shared with the DataType array in DataRecordTypeToBufferType and with
      // BufferTypeToDataRecordType. Any change must be made to all four arrays together.
      Type[] typeMap =
      {
        typeof (string),
        typeof (byte[]),
        typeof (DateTime),
        typeof (DateTimeOffset),
        typeof (TimeSpan),
        typeof (decimal),
        typeof (Guid),
        typeof (sbyte),
        typeof (short),
        typeof (int),
        typeof (long),
        typeof (bool),
        typeof (float),
        typeof (double),
        typeof (byte),
        typeof (ushort),
        typeof (uint),
        typeof (ulong)
      };

      // Matching is by exact type equality, so a nullable type such as int? finds no entry and
      // ends in the exception below.
      for (int i = 0; i <= typeMap.Length - 1; i++)
      {
        if (type.Equals(typeMap[i])) return i;
      }

      throw new Exception("Unexpected column type: " + type.ToString());
    }

    /// <summary>
    /// Converts the Data record type to the associated buffer type
    /// </summary>
    protected static Type BufferTypeToDataRecordType(DataType type)
    {
      // These entries are index-aligned with the DataType map in idxOfBufferType. For example,
      // DT_NUMERIC is at index 5 and maps to decimal.
      return new[]
      {
        typeof (string),
        typeof (byte[]),
        typeof (DateTime),
        typeof (DateTimeOffset),
        typeof (TimeSpan),
        typeof (decimal),
        typeof (Guid),
        typeof (sbyte),
        typeof (short),
        typeof (int),
        typeof (long),
        typeof (bool),
        typeof (float),
        typeof (double),
        typeof (byte),
        typeof (ushort),
        typeof (uint),
        typeof (ulong)
      }[idxOfBufferType(type)];
    }

    protected static int idxOfBufferType(DataType type)
    {
      // Only the listed buffer types round-trip. Any other DataType, such as DT_STR or DT_I4's
      // unsigned relatives not listed here, throws below.
      DataType[] typeMap =
      {
        DataType.DT_WSTR,
        DataType.DT_BYTES,
        DataType.DT_DBTIMESTAMP,
        DataType.DT_DBTIMESTAMPOFFSET,
        DataType.DT_DBTIME2,
        DataType.DT_NUMERIC,
        DataType.DT_GUID,
        DataType.DT_I1,
        DataType.DT_I2,
        DataType.DT_I4,
        DataType.DT_I8,
        DataType.DT_BOOL,
        DataType.DT_R4,
        DataType.DT_R8,
        DataType.DT_UI1,
        DataType.DT_UI2,
        DataType.DT_UI4,
        DataType.DT_UI8
      };

      for (int i = 0; i <= typeMap.Length - 1; i++)
      {
        if (typeMap[i] == type) return i;
      }

      throw new Exception("Unexpected column type");
    }

    /// <summary>
    /// Initializes the skin.
    /// </summary>
    private void InitSkin()
    {
        try
        {
          // Global 
          UserLookAndFeel.Default.SkinName = "Black";

          
          // Form Base
          SkinManager.EnableFormSkins();
          LookAndFeelHelper.ForceDefaultLookAndFeelChanged();
        }
        catch
        {
          // if the skinName is not found, it will error, so just pass it, not a  big deal
        }
      }
    #endregion

    #region ' Designer '

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && components != null)
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      this.PanelControl1 = new PanelControl();
      this.IconPictureBox = new PictureBox();
      this.TaskDescriptionLabel = new LabelControl();
      this.TaskNameLabel = new LabelControl();
      this.SpaceLabel = new LabelControl();
      this.HelpPanel = new FooterControl();
      ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).BeginInit();
      this.PanelControl1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.IconPictureBox)).BeginInit();
      this.SuspendLayout();
      // 
      // PanelControl1
      // 
      this.PanelControl1.Appearance.BackColor = Color.White;
      this.PanelControl1.Appearance.Options.UseBackColor = true;
      this.PanelControl1.BorderStyle = BorderStyles.NoBorder;
      this.PanelControl1.Controls.Add(this.IconPictureBox);
      this.PanelControl1.Controls.Add(this.TaskDescriptionLabel);
      this.PanelControl1.Controls.Add(this.TaskNameLabel);
      this.PanelControl1.Controls.Add(this.SpaceLabel);
      this.PanelControl1.Dock = DockStyle.Top;
      this.PanelControl1.Location = new Point(0, 0);
      this.PanelControl1.LookAndFeel.Style = LookAndFeelStyle.Flat;
      this.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = false;
      this.PanelControl1.Name = "PanelControl1";
      this.PanelControl1.Size = new Size(587, 59);
      this.PanelControl1.TabIndex = 1;
      // 
      // IconPictureBox
      // 
      this.IconPictureBox.Anchor = AnchorStyles.Top | AnchorStyles.Right;
      this.IconPictureBox.BackColor = Color.White;
      this.IconPictureBox.Location = new Point(533, 5);
      this.IconPictureBox.Name = "IconPictureBox";
      this.IconPictureBox.Size = new Size(50, 50);
      this.IconPictureBox.TabIndex = 21;
      this.IconPictureBox.TabStop = false;
      // 
      // TaskDescriptionLabel
      // 
      this.TaskDescriptionLabel.Location = new Point(37, 31);
      this.TaskDescriptionLabel.Name = "TaskDescriptionLabel";
      this.TaskDescriptionLabel.Size = new Size(209, 13);
      this.TaskDescriptionLabel.TabIndex = 16;
      this.TaskDescriptionLabel.Text = "Set the TaskDescription Property in MyBase";
      // 
      // TaskNameLabel
      // 
      this.TaskNameLabel.Appearance.Font = new Font("Tahoma", 8.25F, FontStyle.Bold);
      this.TaskNameLabel.Appearance.Options.UseFont = true;
      this.TaskNameLabel.Location = new Point(16, 12);
      this.TaskNameLabel.Name = "TaskNameLabel";
      this.TaskNameLabel.Size = new Size(216, 13);
      this.TaskNameLabel.TabIndex = 17;
      this.TaskNameLabel.Text = "Set the TaskName Property in MyBase";
      // 
      // SpaceLabel
      // 
      this.SpaceLabel.Location = new Point(577, 31);
      this.SpaceLabel.Name = "SpaceLabel";
      this.SpaceLabel.Size = new Size(6, 13);
      this.SpaceLabel.TabIndex = 18;
      this.SpaceLabel.Text = "  ";
      // 
      // HelpPanel
      // 
      this.HelpPanel.Dock = DockStyle.Bottom;
      this.HelpPanel.EditionLinkUrl = "http://www.vendor.example/pages/?id=taskfactory&ver=3.1.1.0";
      this.HelpPanel.HelpLinkURL = "";
      this.HelpPanel.Location = new Point(0, 464);
      this.HelpPanel.Name = "HelpPanel";
      this.HelpPanel.Size = new Size(587, 74);
      this.HelpPanel.TabIndex = 2;
      this.HelpPanel.UpgradeLinkUrl = "http://www.vendor.example/pages/?id=taskfactory-buy&ver=3.1.1.0";
      // 
      // BaseForm
      // 
      this.AutoScaleDimensions = new SizeF(6F, 13F);
      this.AutoScaleMode = AutoScaleMode.Font;
      this.ClientSize = new Size(587, 538);
      this.Controls.Add(this.HelpPanel);
      this.Controls.Add(this.PanelControl1);
      this.MinimumSize = new Size(400, 300);
      this.Name = "BaseForm";
      this.Text = "BaseForm";
      ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).EndInit();
      this.PanelControl1.ResumeLayout(false);
      this.PanelControl1.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.IconPictureBox)).EndInit();
      this.ResumeLayout(false);
    }

    #endregion
  }
}
