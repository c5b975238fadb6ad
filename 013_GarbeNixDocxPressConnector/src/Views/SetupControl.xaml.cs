using System;
using GarbeNix.DocxPressConnector.ViewModels;
using GarbeNix.UI.Helper;

namespace GarbeNix.DocxPressConnector.Views
{
    /// <summary>
    /// The settings view: the host address of the documentation server and the search options.
    /// </summary>
    public partial class SetupControl
    {
        public SetupControl(Guid token, bool setupMode)
        {
            InitializeComponent();
            DataContext = ViewModel = new SetupControlViewModel(token, new DispatcherWrapper(Dispatcher), new ConnectorDialogProvider(this), setupMode);
        }

        internal SetupControlViewModel ViewModel { get; private set; }
    }
}
