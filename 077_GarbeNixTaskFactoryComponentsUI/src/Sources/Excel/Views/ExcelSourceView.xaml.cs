/*
 * Code-behind for the Excel source dialog: it loads its XAML, builds a view model from the
 * component metadata and connection managers, binds it as the data context, and routes the view
 * model's close request to the window's Close. The icon and header image come from embedded
 * resources, and any failure loading them is swallowed, so the dialog still opens without them.
 */
using System;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.UI.Sources.Excel.ViewModels;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
using IDTSComponentMetaData100 = Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Excel.Views
{
    public partial class ExcelSourceView
    {
        private readonly ExcelSourceViewModel _viewModel;

        public ExcelSourceView(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            InitComponent();

            var dialogService = new DialogService();
            _viewModel = new ExcelSourceViewModel(metaData, serviceProvider, dialogService, BuildConnectionManagersCollection(connections));
            // Subscribing here lets the view model close the window without holding a reference to
            // it.
            _viewModel.RequestClose += Close;
            DataContext = _viewModel;

            ComponentLevel = ComponentLevelEnum.Professional;
            HelpId = "excelsource";
            TfFooterControl.DataContext = new FooterControlViewModel(this);

            try
            {
                Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.ExcelSource.ico");
            }
            catch (Exception)
            {
            }

            try
            {
                TfHeaderControl.HeaderImageSource =
                    ControlsHelper.GetImageFromResources(
                        "GarbeNix.TaskFactory.Components.UI.Resources.ExcelSource_50.png");
            }
            catch (Exception)
            {
            }
        }

        private void InitComponent()
        {
            // The guard keeps the XAML from being loaded twice into the same instance.
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            // The assembly name in the component path embeds the version string returned by
            // GetVersionNumber.
            var resourceLocator = new Uri(
                "/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() +
                ".UI;component/sources/excel/views/excelsourceview.xaml",
                UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }
    }
}
