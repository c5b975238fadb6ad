/*
 * Opens the Hadoop source editor window. It loads the markup, sets the component level, help id
 * and footer, then builds a HadoopSourceViewModel from the component metadata and the package
 * connections and binds to it. The view model's RequestClose closes the window. Any exception
 * while creating the view model or loading the icon and header image is shown in an error message,
 * and the window still opens, possibly without a data context.
 */
using System;
using System.ComponentModel;
using System.Windows;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Sources.Hadoop.ViewModels;
using GarbeNix.TaskFactory.Components.UI.TFClasses;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Hadoop
{
    /// <summary>
    /// Interaction logic for HadoopSourceForm.xaml
    /// Designer Form for the Hadoop Source UI
    /// </summary>
    public partial class HadoopSourceForm : BaseWindow
    {
        public HadoopSourceForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            InitComponent();

            this.ComponentLevel = ComponentLevelEnum.Professional;
            this.HelpId = "taskfactory-help-hadoopsource";
            this.TfFooterControl.DataContext = new TFControls.ViewModels.FooterControlViewModel(this);

            // The view model, icon and header image share one try block. A failure in any of them
            // skips the steps after it.
            try
            {
                var viewModel = new HadoopSourceViewModel(metaData, serviceProvider, new DialogService(), connections);
                viewModel.RequestClose += Close;
                this.DataContext = viewModel;
                base.Icon = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Components.UI.Resources.HadoopSource.ico");
                this.TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Components.UI.Resources.HadoopSource_50.png"); ;
            }
            catch (Exception ex)
            {
                MessageHandler.ShowErrorMessage(ex.Message, "Error");
            }

        }

        /// <summary>
        /// Loads the markup once. The _contentLoaded flag makes repeat calls do nothing.
        /// </summary>
        private void InitComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/sources/hadoop/hadoopsourceform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }
    }
}
