/*
 * Hosts the XML format settings layout as a user control. The constructor makes sure an
 * application theme exists, then loads the versioned XAML once.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using Telerik.Windows.Controls;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.Views
{
    /// <summary>
    /// Interaction logic for XmlFormatSettingsView.xaml
    /// </summary>
    public partial class XmlFormatSettingsView : UserControl
    {
        public XmlFormatSettingsView()
        {
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Office_BlackTheme();
            }
            // The theme check comes first so the controls are styled when the layout loads.
            this.InitComponent();
        }

        /// <summary>
        /// Loads the view's layout for the current version of the assembly.
        /// </summary>
        public void InitComponent()
        {
            // Repeated calls return early, so the layout is never loaded twice.
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            // The layout is resolved from the assembly whose name carries the version string.
            Uri layoutUri = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/transforms/unpackdata/views/xmlformatsettingsview.xaml", UriKind.Relative);
            Application.LoadComponent(this, layoutUri);
        }
    }
}
