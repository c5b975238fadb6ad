/*
 * A dialog view for choosing a SQL Server version that works with its view model through bindings
 * and the MVVM Light messenger instead of direct calls. Two dependency properties are bound to the
 * DataContext's InstanceId and SelectedSsisVersion. The instance id then serves as the messenger
 * token, so the messages sent on load and unload reach only recipients registered with that token.
 * The versions passed to the constructor are posted when the view loads.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

using GalaSoft.MvvmLight.Messaging;

using GarbeNix.Common.Enums;
using GarbeNix.Common.Messages;

using Telerik.Windows.Controls;

namespace GarbeNix.UI.Sql.Views
{
    public partial class SelectSsisVersionView
    {
        public const string SelectedSqlServerVersionPropertyName = "SelectedSqlServerVersion";
        public const string ViewModelInstanceIdPropertyName = "ViewModelInstanceId";

        /// <summary>
        /// Registered without metadata, so the bindings set in the constructor flow one way, from
        /// the view model to this view, and the defaults are Guid.Empty and the enum's default.
        /// </summary>
        public static readonly DependencyProperty SelectedSqlServerVersionProperty = DependencyProperty.Register(SelectedSqlServerVersionPropertyName, typeof(SqlServerVersion), typeof(SelectSsisVersionView));
        public static readonly DependencyProperty ViewModelInstanceIdProperty = DependencyProperty.Register(ViewModelInstanceIdPropertyName, typeof(Guid), typeof(SelectSsisVersionView));
        
        private readonly IEnumerable<SqlServerVersion> _availableSqlServerVersions;

        /// <summary>
        /// The parameterless form posts an empty version list when the view loads.
        /// </summary>
        public SelectSsisVersionView() : this(Enumerable.Empty<SqlServerVersion>())
        {
            
        }

        public SelectSsisVersionView(IEnumerable<SqlServerVersion> availableSqlServerVersions)
        {
            if (StyleManager.ApplicationTheme == null)
                StyleManager.ApplicationTheme = new Windows8Theme();

            InitializeComponent();

            // Paths with no Source resolve against DataContext, so both values keep their defaults
            // until a DataContext with these properties is assigned.
            SetBinding(ViewModelInstanceIdProperty, new Binding("InstanceId"));
            SetBinding(SelectedSqlServerVersionProperty, new Binding("SelectedSsisVersion"));

            _availableSqlServerVersions = availableSqlServerVersions;
        }

        public SqlServerVersion SelectedSqlServerVersion
        {
            get {  return (SqlServerVersion) GetValue(SelectedSqlServerVersionProperty); }
            set { SetValue(SelectedSqlServerVersionProperty,value); }
        }

        public Guid ViewModelInstanceId
        {
            get { return (Guid)GetValue(ViewModelInstanceIdProperty); }
            set { SetValue(ViewModelInstanceIdProperty, value); }
        }

        private void OkButtonClick(object sender, RoutedEventArgs e)
        {
            // Only accepts; the caller reads the chosen version from SelectedSqlServerVersion.
            DialogResult = true;
        }

        private void WindowLoaded(object sender, RoutedEventArgs e)
        {
            // Sent on Loaded rather than in the constructor, so the token is read after the
            // binding has had a chance to take the DataContext's InstanceId.
            Messenger.Default.Send(new AvailableSqlServerVersionsPostedMessage(this, _availableSqlServerVersions), ViewModelInstanceId);
        }

        private void WindowUnloaded(object sender, RoutedEventArgs e)
        {
            // Uses the same token, so the recipient that got the version list can react to the
            // view going away.
            Messenger.Default.Send(new UnloadedMessage(), ViewModelInstanceId);
        }
    }
}
