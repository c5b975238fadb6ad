using System.Windows.Controls;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Controls
{
    /// <summary>
    /// Interaction logic for OAuthHeaderEditor.xaml
    /// </summary>
    public partial class OAuthHeaderEditor : UserControl
	{
		/// <summary>
		/// Holds no logic; the grid and buttons bind to the DataContext.
		/// </summary>
		public OAuthHeaderEditor()
		{
			this.InitializeComponent();
		}
	}
}
