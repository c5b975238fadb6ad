/*
 * A header user control that loads its XAML from a fixed resource path. It exposes the component
 * name, the description and the header image as properties that read and write the named label and
 * image elements directly, with nothing stored in between. The same early-return guard as the
 * footer keeps the markup from being loaded twice.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace GarbeNix.TaskFactory.Components.UI.TFControls
{
    public partial class HeaderControlWpf : UserControl
    {
        private const string VersionNumber = "140";

        #region Constructor

        public HeaderControlWpf()
        {
            InitComponent();
        }

        #endregion Constructor

        private void InitComponent()
        {
            if (_contentLoaded)
                return;

            _contentLoaded = true;
            // The assembly name in this path carries a fixed number rather than one computed at
            // run time.
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.Components140.UI;component/tfcontrols/headercontrolwpf.xaml",
                                          UriKind.Relative);
            Application.LoadComponent(this, resourceLocator);
        }

        #region Public Properties

        public string ComponentName
        {
            // Reading returns whatever content object the label holds, turned into text by
            // ToString, so it reflects values set from the markup as well as through this setter.
            get { return ComponentNameLabel.Content.ToString(); }
            set { ComponentNameLabel.Content = value; }
        }

        public string ComponentDescription
        {
            get { return ComponentDescriptionLabel.Content.ToString(); }
            set { ComponentDescriptionLabel.Content = value; }
        }

        public ImageSource HeaderImageSource
        {
            // Reads and writes the image element's source, so a value set here replaces any source
            // the markup gave it.
            get { return HeaderImage.Source; }
            set { HeaderImage.Source = value; }
        }

        #endregion Public Properties
    }
}
