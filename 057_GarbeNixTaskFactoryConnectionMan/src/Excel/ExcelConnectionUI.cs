using System;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.IntegrationServices.Designer.Model;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Excel.Views;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Excel
{
    public class ExcelConnectionUI : IDtsConnectionManagerUI
    {
        #region Member Variables
        private ConnectionManager mConnectionManager;
        private IServiceProvider mServiceProvider;
		#endregion
		#region IDtsConnectionManagerUI Members
		/// <summary>
		/// Clean up anything that needs to go away once the connection is deleted.
		/// </summary>
		/// <param name="parentWindow"></param>
		public void Delete(IWin32Window parentWindow)
		{

		}
		/// <summary>
		/// Called when double clicking on the connection to Edit it. 
		/// </summary>
		/// <param name="parentWindow"></param>
		/// <param name="connections"></param>
		/// <param name="connectionUIArg"></param>
		/// <returns></returns>
		public bool Edit(System.Windows.Forms.IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
		{
			//You can accept and initialize connectionUIArg to deside what databases will be shown to the user.
			//The filter values are DatabaseOperations, SelectedConnectionTypes, HelpTopic.

			return EditConnection(parentWindow, connections);
		}
		/// <summary>
		/// Called when the connection is first created.  Initialize member variables that you will need later.
		/// </summary>
		/// <param name="connectionManager"></param>
		/// <param name="serviceProvider"></param>
		public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider)
		{
			// Kept for EditConnection and New, which run after this call.
			this.mConnectionManager = connectionManager;
			this.mServiceProvider = serviceProvider;
		}
		/// <summary>
		/// Called when the test is called for the first time to create the connection.
		/// </summary>
		/// <param name="parentWindow"></param>
		/// <param name="connections"></param>
		/// <param name="connectionUIArg"></param>
		/// <returns></returns>
		public bool New(System.Windows.Forms.IWin32Window parentWindow, Connections connections, ConnectionManagerUIArgs connectionUIArg)
		{
			// A pasted connection is accepted as it is, without opening the form.
			IClipboardService clipboardService = this.mServiceProvider.GetService(typeof(IClipboardService)) as IClipboardService;
			if (clipboardService != null)
			{
				if (clipboardService.IsPasteActive)
				{
					return true;
				}
			}

			//You can accept and initialize connectionUIArg to deside what databases will be shown to the user.
			//The filter values are DatabaseOperations, SelectedConnectionTypes, HelpTopic.
			return this.EditConnection(parentWindow, connections);
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// The form writes the file path to the connection manager itself; this method only reports
		/// whether the user saved.
		/// </summary>
		private bool EditConnection(System.Windows.Forms.IWin32Window parentWindow, Connections connections)
		{
			var form = new ExcelConnectionForm(this.mConnectionManager);

			//Results is true if the user clicks OK and false otherwise.
			var results = form.ShowDialog();
			// Value throws if ShowDialog returns null.
			return results.Value;
		}
		#endregion
	}
}
