using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Sql.Views;
using Telerik.Windows.Controls;

namespace GarbeNix.UI.Sql.Dialog
{
    /// <summary>
    /// This dialog allows a user to select packages and content items that will go in them.
    /// </summary>
    public partial class SelectSsisPackagesDialog
    {
        /// <summary>
        /// Represents the property name of the
        /// <see cref="ViewModelInstanceId"/> property of the
        /// <see cref="SelectSsisPackagesDialog"/>.
        /// </summary>
        public const string ViewModelInstanceIdPropertyName = "ViewModelInstanceId";

        /// <summary>
        /// Represents the <see cref="DependencyProperty"/> that
        /// defines the <see cref="ViewModelInstanceId"/> of the
        /// <see cref="SelectSsisPackagesDialog"/>.
        /// </summary>
        public static readonly DependencyProperty ViewModelInstanceIdProperty = DependencyProperty.Register(ViewModelInstanceIdPropertyName, typeof(Guid), typeof(SelectSsisPackagesDialog));

        /// <summary>
        /// Constructs a new instance of a <see cref="SelectSsisPackagesDialog"/>.
        /// </summary>
        public SelectSsisPackagesDialog()
            : this(false)
        {
        }

        /// <summary>
        /// Constructs a new instance of a <see cref="SelectSsisPackagesDialog"/> with the specified value for <paramref name="isHierarchicalSelectionAllowed"/>.
        /// </summary>
        /// <param name="isHierarchicalSelectionAllowed">
        /// If this is true, then if user selects a package in which not all items
        /// are selected, then the package itself will be checked showing an
        /// indeterminate state until the user checks the package itself.
        /// </param>
        public SelectSsisPackagesDialog(bool isHierarchicalSelectionAllowed)
        {
            // PackagesView exists only after InitializeComponent, so both of the following lines
            // depend on it having run first.
            InitializeComponent();

            PackagesView.IsHierarchicalSelectionAllowed = isHierarchicalSelectionAllowed;
            // The dialog takes the view's own instance id, so the Loaded message below is
            // addressed with the token that view's model listens for.
            ViewModelInstanceId = PackagesView.InternalViewModelInstanceId;
        }

        /// <summary>
        /// Gets or sets the assigned hwnd for this window.
        /// </summary>
        public IntPtr AssignedHandle
        {
            get;
            set;
        }

        /// <summary>
        /// A random identifier given to this view instance that the view binds to.
        /// </summary>
        public Guid ViewModelInstanceId
        {
            get { return (Guid)GetValue(ViewModelInstanceIdProperty); }
            set { SetValue(ViewModelInstanceIdProperty, value); }
        }

        /// <summary>
        /// Occurs when this window is closed.
        /// </summary>
        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);
            // The view is unregistered from the shared default Messenger when the window closes.
            // Without this, it would stay registered and keep receiving messages after the dialog
            // is gone.
            Messenger.Default.Unregister(PackagesView);
        }

        private void CancelButtonClick(object sender, RoutedEventArgs e)
        {
            // Setting DialogResult closes the modal window and returns this value from ShowDialog.
            DialogResult = false;
        }

        private void OkButtonClick(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            // The token limits delivery to recipients registered with this dialog's id, so other
            // open instances ignore this Loaded message.
            Messenger.Default.Send(new LoadedMessage(), ViewModelInstanceId);
        }
    }
}
