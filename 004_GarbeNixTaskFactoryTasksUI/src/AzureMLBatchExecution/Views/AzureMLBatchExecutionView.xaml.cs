/*
 * Code-behind for the task's editor window. It loads the XAML, wraps the package's connection
 * managers, and builds the view model with a dialog service and the connection service. The view
 * model's close request is bound to closing the window.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.Tasks.UI.AzureMLBatchExecution.ViewModels;
using GarbeNix.TaskFactory.Tasks.UI.TFClasses;

namespace GarbeNix.TaskFactory.Tasks.UI.AzureMLBatchExecution.Views
{
    /// <summary>
    /// Interaction logic for AzureMLBatchExecutionView.xaml
    /// </summary>
    public partial class AzureMLBatchExecutionView
    {
        public AzureMLBatchExecutionView(TaskHost taskHost, Microsoft.SqlServer.Dts.Runtime.Connections connections, IDtsConnectionService connectionService)
	    {
            // Runs first because the header and footer controls used below exist only after the
            // XAML is loaded.
            InitComponent();

            var connectionManagers = BuildConnectionWrappers(connections);
		    var dialogService = new DialogService();
		    
		    var viewModel = new AzureMLBatchExecutionViewModel(taskHost, dialogService, connectionManagers, connectionService);
            // Save and the close command close this window through this subscription.
            viewModel.RequestClose += Close;
            DataContext = viewModel;
            ComponentLevel = ComponentLevelEnum.Professional;
            
            HelpId = "azuremlbatchexecution";

            TfFooterControl.DataContext = new GarbeNix.TaskFactory.Tasks.UI.TFControls.ViewModels.FooterControlViewModel(this);
            
            // Failure to load the icon is ignored, while a failure loading the header image below
            // is not caught.
            try
            {
                Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Tasks.UI.Resources.AzureMLExecutionBatch.ico");
            }
            catch (System.Exception) {}
            TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Tasks.UI.Resources.AzureMLExecutionBatch_50.png");
	    }

	    private IEnumerable<ConnectionManagerWrapper> BuildConnectionWrappers(Microsoft.SqlServer.Dts.Runtime.Connections connections)
		{
			// Lazy: the wrappers are built when the view model enumerates them in its constructor.
			return connections.Cast<ConnectionManager>().Select(connection => new ConnectionManagerWrapper(connection));
		}

        private void InitComponent()
        {
            // The flag makes repeated calls a no-op.
            if (_contentLoaded)
                return;

            _contentLoaded = true;
            // The assembly name in this URI includes the version from ControlsHelper, so it has to
            // match the name of the loaded UI assembly.
            var resourceLocator = new System.Uri("/GarbeNix.TaskFactory.Tasks" + ControlsHelper.GetVersionNumber() + ".UI;component/azuremlbatchExecution/views/azuremlbatchexecutionview.xaml", System.UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }
    }
}
