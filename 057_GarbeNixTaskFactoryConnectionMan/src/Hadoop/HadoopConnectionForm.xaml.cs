/*
 * Shows a WPF dialog for the user name and server host of a Hadoop connection manager, with a
 * button that tries a connection using the entered values. The caller creates the form, calls
 * Initialize to store the connection manager, service provider and connections, then shows it.
 * Window_Loaded fills the text boxes from the manager's properties, and OK writes both back and
 * closes with a true result.
 */
using System;
using System.Windows;
using System.Windows.Media;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.Hadoop;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Hadoop
{
    /// <summary>
    /// Interaction logic for HadoopConnectionForm.xaml
    /// </summary>
    public partial class HadoopConnectionForm : BaseWindow, IDisposable
    {
        #region Member Variables
        private ConnectionManager _connectionManager;
        private Connections _connections;
        private IServiceProvider _serviceProvider;
        private string _connectionName = string.Empty;
        #endregion

        #region Constructors
        public HadoopConnectionForm()
        {
            InitializeComponent();
        }
        #endregion

        #region Public Methods
        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider, Connections connections)
        {
            this._connectionManager = connectionManager;
            this._serviceProvider = serviceProvider;
            this._connections = connections;

			try
			{
				this.Icon = GetIconFromResources(
					"GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.HadoopSource.ico");
			}
			catch
			{
				// ignored
			}
		}
		#endregion

        #region Private Methods
        private void LoadPropertiesFromConnectionManager()
        {
            // Returns without reading when Initialize has not supplied a connection manager; a
            // property whose value is null leaves its text box unchanged.
            if (_connectionManager == null) return;

            //This is how to get values from properties on the connection manager.
            if (_connectionManager.Properties["UserName"].GetValue(_connectionManager) != null)
                UsernameTextbox.Text = _connectionManager.Properties["UserName"].GetValue(_connectionManager).ToString();

            if (_connectionManager.Properties["ServerHost"].GetValue(_connectionManager) != null)
                WebHDFSServerTextbox.Text = _connectionManager.Properties["ServerHost"].GetValue(_connectionManager).ToString();              
        }
        #endregion

        #region Events

        private void OKButton_Click(object sender, RoutedEventArgs e)
        {
            // Both fields must be non-empty before anything is written; a failed check shows a
            // message and keeps the window open.
            if (String.IsNullOrEmpty(UsernameTextbox.Text))
            {
                MessageBox.Show("The Username cannot be empty.");
                return;
            }

            if (String.IsNullOrEmpty(WebHDFSServerTextbox.Text))
            {
                MessageBox.Show("The Server address cannot be empty.");
                return;
            }

            _connectionManager.Properties["UserName"].SetValue(_connectionManager, UsernameTextbox.Text);
            _connectionManager.Properties["ServerHost"].SetValue(_connectionManager, WebHDFSServerTextbox.Text);
            // HadoopConnectionUI returns the Value of ShowDialog, so this true DialogResult is
            // what reports the edit as accepted.
            DialogResult = true;
            Close();
        }
        private  void Grid_Loaded(object sender, RoutedEventArgs e)
        {
            
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                // Any exception while reading the connection manager's properties is shown as a
                // message instead of ending the dialog.
                LoadPropertiesFromConnectionManager();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            
        }

        private void TestConnectionButton_OnClick_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var connection = new HadoopConnection();

                // Uses the text box values directly, not the saved properties; an empty or
                // malformed server address makes the Uri constructor throw, which the catch shows
                // as a message.
                var succeeded = connection.Connect(new Uri(WebHDFSServerTextbox.Text), UsernameTextbox.Text);

                MessageBox.Show(!succeeded ? "Could not connect." : "Connected!");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        #endregion

        /// <summary>
        /// Hides the base Dispose and only clears the stored references; HadoopConnectionUI calls
        /// it through a using block after the dialog returns.
        /// </summary>
        public new void Dispose()
        {
            _connectionManager = null;
            _serviceProvider = null;
            _connections = null;
        }
    }
}
