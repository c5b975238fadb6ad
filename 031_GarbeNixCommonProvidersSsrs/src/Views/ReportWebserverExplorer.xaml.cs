/*
 * Lets an explorer panel mirror four view-model values: the constructor binds IsBusy, IsLeft,
 * SelectedWebserver and Webservers two-way to the same-named properties on the DataContext, so a
 * change on either side reaches the other. The control registers no messenger handlers and keeps
 * no state beyond these dependency properties.
 */
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Data;
using GalaSoft.MvvmLight.Messaging;
using GalaSoft.MvvmLight.Threading;
using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Providers.Ssrs.Models;
using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace GarbeNix.Common.Providers.Ssrs.Views
{
    /// <summary>
    /// Interaction logic for ReportWebserverExplorer.xaml
    /// </summary>
    public partial class ReportWebserverExplorer : UserControl
    {
        #region Dependency Properties
        /// <summary>
        /// Identifies the <see cref="IsBusy"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty IsBusyProperty = DependencyProperty.Register(nameof(IsBusy), typeof(bool), typeof(ReportWebserverExplorer), new PropertyMetadata(false));
        /// <summary>
        /// Defaults to false until the binding to the DataContext's IsBusy supplies a value.
        /// </summary>
        public bool IsBusy
        {
            get => (bool)GetValue(IsBusyProperty);
            set => SetValue(IsBusyProperty, value);
        }

        /// <summary>
        /// Identifies the <see cref="IsLeft"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty IsLeftProperty = DependencyProperty.Register(nameof(IsLeft), typeof(bool), typeof(ReportWebserverExplorer), new PropertyMetadata(false));
        /// <summary>
        /// Defaults to false; mirrors the view model's IsLeft through the two-way binding.
        /// </summary>
        public bool IsLeft
        {
            get => (bool)GetValue(IsLeftProperty);
            set => SetValue(IsLeftProperty, value);
        }

        /// <summary>
        /// Identifies the <see cref="SelectedWebserver"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty SelectedWebserverProperty = DependencyProperty.Register(nameof(SelectedWebserver), typeof(Webserver), typeof(ReportWebserverExplorer));
        /// <summary>
        /// No default metadata is given, so it is null until the DataContext provides one; a value
        /// set here is written back to the view model's SelectedWebserver.
        /// </summary>
        public Webserver SelectedWebserver
        {
            get => (Webserver)GetValue(SelectedWebserverProperty);
            set => SetValue(SelectedWebserverProperty, value);
        }

        /// <summary>
        /// Identifies the <see cref="Webservers"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty WebserversProperty = DependencyProperty.Register(nameof(Webservers), typeof(ObservableCollection<Webserver>), typeof(ReportWebserverExplorer));
        /// <summary>
        /// Null until bound; because the binding is two-way, assigning a new collection here also
        /// replaces the view model's collection.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "WPF view models need tobe able to bind new collections to a view-model property.")]
        public ObservableCollection<Webserver> Webservers
        {
            get => (ObservableCollection<Webserver>)GetValue(WebserversProperty);
            set => SetValue(WebserversProperty, value);
        }
        #endregion

        public ReportWebserverExplorer()
        {
            // Applies a Telerik theme only when the application has none, leaving an existing
            // theme in place.
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            InitializeComponent();
            // Each binding has only a path, so it resolves against whatever DataContext the
            // control inherits and re-resolves when that DataContext changes.
            SetBinding(IsBusyProperty, new Binding(nameof(IsBusy)) { Mode = BindingMode.TwoWay });
            SetBinding(IsLeftProperty, new Binding(nameof(IsLeft)) { Mode = BindingMode.TwoWay });
            SetBinding(SelectedWebserverProperty, new Binding(nameof(SelectedWebserver)) { Mode = BindingMode.TwoWay });
            SetBinding(WebserversProperty, new Binding(nameof(Webservers)) { Mode = BindingMode.TwoWay });
        }
    }
}
