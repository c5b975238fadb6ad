using GarbeNix.TaskFactory.ConnectionManagers.UI.Rest;
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.IntegrationServices.Designer.Model;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth
{
	/// <summary>
	/// Designer UI for the OAuth 1 connection manager; Initialize must run before New or Edit,
	/// which use the stored manager and service provider.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class RestOAuthConnectionUI : IDtsConnectionManagerUI
	{
		private ConnectionManager mConnectionManager;
		private IServiceProvider mServiceProvider;

		public void Delete(IWin32Window parentWindow)
		{
		}

		public bool Edit(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
		{
			return EditConnection(parentWindow, connections);
		}

		public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider)
		{
			mConnectionManager = connectionManager;
			mServiceProvider = serviceProvider;
		}

		public bool New(IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
		{
			var clipboardService = mServiceProvider.GetService(typeof(IClipboardService)) as IClipboardService;
			// A pasted connection manager already carries its settings, so the dialog is skipped
			// and creation is reported as successful.
			if (clipboardService != null && clipboardService.IsPasteActive)
				// do not trigger the edit dialog when the connection manager is created by a paste
				return true;

			return EditConnection(parentWindow, connections);
		}

		private bool EditConnection(IWin32Window parentWindow, Connections connections)
		{
			var restOAuthForm = new Views.RestOAuthForm(mConnectionManager);
			var formResult = restOAuthForm.ShowDialog();
			// The form sets DialogResult to true when it closes through its own Close after a save;
			// Cancel closes it with false.
			return formResult.Value;
		}
	}
}
