/*
 * Backs the WPF editor window for the Excel power refresh task. The constructor loads the markup,
 * then builds a view model over the task host with a dialog service and makes it the data context.
 * The view model's RequestClose event closes the window. Footer, help id, component level, icon
 * and header image are set afterwards.
 */
using System;
using System.Windows;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh.ViewModels;
using GarbeNix.TaskFactory.Tasks.UI.TFClasses;
using System.Windows.Media;

namespace GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh.Views
{
    /// <summary>
    ///   Interaction logic for ExcelPowerRefreshView.xaml
    /// </summary>
    public partial class ExcelPowerRefreshView
    {
        public ExcelPowerRefreshView(TaskHost taskHost)
        {
            // The markup must load first so that TfFooterControl and TfHeaderControl exist before
            // they are used below.
            InitComponent();


            // Build MVVM objects
            var dialogService = new DialogService();
            var viewModel = new ExcelPowerRefreshViewModel(taskHost, dialogService);
            viewModel.RequestClose += Close;

            // Runtime Set Up
            this.DataContext = viewModel;
            this.ComponentLevel = ComponentLevelEnum.Professional;
            this.HelpId = "excelpowerrefresh";
            this.TfFooterControl.DataContext = new TFControls.ViewModels.FooterControlViewModel(this);

            // Set Icon
            try
            {
                // A failure to load the icon is swallowed, so the window still opens without it.
                this.Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Tasks.UI.Resources.PowerPivotRefresh.ico");
            }
            catch
            {
                // Unable to set icon of window
            }


            TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Tasks.UI.Resources.PowerPivotRefresh_50.png");
        }

        private void InitComponent()
        {
            // The _contentLoaded guard makes any second call return without loading the markup
            // again.
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            // The assembly name in this relative URI includes the version number from
            // ControlsHelper, so the markup is found in the versioned assembly.
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.Tasks" + ControlsHelper.GetVersionNumber() + ".UI;component/excelpowerrefresh/views/excelpowerrefreshview.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }

    }
}
