/*
 * WPF dialog for editing the UserName and ServerHost properties of an SSIS connection manager. The
 * host calls Initialize with the connection manager before showing the window. Window_Loaded then
 * copies both properties into the text boxes. OK checks that neither box is empty, writes both
 * values back and closes with DialogResult true. Test Connection uses the current text, not the
 * saved properties, to try a HadoopConnection.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.Hadoop;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Hadoop
{    
    public partial class HadoopConnectionForm : BaseWindow, IDisposable, System.Windows.Markup.IComponentConnector
    {
        private string _connectionName = string.Empty;

        private ConnectionManager _connectionManager;

        private Connections _connections;

        private IServiceProvider _serviceProvider;

        public HadoopConnectionForm()
            : base()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The load and OK handlers read these fields, so this must run before the window is shown.
        /// </summary>
        public void Initialize(ConnectionManager connectionManager, IServiceProvider serviceProvider, Connections connections)
        {
            _connectionManager = connectionManager;
            _serviceProvider = serviceProvider;
            _connections = connections;

            try
            {
                this.Icon = (ImageSource)GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.HadoopSource.ico");
            } 
            catch 
            { 
                //Keep default Icon
            }
        }

        private void LoadPropertiesFromConnectionManager()
        {
            if (_connectionManager == null)
                return;
       
            // A property is copied only when its value is non-null, so an unset property leaves
            // the text box at its default.
            if (_connectionManager.Properties["UserName"].GetValue(_connectionManager) != null)
                this.UsernameTextbox.Text = _connectionManager.Properties["UserName"].GetValue(_connectionManager).ToString();

            if (_connectionManager.Properties["ServerHost"].GetValue(_connectionManager) != null)
                this.WebHDFSServerTextbox.Text = _connectionManager.Properties["ServerHost"].GetValue(_connectionManager).ToString();
                
        }

        private void OKButton_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            // The checks run in order, and the first failure returns with the dialog still open
            // and nothing written. IsNullOrEmpty lets whitespace-only text such as " " through.
            if (string.IsNullOrEmpty(this.UsernameTextbox.Text))
            {
                MessageBox.Show(@"The Username cannot be empty.");
                return;
            }

            if (string.IsNullOrEmpty(this.WebHDFSServerTextbox.Text))
            {
                MessageBox.Show(@"The Server address cannot be empty.");
                return;
            }
         
            // These writes happen only after both checks pass, so the two properties are updated
            // together.
            _connectionManager.Properties["UserName"].SetValue(_connectionManager, this.UsernameTextbox.Text);
            
            _connectionManager.Properties["ServerHost"].SetValue(_connectionManager, this.WebHDFSServerTextbox.Text);
            
            // Setting DialogResult to true reports acceptance to the caller of ShowDialog.
            this.DialogResult = true;
            this.Close();
        }

        private void Grid_Loaded(object sender, RoutedEventArgs e)
        {

        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                // An exception raised while reading properties is shown as a message instead of
                // escaping the Loaded event.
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
                // Server text that is not an absolute URI makes the Uri constructor throw, and the
                // catch below shows its message.
                if (!new HadoopConnection().Connect(new Uri(WebHDFSServerTextbox.Text), UsernameTextbox.Text))
                {
                    MessageBox.Show(@"Could not connect.");
                }
                else
                {
                    MessageBox.Show(@"Connected!");
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        

        /// <summary>
        /// This only drops the references; it does not close the window.
        /// </summary>
        public void Dispose()
        {
            _connectionManager = null;
            _serviceProvider = null;
            _connections = null;
        }
    }
}
