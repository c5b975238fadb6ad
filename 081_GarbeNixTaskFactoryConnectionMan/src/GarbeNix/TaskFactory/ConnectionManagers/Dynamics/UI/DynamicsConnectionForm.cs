/*
 * Edits the stored settings of a Dynamics CRM connection manager in a two-tab dialog, with one tab
 * for the connection and one for the proxy. The host calls Initialize with the connection manager
 * first. The Load handler then fills the version and server type lookups and copies the manager's
 * properties into the controls, with _isLoading set so the server-type handler leaves the URL
 * alone. Picking a version or server type presets the server URL for some combinations. Get
 * Organizations and Test Connection build a local DynamicsConnection from the controls and
 * connect, and failures go through one handler that may swap the error text for a URL hint. OK
 * validates, then writes the controls back to the manager's properties.
 */
using Microsoft.SqlServer.Dts.Runtime;
using DevExpress.XtraEditors;
using GarbeNix.TaskFactory.ConnectionManagers.UI;
using GarbeNix.TaskFactory.ConnectionManagers;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics.UI
{
    public class DynamicsConnectionForm : BaseForm
	{

		// Declare the constant for our error string
		// We use this when we're returned an error related to the root URL not being updated for the server and server type selected
		private const string ConnectionExceptionCheckServerUrlString = "Connection Failed. Please check the Server Url and try again.";

		/// <summary>
		/// Set by Initialize; Load reads it and OK writes to it. When it is null, Load leaves the
		/// controls at their designer defaults.
		/// </summary>
		private ConnectionManager _connectionManager;
		private Connections _connections;
		private IServiceProvider _serviceProvider;
		/// <summary>
		/// True only while the Load handler fills the controls; the server-type handler returns
		/// early during that time so loaded values are not replaced by preset hosts.
		/// </summary>
		private bool _isLoading = false;

		private System.ComponentModel.IContainer components;
		internal DevExpress.XtraEditors.SimpleButton CancelButton;
		internal DevExpress.XtraEditors.SimpleButton OkButton;
		internal DevExpress.XtraTab.XtraTabControl XtraTabControl1;
		internal DevExpress.XtraTab.XtraTabPage XtraTabPage1;
		internal DevExpress.XtraEditors.SimpleButton TestConnection;
		internal DevExpress.XtraEditors.LabelControl LabelControl5;
		internal DevExpress.XtraEditors.LabelControl LabelControl4;
		internal DevExpress.XtraEditors.TextEdit TimeoutTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl3;
		internal DevExpress.XtraEditors.TextEdit PasswordTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl2;
		internal DevExpress.XtraEditors.TextEdit UserNameTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl1;
		internal DevExpress.XtraEditors.TextEdit ServerURLTextbox;
		internal DevExpress.XtraTab.XtraTabPage XtraTabPage2;
		internal DevExpress.XtraEditors.LabelControl LabelControl7;
		internal DevExpress.XtraEditors.GroupControl ProxyGroupControl;
		internal DevExpress.XtraEditors.TextEdit ProxyPasswordTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl10;
		internal DevExpress.XtraEditors.TextEdit ProxyUsernameTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl11;
		internal DevExpress.XtraEditors.TextEdit ProxyPortTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl8;
		internal DevExpress.XtraEditors.TextEdit ProxyHostTextbox;
		internal DevExpress.XtraEditors.LabelControl LabelControl9;
		internal DevExpress.XtraEditors.CheckEdit UseProxyCheckbox;
		private DevExpress.XtraEditors.LookUpEdit ServerTypeLookupEdit;
		internal DevExpress.XtraEditors.LabelControl labelControl12;
		private DevExpress.XtraEditors.LookUpEdit VersionLookupEdit;
		internal DevExpress.XtraEditors.LabelControl labelControl6;
		internal DevExpress.XtraEditors.LabelControl labelControl13;
		internal DevExpress.XtraEditors.SimpleButton GetOrganizationsButton;
		private DevExpress.XtraEditors.ComboBoxEdit OrganizationCombobox;

		/// <summary>
		/// Only stores the references, so it must run before the form loads, since Load reads the
		/// connection manager kept here.
		/// </summary>
		public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider, Connections connections)
        {
			this._connectionManager = connectionManager;
			this._serviceProvider = serviceProvider;
			this._connections = connections;
		}

		private void LoadPropertiesFromConnectionManager()
        {
			if (this._connectionManager == null)
            {
				return;
            }

			// Both passwords come from methods on the inner DynamicsConnectionManager rather than
			// from the Properties collection that the other fields use.
			DynamicsConnectionManager cm = (DynamicsConnectionManager)this._connectionManager.InnerObject;
			ServerURLTextbox.Text = this._connectionManager.Properties["ServerHost"].GetValue(this._connectionManager).ToString();
			UserNameTextbox.Text = this._connectionManager.Properties["ServerUser"].GetValue(this._connectionManager).ToString();
			PasswordTextbox.Text = cm.GetServerPassword();

			// load organization list in a dropdown
			OrganizationCombobox.Properties.Items.Add(this._connectionManager.Properties["OrganizationName"].GetValue(this._connectionManager).ToString());
			// The list holds only the saved name until Get Organizations replaces it; selecting
			// index 0 shows that name in the box.
			OrganizationCombobox.SelectedIndex = 0;

			// Setting Checked raises CheckedChanged, which enables the proxy group when the saved
			// value is true.
			UseProxyCheckbox.Checked = Convert.ToBoolean(this._connectionManager.Properties["UseProxy"].GetValue(this._connectionManager));
			TimeoutTextbox.Text = this._connectionManager.Properties["ServerTimeout"].GetValue(this._connectionManager).ToString();
			ProxyHostTextbox.Text = this._connectionManager.Properties["ProxyHost"].GetValue(this._connectionManager).ToString();
			ProxyPortTextbox.Text = this._connectionManager.Properties["ProxyPort"].GetValue(this._connectionManager).ToString();
			ProxyUsernameTextbox.Text = this._connectionManager.Properties["ProxyUser"].GetValue(this._connectionManager).ToString();
			ProxyPasswordTextbox.Text = cm.GetProxyPassword();

			// ServerType is assigned before CRMVersion; while _isLoading is set, the server-type
			// handler ignores this change.
			ServerTypeLookupEdit.EditValue = (DynamicsConnection.ServerTypeEnum)this._connectionManager.Properties["ServerType"].GetValue(this._connectionManager);
			VersionLookupEdit.EditValue = (DynamicsConnection.VersionEnum)this._connectionManager.Properties["CRMVersion"].GetValue(this._connectionManager);
        }

		private string _connectionName = string.Empty;
		
		public DynamicsConnectionForm()
		{
			try
			{
				// Skin setup sits in a try with an empty catch so that a skinning failure still
				// lets InitializeComponent build the controls.
				DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black";
				DevExpress.Skins.SkinManager.EnableFormSkins();
				DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged();
			}
			catch
			{ 

            }

			InitializeComponent();
		}

		private void DynamicsConnectionForm_Load(object sender, EventArgs e)
		{
			try
			{
				// The flag is raised before the lookups are filled and cleared in finally, so even
				// a failed load leaves the URL presets active afterwards.
				_isLoading = true;
				this.LoadEnumIntoLookupEdit(VersionLookupEdit, typeof(DynamicsConnection.VersionEnum), "Select CRM Version");
				this.LoadEnumIntoLookupEdit(ServerTypeLookupEdit, typeof(DynamicsConnection.ServerTypeEnum), "Select Server Type");
				this.LoadPropertiesFromConnectionManager();
			}
			catch (Exception ex)
            {
				// Any exception while loading is shown as a message; controls filled before it
				// keep their values.
				System.Windows.Forms.MessageBox.Show(ex.Message);
            }
			finally
			{
				_isLoading = false;
			}
		}

		private void VersionLookupEdit_EditValueChanged(object sender, EventArgs e)
		{
			DynamicsConnection.VersionEnum version = (DynamicsConnection.VersionEnum)VersionLookupEdit.EditValue;
			// Read as nullable so that, with no server type chosen yet, the Live comparisons below
			// are simply false.
			DynamicsConnection.ServerTypeEnum? serverType = (DynamicsConnection.ServerTypeEnum?)ServerTypeLookupEdit.EditValue;
			switch (version)
			{
				case DynamicsConnection.VersionEnum.Crm4:
                    {
						// The Crm4 branch reloads the server type list with the extra arguments
						// { 3 } and true; the newer versions pass null and true.
						LoadEnumIntoLookupEdit(ServerTypeLookupEdit, typeof(DynamicsConnection.ServerTypeEnum), "Select Server Type", new int[] { 3 }, true);
						// Example: choosing Crm4 while the server type is Live sets the URL to
						// crm.dynamics.com; with any other server type the URL is left as typed.
						if (serverType == DynamicsConnection.ServerTypeEnum.Live)
						{
							ServerURLTextbox.Text = "crm.dynamics.com";
						}
						break;
					}

				case DynamicsConnection.VersionEnum.Crm2015:
                case DynamicsConnection.VersionEnum.Crm2016:
                case DynamicsConnection.VersionEnum.Crm2013:
                case DynamicsConnection.VersionEnum.Crm2011:
                    {
						LoadEnumIntoLookupEdit(ServerTypeLookupEdit, typeof(DynamicsConnection.ServerTypeEnum), "Select Server Type", null, true);
						if (serverType == DynamicsConnection.ServerTypeEnum.Live)
						{
							// the developer plan uses dev.crm.dynamics.com for these versions so update the URL accordingly
							ServerURLTextbox.Text = "dev.crm.dynamics.com";
						}
						break;
                    }
				// Other versions reload nothing and leave the URL unchanged.
				default:
					break;
            }
        }

		private void GetOrganizationsButton_Click(object sender, EventArgs e)
		{
			try
			{
				// Cleared first so the list shows only this fetch; if connecting fails it stays
				// empty.
				this.OrganizationCombobox.Properties.Items.Clear();
				// No organization name is set on this connection, unlike Test Connection.
				DynamicsConnection connection = GetBaseConnection();
				connection.Connect();
				foreach (string organization in connection.GetOrganizations())
				{
					this.OrganizationCombobox.Properties.Items.Add(organization);
				}
				// The first entry is selected only when at least one name came back, which puts a
				// name in the box for OK's validation.
				if (this.OrganizationCombobox.Properties.Items.Count > 0)
				{
					OrganizationCombobox.SelectedIndex = 0;
				}
			}
			catch (Exception ex)
			{
				HandleConnectionException(ex);
			}
		}

		/// <summary>
		/// Builds an unsaved connection from the current control values. With either lookup empty,
		/// the cast of EditValue to the enum type throws and the calling handler's catch reports
		/// it.
		/// </summary>
		private DynamicsConnection GetBaseConnection()
        {
			DynamicsConnection crmConnection = new DynamicsConnection()
			{
				ServerHost = this.ServerURLTextbox.Text,
				ServerUser = this.UserNameTextbox.Text,
				ServerPassword = this.PasswordTextbox.Text,
				ServerType = (DynamicsConnection.ServerTypeEnum)this.ServerTypeLookupEdit.EditValue,
				CRMVersion = (DynamicsConnection.VersionEnum)this.VersionLookupEdit.EditValue,
			};

			// Proxy fields are copied only when the box is checked; then an empty or non-numeric
			// port makes Convert.ToInt32 throw, which the caller reports through
			// HandleConnectionException.
			if (this.UseProxyCheckbox.Checked)
			{
				crmConnection.ProxyHost = this.ProxyHostTextbox.Text;
				crmConnection.ProxyPassword = this.ProxyPasswordTextbox.Text;
				crmConnection.ProxyPort = Convert.ToInt32(this.ProxyPortTextbox.Text);
				crmConnection.ProxyUser = this.ProxyUsernameTextbox.Text;
			}
			return crmConnection;
		}

		private void TestConnection_Click(object sender, EventArgs e)
		{
			try
			{
				DynamicsConnection crmConnection = GetBaseConnection();
				// The organization text is used as typed or selected, so a name not in the list is
				// still tried.
				crmConnection.OrganizationName = this.OrganizationCombobox.Text;
				crmConnection.Connect();
				MessageBox.Show("Connection Succeeded.");
			}
			catch (Exception ex)
			{
				HandleConnectionException(ex);
			}
		}

		private void OkButton_Click(object sender, EventArgs e)
		{
			try
			{
				// An empty string means every check passed; otherwise the joined messages are
				// shown and nothing is saved.
				string validationMessage = ValidateForm();
				if (!string.IsNullOrEmpty(validationMessage))
                {
					MessageBox.Show(validationMessage);
					return;
                }

				_connectionManager.Properties["ServerHost"].SetValue(_connectionManager, this.ServerURLTextbox.Text);
				_connectionManager.Properties["ServerUser"].SetValue(_connectionManager, this.UserNameTextbox.Text);
				_connectionManager.Properties["ServerPassword"].SetValue(_connectionManager, this.PasswordTextbox.Text);
				_connectionManager.Properties["OrganizationName"].SetValue(_connectionManager, this.OrganizationCombobox.Text);
				// A non-numeric timeout makes Convert.ToInt32 throw; the catch below shows the
				// message and DialogResult stays unset, so the dialog remains open.
				_connectionManager.Properties["ServerTimeout"].SetValue(_connectionManager, Convert.ToInt32(TimeoutTextbox.Text));
				_connectionManager.Properties["UseProxy"].SetValue(_connectionManager, this.UseProxyCheckbox.Checked);

				// Proxy fields are saved whether or not UseProxy is checked, so values typed
				// earlier are stored even with the proxy off.
				_connectionManager.Properties["ProxyHost"].SetValue(_connectionManager, this.ProxyHostTextbox.Text);
				// Blank or whitespace port text is saved as 0 instead of failing the conversion.
				_connectionManager.Properties["ProxyPort"].SetValue(_connectionManager, this.ProxyPortTextbox.Text.Trim().Length > 0 ? Convert.ToInt32(this.ProxyPortTextbox.Text) : 0);
				_connectionManager.Properties["ProxyUser"].SetValue(_connectionManager, this.ProxyUsernameTextbox.Text);
				_connectionManager.Properties["ProxyPassword"].SetValue(_connectionManager, this.ProxyPasswordTextbox.Text);
				_connectionManager.Properties["ServerType"].SetValue(_connectionManager, (DynamicsConnection.ServerTypeEnum)this.ServerTypeLookupEdit.EditValue);
				_connectionManager.Properties["CRMVersion"].SetValue(_connectionManager, (DynamicsConnection.VersionEnum)this.VersionLookupEdit.EditValue);
			
				// Setting DialogResult closes the modal dialog with OK; the Cancel button closes
				// it through its designer-set DialogResult without saving.
				this.DialogResult = DialogResult.OK;

			}
			catch (Exception ex)
			{
				System.Windows.Forms.MessageBox.Show("Could not save connection properties. Error was '" + ex.Message + "'");
			}
			
		}

		private string ValidateForm()
		{
			// Each failed check appends one line. For example, no server type and an empty URL
			// give "Please select a server type.\n" followed by "Please enter a server url.\n".
			string results = string.Empty;
			if (this.ServerTypeLookupEdit.EditValue == null)
			{
				results = "Please select a server type.\n";
			}
			if (this.VersionLookupEdit.EditValue == null)
			{
				results += "Please select a server version.\n";
			}
			if (string.IsNullOrEmpty(this.ServerURLTextbox.Text))
			{
				results += "Please enter a server url.\n";
			}
			// Uses the combobox text, so a typed organization name passes as well as a picked one.
			if (string.IsNullOrEmpty(this.OrganizationCombobox.Text))
			{
				results += "Please enter or select an Organization.\n";
			}
			return results;
		}

		private void ServerTypeLookupEdit_EditValueChanged(object sender, EventArgs e)
		{
			// Returning here keeps Load's assignment of the saved server type from overwriting the
			// saved URL.
			if (this._isLoading)
			{
				return;
			}
			// Preset hosts for the newer versions: the Live server type gets
			// "dev.crm.dynamics.com" and Office365 gets "disco.crm.dynamics.com". Other
			// server types leave the URL as typed.
			DynamicsConnection.ServerTypeEnum serverType = (DynamicsConnection.ServerTypeEnum)ServerTypeLookupEdit.EditValue;
			DynamicsConnection.VersionEnum? version = (DynamicsConnection.VersionEnum?)VersionLookupEdit.EditValue;
			// A null version, meaning none chosen yet, matches no case and leaves the URL alone.
			switch (version)
			{
                case DynamicsConnection.VersionEnum.Crm2013:
                case DynamicsConnection.VersionEnum.Crm2015:
                case DynamicsConnection.VersionEnum.Crm2016:
                case DynamicsConnection.VersionEnum.Crm2011:
                    {
						if (serverType == DynamicsConnection.ServerTypeEnum.Live)
						{
							ServerURLTextbox.Text = "dev.crm.dynamics.com";
						}
						else if (serverType == DynamicsConnection.ServerTypeEnum.Office365)
						{
							ServerURLTextbox.Text = "disco.crm.dynamics.com";
						}
						break;
					}
				case DynamicsConnection.VersionEnum.Crm4:
					{
						// Re-reads the same EditValue already held in serverType.
						DynamicsConnection.ServerTypeEnum newServerType = (DynamicsConnection.ServerTypeEnum)ServerTypeLookupEdit.EditValue;
						if (newServerType == DynamicsConnection.ServerTypeEnum.Live)
						{
							ServerURLTextbox.Text = "crm.dynamics.com";
						}
						break;
					}
				default:
					{
						break;
					}
			}
		}

		private void UseProxyCheckbox_CheckedChanged(object sender, EventArgs e)
		{

			// The as cast gives null for a sender of another type, in which case the group is left
			// as is.
			CheckEdit checkbox = sender as CheckEdit;
			if (checkbox == null)
			{
				return;
			}
			// The group starts disabled in the designer, so proxy fields are editable only while
			// the box is checked.
			ProxyGroupControl.Enabled = checkbox.Checked;
		}

		private void HandleConnectionException(Exception exception)
		{
			string errorMessage = string.Empty;
			// Nullable so that an unset server type counts as different from Live and Office365 in
			// the checks below.
			DynamicsConnection.ServerTypeEnum? serverType = (DynamicsConnection.ServerTypeEnum?)ServerTypeLookupEdit.EditValue;
			// A null version matches no case, so the raw exception message is shown.
			switch ((DynamicsConnection.VersionEnum?)VersionLookupEdit.EditValue)
			{
				case DynamicsConnection.VersionEnum.Crm4:
					{
						// For Crm4, "crm.dynamics.com" is the host preset for the Live
						// server type. If that host is left in place with another server type, a
						// hint to check the URL replaces the raw error.
						if (ServerURLTextbox.Text.Trim() == "crm.dynamics.com" && serverType != DynamicsConnection.ServerTypeEnum.Live)
						{
							errorMessage = ConnectionExceptionCheckServerUrlString;
						}

						break;
					}
				case DynamicsConnection.VersionEnum.Crm2015:
				case DynamicsConnection.VersionEnum.Crm2016:
				case DynamicsConnection.VersionEnum.Crm2013:
				case DynamicsConnection.VersionEnum.Crm2011:
                    {
						// Same rule for the newer versions, with two preset hosts. For example,
						// with version Crm2016, URL "dev.crm.dynamics.com" and server type
						// Office365, the URL hint is shown instead of the exception text.
						// Surrounding spaces in the URL are ignored by Trim.
						if ((ServerURLTextbox.Text.Trim() == "dev.crm.dynamics.com" && serverType != DynamicsConnection.ServerTypeEnum.Live)
							|| (ServerURLTextbox.Text.Trim() == "disco.crm.dynamics.com" && serverType != DynamicsConnection.ServerTypeEnum.Office365))
						{
							errorMessage = ConnectionExceptionCheckServerUrlString;
						}
						break;
                    }
            }
			// When no URL hint applied, the exception's own message is shown.
			if (string.IsNullOrEmpty(errorMessage))
			{
				errorMessage = exception.Message;
			}

			MessageBox.Show(errorMessage);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Disposes the designer's component container only on explicit disposal, not when
			// called from a finalizer.
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DynamicsConnectionForm));
			this.CancelButton = new DevExpress.XtraEditors.SimpleButton();
			this.OkButton = new DevExpress.XtraEditors.SimpleButton();
			this.XtraTabControl1 = new DevExpress.XtraTab.XtraTabControl();
			this.XtraTabPage1 = new DevExpress.XtraTab.XtraTabPage();
			this.OrganizationCombobox = new DevExpress.XtraEditors.ComboBoxEdit();
			this.GetOrganizationsButton = new DevExpress.XtraEditors.SimpleButton();
			this.labelControl13 = new DevExpress.XtraEditors.LabelControl();
			this.ServerTypeLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
			this.labelControl12 = new DevExpress.XtraEditors.LabelControl();
			this.VersionLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
			this.labelControl6 = new DevExpress.XtraEditors.LabelControl();
			this.TestConnection = new DevExpress.XtraEditors.SimpleButton();
			this.LabelControl5 = new DevExpress.XtraEditors.LabelControl();
			this.LabelControl4 = new DevExpress.XtraEditors.LabelControl();
			this.TimeoutTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl3 = new DevExpress.XtraEditors.LabelControl();
			this.PasswordTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl2 = new DevExpress.XtraEditors.LabelControl();
			this.UserNameTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl1 = new DevExpress.XtraEditors.LabelControl();
			this.ServerURLTextbox = new DevExpress.XtraEditors.TextEdit();
			this.XtraTabPage2 = new DevExpress.XtraTab.XtraTabPage();
			this.LabelControl7 = new DevExpress.XtraEditors.LabelControl();
			this.ProxyGroupControl = new DevExpress.XtraEditors.GroupControl();
			this.ProxyPasswordTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl10 = new DevExpress.XtraEditors.LabelControl();
			this.ProxyUsernameTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl11 = new DevExpress.XtraEditors.LabelControl();
			this.ProxyPortTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl8 = new DevExpress.XtraEditors.LabelControl();
			this.ProxyHostTextbox = new DevExpress.XtraEditors.TextEdit();
			this.LabelControl9 = new DevExpress.XtraEditors.LabelControl();
			this.UseProxyCheckbox = new DevExpress.XtraEditors.CheckEdit();
			((System.ComponentModel.ISupportInitialize)(this.XtraTabControl1)).BeginInit();
			this.XtraTabControl1.SuspendLayout();
			this.XtraTabPage1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.OrganizationCombobox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ServerTypeLookupEdit.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.VersionLookupEdit.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.TimeoutTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PasswordTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.UserNameTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ServerURLTextbox.Properties)).BeginInit();
			this.XtraTabPage2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.ProxyGroupControl)).BeginInit();
			this.ProxyGroupControl.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.ProxyPasswordTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ProxyUsernameTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ProxyPortTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ProxyHostTextbox.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.UseProxyCheckbox.Properties)).BeginInit();
			this.SuspendLayout();
			// 
			// CancelButton
			// 
			this.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CancelButton.Location = new System.Drawing.Point(350, 210);
			this.CancelButton.Name = "CancelButton";
			this.CancelButton.Size = new System.Drawing.Size(75, 23);
			this.CancelButton.TabIndex = 2;
			this.CancelButton.Text = "&Cancel";
			// 
			// OkButton
			// 
			this.OkButton.Location = new System.Drawing.Point(269, 210);
			this.OkButton.Name = "OkButton";
			this.OkButton.Size = new System.Drawing.Size(75, 23);
			this.OkButton.TabIndex = 1;
			this.OkButton.Text = "&OK";
			this.OkButton.Click += new System.EventHandler(this.OkButton_Click);
			// 
			// XtraTabControl1
			// 
			this.XtraTabControl1.Location = new System.Drawing.Point(12, 12);
			this.XtraTabControl1.Name = "XtraTabControl1";
			this.XtraTabControl1.SelectedTabPage = this.XtraTabPage1;
			this.XtraTabControl1.Size = new System.Drawing.Size(417, 192);
			this.XtraTabControl1.TabIndex = 0;
			this.XtraTabControl1.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] {
            this.XtraTabPage1,
            this.XtraTabPage2});
			// 
			// XtraTabPage1
			// 
			this.XtraTabPage1.Controls.Add(this.OrganizationCombobox);
			this.XtraTabPage1.Controls.Add(this.GetOrganizationsButton);
			this.XtraTabPage1.Controls.Add(this.labelControl13);
			this.XtraTabPage1.Controls.Add(this.ServerTypeLookupEdit);
			this.XtraTabPage1.Controls.Add(this.labelControl12);
			this.XtraTabPage1.Controls.Add(this.VersionLookupEdit);
			this.XtraTabPage1.Controls.Add(this.labelControl6);
			this.XtraTabPage1.Controls.Add(this.TestConnection);
			this.XtraTabPage1.Controls.Add(this.LabelControl5);
			this.XtraTabPage1.Controls.Add(this.LabelControl4);
			this.XtraTabPage1.Controls.Add(this.TimeoutTextbox);
			this.XtraTabPage1.Controls.Add(this.LabelControl3);
			this.XtraTabPage1.Controls.Add(this.PasswordTextbox);
			this.XtraTabPage1.Controls.Add(this.LabelControl2);
			this.XtraTabPage1.Controls.Add(this.UserNameTextbox);
			this.XtraTabPage1.Controls.Add(this.LabelControl1);
			this.XtraTabPage1.Controls.Add(this.ServerURLTextbox);
			this.XtraTabPage1.Name = "XtraTabPage1";
			this.XtraTabPage1.Size = new System.Drawing.Size(410, 164);
			this.XtraTabPage1.Text = "Connection Settings";
			// 
			// OrganizationCombobox
			// 
			this.OrganizationCombobox.Location = new System.Drawing.Point(80, 107);
			this.OrganizationCombobox.Name = "OrganizationCombobox";
			this.OrganizationCombobox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
			this.OrganizationCombobox.Size = new System.Drawing.Size(218, 20);
			this.OrganizationCombobox.TabIndex = 11;
			// 
			// GetOrganizationsButton
			// 
			this.GetOrganizationsButton.Location = new System.Drawing.Point(304, 107);
			this.GetOrganizationsButton.Name = "GetOrganizationsButton";
			this.GetOrganizationsButton.Size = new System.Drawing.Size(103, 20);
			this.GetOrganizationsButton.TabIndex = 12;
			this.GetOrganizationsButton.Text = "&Get Organizations";
			this.GetOrganizationsButton.Click += new System.EventHandler(this.GetOrganizationsButton_Click);
			// 
			// labelControl13
			// 
			this.labelControl13.Location = new System.Drawing.Point(3, 110);
			this.labelControl13.Name = "labelControl13";
			this.labelControl13.Size = new System.Drawing.Size(65, 13);
			this.labelControl13.TabIndex = 10;
			this.labelControl13.Text = "Organization:";
			// 
			// ServerTypeLookupEdit
			// 
			this.ServerTypeLookupEdit.Location = new System.Drawing.Point(274, 3);
			this.ServerTypeLookupEdit.Name = "ServerTypeLookupEdit";
			this.ServerTypeLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
			this.ServerTypeLookupEdit.Properties.NullText = "";
			this.ServerTypeLookupEdit.Size = new System.Drawing.Size(133, 20);
			this.ServerTypeLookupEdit.TabIndex = 3;
			this.ServerTypeLookupEdit.EditValueChanged += new System.EventHandler(this.ServerTypeLookupEdit_EditValueChanged);
			// 
			// labelControl12
			// 
			this.labelControl12.Location = new System.Drawing.Point(205, 6);
			this.labelControl12.Name = "labelControl12";
			this.labelControl12.Size = new System.Drawing.Size(63, 13);
			this.labelControl12.TabIndex = 2;
			this.labelControl12.Text = "Server Type:";
			// 
			// VersionLookupEdit
			// 
			this.VersionLookupEdit.Location = new System.Drawing.Point(80, 3);
			this.VersionLookupEdit.Name = "VersionLookupEdit";
			this.VersionLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
			this.VersionLookupEdit.Properties.NullText = "";
			this.VersionLookupEdit.Size = new System.Drawing.Size(110, 20);
			this.VersionLookupEdit.TabIndex = 1;
			this.VersionLookupEdit.EditValueChanged += new System.EventHandler(this.VersionLookupEdit_EditValueChanged);
			// 
			// labelControl6
			// 
			this.labelControl6.Location = new System.Drawing.Point(3, 6);
			this.labelControl6.Name = "labelControl6";
			this.labelControl6.Size = new System.Drawing.Size(39, 13);
			this.labelControl6.TabIndex = 0;
			this.labelControl6.Text = "Version:";
			// 
			// TestConnection
			// 
			this.TestConnection.Location = new System.Drawing.Point(159, 133);
			this.TestConnection.Name = "TestConnection";
			this.TestConnection.Size = new System.Drawing.Size(248, 23);
			this.TestConnection.TabIndex = 13;
			this.TestConnection.Text = "&Test Connection";
			this.TestConnection.Click += new System.EventHandler(this.TestConnection_Click);
			// 
			// LabelControl5
			// 
			this.LabelControl5.Location = new System.Drawing.Point(114, 136);
			this.LabelControl5.Name = "LabelControl5";
			this.LabelControl5.Size = new System.Drawing.Size(39, 13);
			this.LabelControl5.TabIndex = 8;
			this.LabelControl5.Text = "seconds";
			// 
			// LabelControl4
			// 
			this.LabelControl4.Location = new System.Drawing.Point(3, 136);
			this.LabelControl4.Name = "LabelControl4";
			this.LabelControl4.Size = new System.Drawing.Size(42, 13);
			this.LabelControl4.TabIndex = 7;
			this.LabelControl4.Text = "Timeout:";
			// 
			// TimeoutTextbox
			// 
			this.TimeoutTextbox.EditValue = "60";
			this.TimeoutTextbox.Location = new System.Drawing.Point(80, 133);
			this.TimeoutTextbox.Name = "TimeoutTextbox";
			this.TimeoutTextbox.Size = new System.Drawing.Size(28, 20);
			this.TimeoutTextbox.TabIndex = 6;
			// 
			// LabelControl3
			// 
			this.LabelControl3.Location = new System.Drawing.Point(3, 84);
			this.LabelControl3.Name = "LabelControl3";
			this.LabelControl3.Size = new System.Drawing.Size(50, 13);
			this.LabelControl3.TabIndex = 8;
			this.LabelControl3.Text = "Password:";
			// 
			// PasswordTextbox
			// 
			this.PasswordTextbox.EditValue = "";
			this.PasswordTextbox.Location = new System.Drawing.Point(80, 81);
			this.PasswordTextbox.Name = "PasswordTextbox";
			this.PasswordTextbox.Properties.PasswordChar = '*';
			this.PasswordTextbox.Size = new System.Drawing.Size(327, 20);
			this.PasswordTextbox.TabIndex = 9;
			// 
			// LabelControl2
			// 
			this.LabelControl2.Location = new System.Drawing.Point(3, 58);
			this.LabelControl2.Name = "LabelControl2";
			this.LabelControl2.Size = new System.Drawing.Size(56, 13);
			this.LabelControl2.TabIndex = 6;
			this.LabelControl2.Text = "User Name:";
			// 
			// UserNameTextbox
			// 
			this.UserNameTextbox.EditValue = "";
			this.UserNameTextbox.Location = new System.Drawing.Point(80, 55);
			this.UserNameTextbox.Name = "UserNameTextbox";
			this.UserNameTextbox.Size = new System.Drawing.Size(327, 20);
			this.UserNameTextbox.TabIndex = 7;
			// 
			// LabelControl1
			// 
			this.LabelControl1.Location = new System.Drawing.Point(3, 32);
			this.LabelControl1.Name = "LabelControl1";
			this.LabelControl1.Size = new System.Drawing.Size(58, 13);
			this.LabelControl1.TabIndex = 4;
			this.LabelControl1.Text = "Server URL:";
			// 
			// ServerURLTextbox
			// 
			this.ServerURLTextbox.EditValue = "";
			this.ServerURLTextbox.Location = new System.Drawing.Point(80, 29);
			this.ServerURLTextbox.Name = "ServerURLTextbox";
			this.ServerURLTextbox.Size = new System.Drawing.Size(327, 20);
			this.ServerURLTextbox.TabIndex = 5;
			// 
			// XtraTabPage2
			// 
			this.XtraTabPage2.Controls.Add(this.LabelControl7);
			this.XtraTabPage2.Controls.Add(this.ProxyGroupControl);
			this.XtraTabPage2.Controls.Add(this.UseProxyCheckbox);
			this.XtraTabPage2.Name = "XtraTabPage2";
			this.XtraTabPage2.Size = new System.Drawing.Size(410, 164);
			this.XtraTabPage2.Text = "Proxy Settings";
			// 
			// LabelControl7
			// 
			this.LabelControl7.Location = new System.Drawing.Point(3, 3);
			this.LabelControl7.Name = "LabelControl7";
			this.LabelControl7.Size = new System.Drawing.Size(53, 13);
			this.LabelControl7.TabIndex = 8;
			this.LabelControl7.Text = "Use Proxy:";
			// 
			// ProxyGroupControl
			// 
			this.ProxyGroupControl.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
			this.ProxyGroupControl.Controls.Add(this.ProxyPasswordTextbox);
			this.ProxyGroupControl.Controls.Add(this.LabelControl10);
			this.ProxyGroupControl.Controls.Add(this.ProxyUsernameTextbox);
			this.ProxyGroupControl.Controls.Add(this.LabelControl11);
			this.ProxyGroupControl.Controls.Add(this.ProxyPortTextbox);
			this.ProxyGroupControl.Controls.Add(this.LabelControl8);
			this.ProxyGroupControl.Controls.Add(this.ProxyHostTextbox);
			this.ProxyGroupControl.Controls.Add(this.LabelControl9);
			this.ProxyGroupControl.Enabled = false;
			this.ProxyGroupControl.Location = new System.Drawing.Point(1, 20);
			this.ProxyGroupControl.Name = "ProxyGroupControl";
			this.ProxyGroupControl.Size = new System.Drawing.Size(406, 143);
			this.ProxyGroupControl.TabIndex = 10;
			this.ProxyGroupControl.Text = "Proxy Information";
			// 
			// ProxyPasswordTextbox
			// 
			this.ProxyPasswordTextbox.Location = new System.Drawing.Point(95, 77);
			this.ProxyPasswordTextbox.Name = "ProxyPasswordTextbox";
			this.ProxyPasswordTextbox.Properties.PasswordChar = '*';
			this.ProxyPasswordTextbox.Size = new System.Drawing.Size(225, 20);
			this.ProxyPasswordTextbox.TabIndex = 7;
			// 
			// LabelControl10
			// 
			this.LabelControl10.Location = new System.Drawing.Point(5, 80);
			this.LabelControl10.Name = "LabelControl10";
			this.LabelControl10.Size = new System.Drawing.Size(50, 13);
			this.LabelControl10.TabIndex = 6;
			this.LabelControl10.Text = "Password:";
			// 
			// ProxyUsernameTextbox
			// 
			this.ProxyUsernameTextbox.Location = new System.Drawing.Point(95, 51);
			this.ProxyUsernameTextbox.Name = "ProxyUsernameTextbox";
			this.ProxyUsernameTextbox.Size = new System.Drawing.Size(225, 20);
			this.ProxyUsernameTextbox.TabIndex = 5;
			// 
			// LabelControl11
			// 
			this.LabelControl11.Location = new System.Drawing.Point(5, 54);
			this.LabelControl11.Name = "LabelControl11";
			this.LabelControl11.Size = new System.Drawing.Size(55, 13);
			this.LabelControl11.TabIndex = 4;
			this.LabelControl11.Text = "User name:";
			// 
			// ProxyPortTextbox
			// 
			this.ProxyPortTextbox.Location = new System.Drawing.Point(359, 25);
			this.ProxyPortTextbox.Name = "ProxyPortTextbox";
			this.ProxyPortTextbox.Size = new System.Drawing.Size(39, 20);
			this.ProxyPortTextbox.TabIndex = 19;
			// 
			// LabelControl8
			// 
			this.LabelControl8.Location = new System.Drawing.Point(326, 28);
			this.LabelControl8.Name = "LabelControl8";
			this.LabelControl8.Size = new System.Drawing.Size(24, 13);
			this.LabelControl8.TabIndex = 18;
			this.LabelControl8.Text = "Port:";
			// 
			// ProxyHostTextbox
			// 
			this.ProxyHostTextbox.Location = new System.Drawing.Point(95, 25);
			this.ProxyHostTextbox.Name = "ProxyHostTextbox";
			this.ProxyHostTextbox.Size = new System.Drawing.Size(225, 20);
			this.ProxyHostTextbox.TabIndex = 3;
			// 
			// LabelControl9
			// 
			this.LabelControl9.Location = new System.Drawing.Point(5, 28);
			this.LabelControl9.Name = "LabelControl9";
			this.LabelControl9.Size = new System.Drawing.Size(26, 13);
			this.LabelControl9.TabIndex = 2;
			this.LabelControl9.Text = "Host:";
			// 
			// UseProxyCheckbox
			// 
			this.UseProxyCheckbox.Location = new System.Drawing.Point(94, 0);
			this.UseProxyCheckbox.Name = "UseProxyCheckbox";
			this.UseProxyCheckbox.Properties.Caption = "";
			this.UseProxyCheckbox.Size = new System.Drawing.Size(75, 18);
			this.UseProxyCheckbox.TabIndex = 9;
			this.UseProxyCheckbox.CheckedChanged += new System.EventHandler(this.UseProxyCheckbox_CheckedChanged);
			// 
			// DynamicsConnectionForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(437, 240);
			this.Controls.Add(this.CancelButton);
			this.Controls.Add(this.OkButton);
			this.Controls.Add(this.XtraTabControl1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.Name = "DynamicsConnectionForm";
			this.Text = "TF Dynamics CRM Connection Manager";
			this.Load += new System.EventHandler(this.DynamicsConnectionForm_Load);
			((System.ComponentModel.ISupportInitialize)(this.XtraTabControl1)).EndInit();
			this.XtraTabControl1.ResumeLayout(false);
			this.XtraTabPage1.ResumeLayout(false);
			this.XtraTabPage1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.OrganizationCombobox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ServerTypeLookupEdit.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.VersionLookupEdit.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.TimeoutTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PasswordTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.UserNameTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ServerURLTextbox.Properties)).EndInit();
			this.XtraTabPage2.ResumeLayout(false);
			this.XtraTabPage2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.ProxyGroupControl)).EndInit();
			this.ProxyGroupControl.ResumeLayout(false);
			this.ProxyGroupControl.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.ProxyPasswordTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ProxyUsernameTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ProxyPortTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ProxyHostTextbox.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.UseProxyCheckbox.Properties)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}

}
