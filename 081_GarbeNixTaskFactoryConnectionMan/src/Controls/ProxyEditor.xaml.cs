namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Controls
{
    using System.Windows.Controls;

    /// <summary>
    /// A control for editing proxy settings.
    /// </summary>
    public partial class ProxyEditor : UserControl
    {
        /// <summary>
        /// Every field binds by name to a DataContext that exposes the proxy properties and
        /// ProxyAuthorizationSchemes.
        /// </summary>
        public ProxyEditor()
        {
            this.InitializeComponent();
        }
    }
}
