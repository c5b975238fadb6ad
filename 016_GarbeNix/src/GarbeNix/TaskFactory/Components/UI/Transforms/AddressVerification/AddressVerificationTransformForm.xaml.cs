namespace GarbeNix.TaskFactory.Components.UI.Transforms.AddressVerification
{
    using System.Windows.Controls;

    using GarbeNix.TaskFactory.Components.UI.TFClasses;
    using GarbeNix.TaskFactory.Components.UI.TFControls;
    using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
    using GarbeNix.TaskFactory.Components.UI.Transforms.AddressVerification.ViewModels;

    using Telerik.Windows.Controls;

    using Theme = Telerik.Windows.Controls.Office_BlackTheme;

    /// <summary>
    /// Code behind for the Address Verification Windows interface.
    /// </summary>
    public partial class AddressVerificationTransformForm
    {
        /// <summary>
        /// The view model behind the window.
        /// </summary>
        private readonly AddressVerificationViewModel viewModel;

        /// <summary>
        /// Initializes a new instance of the <see cref="AddressVerificationTransformForm"/> class.
        /// </summary>
        /// <param name="connections">A collection that contains connection managers.</param>
        /// <param name="variables">A collection that contains variables.</param>
        /// <param name="metaData">The component metadata.</param>
        /// <param name="serviceProvider">The GUI host service provider.</param>
        public AddressVerificationTransformForm(
            Microsoft.SqlServer.Dts.Runtime.Connections connections, 
            Microsoft.SqlServer.Dts.Runtime.Variables variables, 
            Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 metaData, 
            System.IServiceProvider serviceProvider)
        {
            // The view model is created before InitializeComponent so that bindings already find a
            // DataContext when the XAML loads.
            this.viewModel = new AddressVerificationViewModel(metaData, new DialogService());
            this.DataContext = this.viewModel;
            // The view model requests closing through this event instead of referencing the
            // window.
            this.viewModel.RequestClose += Close;

            // The theme is set only when none is present, so an application-wide theme chosen by
            // another window is not overridden.
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Theme();
            }

            // Named controls such as CTL_Footer and CTL_Header are null until this call, so the
            // steps below must follow it.
            this.InitializeComponent();

            this.ComponentLevel = ComponentLevelEnum.Professional;
            this.HelpId = "taskfactory-help-addressverificationtransform";

            // The footer gets its own view model holding this window, separate from the form's
            // DataContext.
            this.CTL_Footer.DataContext = new FooterControlViewModel(this);

            // Load Window Icon
            try
            {
                // Failures loading the icon or header image are swallowed, so a missing resource
                // leaves the default and never stops the dialog opening.
                this.Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.AddressVerification.UI.Resources.AddressVerification.ico");
            }
            catch (System.Exception ex)
            {
            }

            // Load Image On Header
            try
            {
                this.CTL_Header.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.AddressVerification.UI.Resources.AddressVerification_50.png");
            }
            catch (System.Exception ex)
            {
            }
        }

        /// <summary>
        /// Event handler for the selection change event that is for the list box that contains the
        /// steps.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The arguments.</param>
        private void StepsListBox_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // A non-ListBox sender or a selection that is not a ListItem gives null, which is
            // passed on to StepChanged.
            var selectedItem = (sender as ListBox)?.SelectedItem as global::ListItem;
            viewModel.StepChanged(selectedItem);
        }
    }
}
