using System;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.TaskFactory.Tasks.UI.TFClasses;

namespace GarbeNix.TaskFactory.Tasks.UI.TFControls
{
    /// <summary>
    /// The footer band of the task editors: edition, explain, upgrade and help links, bound to a
    /// FooterControlViewModel.
    /// </summary>
    public partial class FooterControlWpf : UserControl
    {
        public FooterControlWpf()
        {
            InitComponent();
            try
            {
                HelpImage.Source = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Tasks.UI.Resources.help_icon.gif");
            }
            catch (Exception)
            {
            }
        }

        private void InitComponent()
        {
            if (_contentLoaded)
                return;

            _contentLoaded = true;
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.Tasks" + ControlsHelper.GetVersionNumber() +
                                          ".UI;component/tfcontrols/footercontrolwpf.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocator);
        }
    }
}
