/*
 * Edits the settings of an SSIS connection manager for SharePoint documents in a modal dialog. The
 * host must call Initialize before the dialog is shown, because the Load handler fills the
 * deployment lookup and copies each stored property into the controls. Test Connection builds a
 * separate SharePointConnection from the current control values and stores nothing. OK first
 * collects validation messages, then asks for confirmation when an Online address lacks "https",
 * and only then writes every control back to the connection manager and closes the dialog with an
 * OK result.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.Sharepoint;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
	public partial class SharepointDocumentsConnectionForm : BaseForm
	{
		public SharepointDocumentsConnectionForm()
		{

			InitializeComponent();

		}

		/// <summary>
		/// Set by Initialize and read by both the load and save methods, so it must be set before
		/// Load fires.
		/// </summary>
		private Microsoft.SqlServer.Dts.Runtime.ConnectionManager mConnectionManager;
		private Microsoft.SqlServer.Dts.Runtime.Connections mConnections;
		private IServiceProvider mServiceProvider;
		/// <summary>
		/// Returned by Connection; Test Connection uses its own new instance instead of this one.
		/// </summary>
		private SharePointConnection mConnection = new SharePointConnection();

		private string mConnectionName = string.Empty;

		#region Properties

		public SharePointConnection Connection
		{
			get
			{
				return mConnection;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Only stores the references; nothing is read until the Load event.
		/// </summary>
		public void Initialize(Microsoft.SqlServer.Dts.Runtime.ConnectionManager connectionManager, IServiceProvider serviceProvider, Microsoft.SqlServer.Dts.Runtime.Connections connections)
		{
			mConnectionManager = connectionManager;
			mServiceProvider = serviceProvider;
			mConnections = connections;

		}

		/// <summary>
		/// Writes all fields, proxy ones included, even when the proxy box is unchecked. A timeout
		/// that is not an integer makes Convert.ToInt32 throw, and OkButton_Click's catch reports
		/// it without closing the dialog.
		/// </summary>
		private void SavePropertiesToConnectionManager()
		{

			ConnectionManager myConnection = mConnectionManager;
			myConnection.Properties["Username"].SetValue(mConnectionManager, UserNameTextbox.Text);
			myConnection.Properties["Password"].SetValue(mConnectionManager, PasswordTextbox.Text);
			myConnection.Properties["Timeout"].SetValue(mConnectionManager, Convert.ToInt32(TimeoutTextbox.Text));

			myConnection.Properties["UseProxy"].SetValue(mConnectionManager, UseProxyCheckbox.Checked);
			myConnection.Properties["ProxyHost"].SetValue(mConnectionManager, ProxyHostTextbox.Text);
			myConnection.Properties["ProxyUserName"].SetValue(mConnectionManager, ProxyUsernameTextbox.Text);
			myConnection.Properties["ProxyPassword"].SetValue(mConnectionManager, ProxyPasswordTextbox.Text);
			myConnection.Properties["ServerURL"].SetValue(mConnectionManager, ServerURLTextbox.Text);
			// Stores the first-column value of the selected lookup row rather than the row's
			// display text.
			myConnection.Properties["DeploymentType"].SetValue(mConnectionManager, DeploymentTypeLookupEdit.GetColumnValue(DeploymentTypeLookupEdit.Properties.Columns[0]));

			// Set up the port
			int i = 0;
			// An empty or non-numeric port is stored as 0; for example "abc" gives 0 and " 8080 "
			// gives 8080, since both parse calls accept surrounding whitespace.
			if (ProxyPortTextbox.Text.Trim().Length > 0 && int.TryParse(ProxyPortTextbox.Text, out i))
			{
				myConnection.Properties["ProxyPort"].SetValue(mConnectionManager, Convert.ToInt32(ProxyPortTextbox.Text));
			}
			else
			{
				myConnection.Properties["ProxyPort"].SetValue(mConnectionManager, 0);
			}

		}

		/// <summary>
		/// Returns one line per problem, or an empty string when the form passes; proxy host and
		/// port are checked only while the proxy box is ticked.
		/// </summary>
		private string ValidateForm()
		{

			string messages = string.Empty;

			if (ServerURLTextbox.Text.Trim().Length == 0)
			{
				messages = messages + "Enter a server url" + Environment.NewLine;
			}

			if (UseProxyCheckbox.Checked)
			{
				if (ProxyHostTextbox.Text.Trim().Length == 0)
				{
					messages = messages + "Enter the proxy host url" + Environment.NewLine;
				}

				if (ProxyPortTextbox.Text.Trim().Length == 0)
				{
					messages = messages + "Enter a proxy port" + Environment.NewLine;
				}
				else
				{
					int passintOfProxyPortTextBox = 0;
					// Only the integer format is checked here, so a negative port passes this
					// method and is left to the port box's Validating handler.
					if (!int.TryParse(ProxyPortTextbox.Text, out passintOfProxyPortTextBox))
					{
						messages = messages + "Invalid proxy port" + Environment.NewLine;
					}

				}

			}

			return messages;
		}

		#endregion

		private void SharepointDocumentsConnection_Load(object sender, EventArgs e)
		{

			try
			{

				// The lookup must be filled before the saved values are loaded, or the stored
				// deployment type has no row to select. Any exception here is reported and the
				// dialog is cancelled, so designer defaults are never saved over the stored values.
				LoadEnumIntoLookupEdit(DeploymentTypeLookupEdit, typeof(SharePointConnection.SharepointDeploymentType), "Choose Deployment Type");
				LoadPropertiesFromConnectionManager();

			}
			catch (Exception ex)
			{
				MessageBox.Show("Could not load the connection manager: " + ex.Message);
				DialogResult = System.Windows.Forms.DialogResult.Cancel;
			}

		}

		/// <summary>
		/// Both passwords come from the inner connection manager's getters instead of the
		/// Properties collection; if the inner object is another type, the cast throws and the Load
		/// handler cancels the dialog.
		/// </summary>
		private void LoadPropertiesFromConnectionManager()
		{

			ConnectionManager myConnection = mConnectionManager;
			SharepointDocumentsConnectionManager mySPConnection = (SharepointDocumentsConnectionManager)mConnectionManager.InnerObject;
			UserNameTextbox.Text = myConnection.Properties["Username"].GetValue(mConnectionManager).ToString();
			PasswordTextbox.Text = mySPConnection.GetPassword();
			TimeoutTextbox.Text = myConnection.Properties["Timeout"].GetValue(mConnectionManager).ToString();

			// Setting Checked raises CheckedChanged when the stored value is true, which enables
			// the proxy group that starts disabled.
			UseProxyCheckbox.Checked = Convert.ToBoolean(myConnection.Properties["UseProxy"].GetValue(mConnectionManager));
			ProxyHostTextbox.Text = myConnection.Properties["ProxyHost"].GetValue(mConnectionManager).ToString();
			ProxyPasswordTextbox.Text = mySPConnection.GetProxyPassword();
			ProxyUsernameTextbox.Text = myConnection.Properties["ProxyUserName"].GetValue(mConnectionManager).ToString();
			ProxyPortTextbox.Text = myConnection.Properties["ProxyPort"].GetValue(mConnectionManager).ToString();

			ServerURLTextbox.Text = myConnection.Properties["ServerURL"].GetValue(mConnectionManager).ToString();

			// Selects the lookup row whose value matches the stored enum, which relies on the
			// lookup having been filled first.
			DeploymentTypeLookupEdit.EditValue = (SharePointConnection.SharepointDeploymentType)myConnection.Properties["DeploymentType"].GetValue(mConnectionManager);
			mConnectionName = myConnection.Properties["Name"].GetValue(mConnectionManager).ToString();

		}

		/// <summary>
		/// Setting e.Cancel keeps focus in the box until the text is a non-negative integer: "-5"
		/// and "x" are rejected, while "0" is accepted.
		/// </summary>
		private void ProxyPortTextbox_Validating(System.Object sender, System.ComponentModel.CancelEventArgs e)
		{

			int passintOfProxyPortTextBox = 0;
			if (!int.TryParse(ProxyPortTextbox.Text, out passintOfProxyPortTextBox))
			{
				e.Cancel = true;
			}
			else
			{

				if(passintOfProxyPortTextBox < 0)
				{
					e.Cancel = true;
				}

			}

		}

		private void UseProxyCheckbox_CheckedChanged(System.Object sender, System.EventArgs e)
		{
			// Disabling the group blocks editing of the proxy fields but does not clear them.
			ProxyGroupControl.Enabled = UseProxyCheckbox.Checked;

		}

		/// <summary>
		/// Exceptions from parsing, from the lookup or from Connect are all shown as a plain
		/// message box and leave the form unchanged.
		/// </summary>
		private void TestConnection_Click(System.Object sender, System.EventArgs e)
		{
			try
			{


				SharePointConnection mySPConnection = new SharePointConnection();
				mySPConnection.ServerURL = ServerURLTextbox.Text;
				mySPConnection.ServerPassword = PasswordTextbox.Text;
				mySPConnection.ServerTimeout = Convert.ToInt32(TimeoutTextbox.Text);
				mySPConnection.ServerUserName = UserNameTextbox.Text;

				mySPConnection.DeploymentType = (SharePointConnection.SharepointDeploymentType)DeploymentTypeLookupEdit.GetColumnValue(DeploymentTypeLookupEdit.Properties.Columns[0]);

				if (mySPConnection.DeploymentType == SharePointConnection.SharepointDeploymentType.Online)
				{
					if (!mySPConnection.ServerURL.StartsWith("https"))
					{
						if (MessageBox.Show("You have selected 'Online' deployment and have not specified a secure server address (i.e. https://). Are you sure your online server doesn't use https? Click 'No' to cancel and add https to your Server URL.", "Are you sure?", MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.No)
						{
							return;
						}
					}
				}

				// With the proxy unticked, the proxy fields are left at the new instance's
				// defaults; an empty port with the box ticked makes Convert.ToInt32 throw into the
				// catch below.
				if (UseProxyCheckbox.Checked)
				{
					mySPConnection.UseProxy = true;
					mySPConnection.ProxyUserName = ProxyUsernameTextbox.Text;
					mySPConnection.ProxyPassword = ProxyPasswordTextbox.Text;
					mySPConnection.ProxyPort = Convert.ToInt32(ProxyPortTextbox.Text);
					mySPConnection.ProxyServer = ProxyHostTextbox.Text;

				}

				// A false result comes with the reason in ConnectionError, which is shown as is.
				if (!mySPConnection.Connect())
				{
					MessageBox.Show(mySPConnection.ConnectionError);
				}
				else
				{
					MessageBox.Show("Connection succeeded");
				}

			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message);
			}

		}

		/// <summary>
		/// Same rule as the port box: a non-negative integer such as "60" passes, while "-1" or ""
		/// holds focus here.
		/// </summary>
		private void TimeoutTextbox_Validating(System.Object sender, System.ComponentModel.CancelEventArgs e)
		{

			int passintOfTimeoutTextBox = 0;
			if (!int.TryParse(TimeoutTextbox.Text, out passintOfTimeoutTextBox))
			{
				e.Cancel = true;
			}
			else
			{

				if(passintOfTimeoutTextBox < 0)
				{
					e.Cancel = true;
				}

			}

		}

		/// <summary>
		/// Every early return and every caught exception leaves DialogResult unset, so the dialog
		/// stays open with the user's edits intact.
		/// </summary>
		private void OkButton_Click(System.Object sender, System.EventArgs e)
		{
			try
			{


				string messages = ValidateForm();

				if (messages.Length > 0)
				{
					MessageBox.Show(messages);
					return;
				}

				// Warn Sharepoint Online users not using https is server URL
				SharePointConnection.SharepointDeploymentType deploymentType = (SharePointConnection.SharepointDeploymentType)DeploymentTypeLookupEdit.GetColumnValue(DeploymentTypeLookupEdit.Properties.Columns[0]);
				if (deploymentType == SharePointConnection.SharepointDeploymentType.Online)
				{
					if (!ServerURLTextbox.Text.StartsWith("https"))
					{
						if (MessageBox.Show("You have selected 'Online' deployment and have not specified a secure server address (i.e. https://). Are you sure your online server doesn't use https? Click 'No' to cancel and add https to your Server URL. Click 'Yes' to ignore and save.", "Are you sure?", MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.No)
						{
							return;
						}
					}
				}

				// Saving happens only after both validation and the https prompt, so a No answer
				// stores nothing.
				SavePropertiesToConnectionManager();

				// Assigning DialogResult closes the modal dialog and returns OK to the caller.
				DialogResult = System.Windows.Forms.DialogResult.OK;


			}
			catch (Exception ex)
			{
				MessageBox.Show("Could not save the connection manager: " + ex.Message);
			}
		}

    }
}
