using System.Windows.Controls;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Controls
{
    /// <summary>
    /// Interaction logic for ProxyEditor.xaml
    /// </summary>
    public partial class ProxyEditor : UserControl
	{
		/// <summary>
		/// Holds no logic; all fields bind to the DataContext.
		/// </summary>
		public ProxyEditor()
		{
			this.InitializeComponent();
		}
	}
}
