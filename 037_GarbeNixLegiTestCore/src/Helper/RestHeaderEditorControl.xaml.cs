using System.Windows.Controls;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Interaction logic for RestHeaderEditorControl.xaml
    /// </summary>
    public partial class RestHeaderEditorControl : UserControl
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RestHeaderEditorControl"/> class.
        /// </summary>
        public RestHeaderEditorControl()
        {
            InitializeComponent();
        }
    }
}
