using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using GarbeNix.TaskFactory.Tasks.UI.TFClasses;

namespace GarbeNix.TaskFactory.Tasks.UI.TFControls
{
    /// <summary>
    /// The header band of the task editors: the task's name, description and image.
    /// </summary>
    public partial class HeaderControlWpf : UserControl
    {
        public HeaderControlWpf()
        {
            InitComponent();
        }

        private void InitComponent()
        {
            if (_contentLoaded)
                return;

            _contentLoaded = true;
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.Tasks" + ControlsHelper.GetVersionNumber() +
                                          ".UI;component/tfcontrols/headercontrolwpf.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocator);
        }

        public string ComponentName
        {
            get { return Convert.ToString(ComponentNameLabel.Content); }
            set { ComponentNameLabel.Content = value; }
        }

        public string ComponentDescription
        {
            get { return Convert.ToString(ComponentDescriptionLabel.Content); }
            set { ComponentDescriptionLabel.Content = value; }
        }

        public ImageSource HeaderImageSource
        {
            get { return HeaderImage.Source; }
            set { HeaderImage.Source = value; }
        }
    }
}
