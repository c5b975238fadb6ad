/*
 * Hosts the settings window and relays refresh notifications from its view model to whoever opened
 * it. The constructor binds ViewModelInstanceId to the data context's InstanceId and subscribes to
 * RefreshMessage under that id. OnRefresh then re-sends each message under the caller's id given
 * at construction.
 */
namespace GarbeNix.Common.Providers.Ssrs.Views
{
    using GalaSoft.MvvmLight.Messaging;
    using GalaSoft.MvvmLight.Threading;
    using GarbeNix.Common.Providers.Ssrs.Messages;
    using GarbeNix.Common.Providers.Ssrs.ViewModels;
    using System;
    using System.Windows;
    using System.Windows.Data;
    using Telerik.Windows.Controls;


    /// <summary>
    /// Interaction logic for ApplicationSettingsView.xaml
    /// </summary>
    public partial class ApplicationSettingsView : Window
    {
        /// <summary>
        /// The dependency property gives the view model's InstanceId a binding target, so it can be
        /// read in code.
        /// </summary>
        public const string ViewModelInstanceIdPropertyName = "ViewModelInstanceId";
        public static readonly DependencyProperty ViewModelInstanceIdProperty = DependencyProperty.Register(ViewModelInstanceIdPropertyName, typeof(Guid), typeof(ApplicationSettingsView));


        /// <summary>
        /// Token used to re-send refresh messages to the component that opened this window.
        /// </summary>
        private Guid _callingId;

        public ApplicationSettingsView(Guid callingId)
        {
            _callingId = callingId;

            // A theme set earlier elsewhere in the application is kept; Windows8Theme is only the
            // fallback.
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            DispatcherHelper.Initialize();
            InitializeComponent();

            // The binding must come before the registration below, because registration reads the
            // bound id.
            SetBinding(ViewModelInstanceIdProperty, new Binding("InstanceId"));
            // The token is the value read at this moment; a later change to ViewModelInstanceId
            // leaves this subscription on the old id.
            Messenger.Default.Register<RefreshMessage>(this, this.ViewModelInstanceId, this.OnRefresh);

        }

        public Guid ViewModelInstanceId
        {
            get { return (Guid)GetValue(ViewModelInstanceIdProperty); }
            set { SetValue(ViewModelInstanceIdProperty, value); }
        }

        /// <summary>
        /// A null message is ignored; any other message is sent on unchanged under _callingId.
        /// </summary>
        private void OnRefresh(RefreshMessage message)
        {
            if (message == null)
            {
                return;
            }
            Messenger.Default.Send<RefreshMessage>(message,_callingId);
        }

        /// <summary>
        /// The handler only closes the window.
        /// </summary>
        private void SaveButton_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
    }
}
