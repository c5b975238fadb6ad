/*
 * Loads the footer's XAML markup from a component resource whose assembly name includes the number
 * returned by ControlsHelper.GetVersionNumber. It then sets the help icon from an embedded image
 * resource.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;

namespace GarbeNix.TaskFactory.Components.UI.TFControls
{
    public partial class FooterControlWpf : UserControl
    {
        public FooterControlWpf()
        {
            InitComponent();
            // The image is set after the markup is loaded, since HelpImage is an element defined
            // in that markup.
            HelpImage.Source = ControlsHelper.GetImageFromResources(@"GarbeNix.TaskFactory.Components.UI.Resources.help_icon.gif");
        }

        private void InitComponent()
        {
            // Returns early on repeat calls, so the markup is loaded into this instance only once.
            if (_contentLoaded)
                return;

            _contentLoaded = true;
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() +
                                          ".UI;component/tfcontrols/footercontrolwpf.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocator);
        }
    }
}
