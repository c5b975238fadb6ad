/*
 * A static wait page whose empty object DataContext stops it from inheriting its parent's data
 * context.
 */
using System.Windows.Controls;

namespace GarbeNix.CarbonFramework.UI.Views
{
    /// <summary>
    /// Interaction logic for WaitPage.xaml
    /// </summary>
    public partial class WaitPage : UserControl
    {
        public WaitPage()
        {
            InitializeComponent();
            DataContext = new object();
        }
    }
}
