using System;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using Telerik.Windows.Controls;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.Views
{
    /// <summary>
    /// Interaction logic for DelimitedFormatSettingsView.xaml
    /// </summary>
    public partial class DelimitedFormatSettingsView : UserControl
    {
        /// <summary>
        /// Gets or sets the output columns text box label text.
        /// </summary>
        public string OutputColumnsLabelText 
        {
            // This throws if Content is null, so the label must keep some content.
            get { return OutputColumnsLabel.Content.ToString(); }

            set { OutputColumnsLabel.Content = value; }
        }

        /// <summary>
        /// Represents the Delimited Format Options and Column Settings
        /// </summary>
        public DelimitedFormatSettingsView()
        {
            // The theme is set before the layout loads so the grid picks it up, and a theme
            // already set elsewhere is kept.
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Office_BlackTheme();
            }
            this.InitComponent();
        }

        /// <summary>
        /// Loads the view's layout for the current version of the assembly.
        /// </summary>
        public void InitComponent()
        {
            // The guard keeps a second public call from loading the layout again.
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            // The version number in the assembly name means this URI must follow the running
            // assembly version.
            Uri layoutUri = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/transforms/unpackdata/views/delimitedformatsettingsview.xaml", UriKind.Relative);
            Application.LoadComponent(this, layoutUri);
        }
    }
}
