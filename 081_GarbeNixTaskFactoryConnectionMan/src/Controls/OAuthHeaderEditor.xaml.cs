namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Controls
{
    using System.Windows.Controls;

/// <summary>
/// A control for editing OAuth 2 headers.
/// </summary>
    public partial class OAuthHeaderEditor : UserControl
    {
        /// <summary>
        /// Expects a DataContext that exposes Headers, AddHeaderCommand and RemoveHeaderCommand.
        /// </summary>
        public OAuthHeaderEditor()
        {
            this.InitializeComponent();
        }
    }
}
