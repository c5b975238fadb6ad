/*
 * A WPF control for editing a SQL Server location that keeps a private view model in step with its
 * public dependency properties. The constructor builds the view model, makes it the DataContext of
 * Root and subscribes to password-box and view-model changes. Values set on the control reach the
 * view model through the shared PropertyChangedCallback. Password, ConnectionString and
 * SelectedChildItemName changes raised by the view model are copied back onto the control. Both
 * directions compare values with ordinal equality before writing, so an unchanged value is not
 * sent back across.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Sql.Properties;
using GarbeNix.UI.Sql.ViewModels;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Dialog;

namespace GarbeNix.UI.Sql.Controls
{
    public partial class SqlServerLocationEditor
    {
        /// <summary>
        /// Assigned once in the constructor; the static PropertyChangedCallback reaches it through
        /// the editor instance it receives.
        /// </summary>
        private readonly SqlServerLocationEditorViewModel _viewModel;

        public SqlServerLocationEditor()
        {
            InitializeComponent();

            // Setting the DataContext on Root rather than on the control leaves the control's own
            // DataContext alone, so bindings placed on the control from outside still resolve
            // against the host's context.
            Root.DataContext = _viewModel =
                new SqlServerLocationEditorViewModel(
                    new DispatcherWrapper(Dispatcher),
                    DialogProviderFactory.ForWpfObject(this, Strings.SqlServerLocationEditor_SQL_Server_source));
            // PasswordBox.Password is not a dependency property and cannot be bound, so the event
            // is wired by hand and mirrored in ViewModelOnPropertyChanged.
            PasswordBox.PasswordChanged += PasswordBoxOnPasswordChanged;
            _viewModel.PropertyChanged += ViewModelOnPropertyChanged;
        }

        /// <summary>
        /// Loads child items lazily on first open and is a no-op once the view model reports them
        /// loaded.
        /// </summary>
        private void ChildItemsDropDownOpened(object sender, EventArgs e)
        {
            if (!_viewModel.ChildItemsLoaded)
            {
                // The dropdown is closed at once so it is not shown empty while loading runs; the
                // completion callback reopens it.
                ChildItemsDropDown.IsDropDownOpen = false;
                // BeginInvoke queues the reopen on the control's dispatcher, so it runs on the UI
                // thread whichever thread calls the callback; reopening raises DropDownOpened
                // again, which does nothing if ChildItemsLoaded is true by then.
                _viewModel.LoadChildItems(
                    () => Dispatcher.BeginInvoke(new Action(() => ChildItemsDropDown.IsDropDownOpen = true)));
            }
        }

        private void PasswordBoxOnPasswordChanged(object sender, RoutedEventArgs routedEventArgs)
        {
            _viewModel.Password = PasswordBox.Password;
        }

        /// <summary>
        /// Copies only the three listed view-model properties back to the control; other names fall
        /// through the switch unchanged.
        /// </summary>
        private void ViewModelOnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs propertyChangedEventArgs)
        {
            switch (propertyChangedEventArgs.PropertyName)
            {
                case "Password":
                    // Assigning PasswordBox.Password raises PasswordChanged, which writes back to
                    // the view model, so the ordinal check skips the write when the box already
                    // holds the same text.
                    if (!PasswordBox.Password.Equals(_viewModel.Password, StringComparison.Ordinal))
                    {
                        PasswordBox.Password = _viewModel.Password;
                    }
                    break;
                case "ConnectionString":
                    // Setting ConnectionString runs PropertyChangedCallback, which compares again
                    // and so does not push an equal string back into the view model; the static
                    // string.Equals also handles a null on either side.
                    if (!string.Equals(ConnectionString, _viewModel.ConnectionString, StringComparison.Ordinal))
                    {
                        ConnectionString = _viewModel.ConnectionString;
                    }
                    break;
                case "SelectedChildItemName":
                    // The callback forwards SelectedChildItemName to the view model without
                    // comparing, so this guard is the only thing keeping an equal value from being
                    // written back.
                    if (!string.Equals(SelectedChildItemName, _viewModel.SelectedChildItemName, StringComparison.Ordinal))
                    {
                        SelectedChildItemName = _viewModel.SelectedChildItemName;
                    }
                    break;
            }
        }

        /// <summary>
        /// Validation is decided entirely by the view model; the control adds no checks of its own.
        /// </summary>
        public ValidationResult CheckValidity()
        {
            return _viewModel.CheckValidity();
        }

        #region Dependency Properties
            /// <summary>
            /// A loader that returns child item names; it is handed to the view model unchanged and
            /// presumably used by LoadChildItems.
            /// </summary>
            [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Necessary")]
            public Func<string, IEnumerable<string>> ChildItemsLoader
            {
                get { return (Func<string, IEnumerable<string>>)GetValue(ChildItemsLoaderProperty); }
                set { SetValue(ChildItemsLoaderProperty, value); }
            }

            public string ChildItemsName
            {
                get { return (string)GetValue(ChildItemsNameProperty); }
                set { SetValue(ChildItemsNameProperty, value); }
            }

            public bool ChildItemsVisible
            {
                get { return (bool)GetValue(ChildItemsVisibleProperty); }
                set { SetValue(ChildItemsVisibleProperty, value); }
            }

            public string ConnectionString
            {
                get { return (string)GetValue(ConnectionStringProperty); }
                set { SetValue(ConnectionStringProperty, value); }
            }

            public bool FindLocalServersEnabled
            {
                get { return (bool)GetValue(FindLocalServersEnabledProperty); }
                set { SetValue(FindLocalServersEnabledProperty, value); }
            }

            public bool IntegratedSecurityAllowed
            {
                get { return (bool) GetValue(IntegratedSecurityAllowedProperty); }
                set { SetValue(IntegratedSecurityAllowedProperty, value); }
            }

            public string SelectedChildItemName
            {
                get { return (string)GetValue(SelectedChildItemNameProperty); }
                set { SetValue(SelectedChildItemNameProperty, value); }
            }

            public bool SqlServerSecurityAllowed
            {
                get { return (bool)GetValue(SqlServerSecurityAllowedProperty); }
                set { SetValue(SqlServerSecurityAllowedProperty, value); }
            }

            public static readonly DependencyProperty ChildItemsLoaderProperty =
                DependencyProperty.Register("ChildItemsLoader", typeof(Func<string, IEnumerable<string>>), typeof(SqlServerLocationEditor),
                                            new PropertyMetadata(null, PropertyChangedCallback));

            public static readonly DependencyProperty ChildItemsNameProperty =
                DependencyProperty.Register("ChildItemsName", typeof(string), typeof(SqlServerLocationEditor),
                                            new PropertyMetadata(null, PropertyChangedCallback));

            public static readonly DependencyProperty ChildItemsVisibleProperty =
                DependencyProperty.Register("ChildItemsVisible", typeof(bool), typeof(SqlServerLocationEditor),
                                            new PropertyMetadata(false, PropertyChangedCallback));

            public static readonly DependencyProperty ConnectionStringProperty =
                DependencyProperty.Register("ConnectionString", typeof(string), typeof(SqlServerLocationEditor),
                                            new PropertyMetadata(null, PropertyChangedCallback));

            /// <summary>
            /// WPF does not raise the changed callback for a registered default, so these true and
            /// false defaults reach the view model only when the property is actually set.
            /// </summary>
            public static readonly DependencyProperty FindLocalServersEnabledProperty =
                DependencyProperty.Register("FindLocalServersEnabled", typeof(bool), typeof(SqlServerLocationEditor),
                                            new PropertyMetadata(true, PropertyChangedCallback));

            public static readonly DependencyProperty IntegratedSecurityAllowedProperty =
                DependencyProperty.Register("IntegratedSecurityAllowed", typeof (bool), typeof (SqlServerLocationEditor),
                                            new PropertyMetadata(true, PropertyChangedCallback));

            public static readonly DependencyProperty SelectedChildItemNameProperty =
                DependencyProperty.Register("SelectedChildItemName", typeof(string), typeof(SqlServerLocationEditor),
                                            new PropertyMetadata(null, PropertyChangedCallback));

            public static readonly DependencyProperty SqlServerSecurityAllowedProperty =
                DependencyProperty.Register("SqlServerSecurityAllowed", typeof(bool), typeof(SqlServerLocationEditor),
                                            new PropertyMetadata(true, PropertyChangedCallback));

            /// <summary>
            /// One callback serves every dependency property here and branches on e.Property to
            /// copy the new value into the matching view-model property.
            /// </summary>
            private static void PropertyChangedCallback(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs e)
            {
                var sqlServerLocationEditor = dependencyObject as SqlServerLocationEditor;
                // The callback is only registered for SqlServerLocationEditor, but the type test
                // makes any other object a silent no-op.
                if (sqlServerLocationEditor == null)
                {
                    return;
                }

                if (e.Property == ConnectionStringProperty)
                {
                    // A null connection string is turned into an empty string, so a host that
                    // binds null sends "" to the view model; for example, a null value against a
                    // view model already holding "" causes no write.
                    var connectionString = e.NewValue as string ?? string.Empty;
                    if (!connectionString.Equals(sqlServerLocationEditor._viewModel.ConnectionString, StringComparison.Ordinal))
                    {
                        sqlServerLocationEditor._viewModel.ConnectionString = connectionString;
                    }
                }
                else if (e.Property == SqlServerSecurityAllowedProperty)
                {
                    // The cast runs only after the type test, so a value that is not a bool leaves
                    // the view model unchanged.
                    if (e.NewValue is bool)
                    {
                        sqlServerLocationEditor._viewModel.SqlServerSecurityAllowed = (bool) e.NewValue;
                    }
                }
                else if(e.Property == IntegratedSecurityAllowedProperty)
                {
                    if (e.NewValue is bool)
                    {
                        sqlServerLocationEditor._viewModel.IntegratedSecurityAllowed = (bool)e.NewValue;
                    }
                }
                else if (e.Property == FindLocalServersEnabledProperty)
                {
                    if (e.NewValue is bool)
                    {
                        sqlServerLocationEditor._viewModel.FindLocalServersEnabled = (bool)e.NewValue;
                    }
                }
                else if (e.Property == ChildItemsVisibleProperty)
                {
                    if (e.NewValue is bool)
                    {
                        sqlServerLocationEditor._viewModel.ChildItemsVisible = (bool)e.NewValue;
                    }
                }
                else if (e.Property == ChildItemsNameProperty)
                {
                    // Forwarded on every change with no equality check; a null value clears the
                    // view model's name.
                    sqlServerLocationEditor._viewModel.ChildItemsName = e.NewValue as string;
                }
                else if (e.Property == ChildItemsLoaderProperty)
                {
                    // The delegate is passed through as is; setting the property to null clears
                    // the view model's loader.
                    sqlServerLocationEditor._viewModel.ChildItemsLoader = e.NewValue as Func<string, IEnumerable<string>>;
                }
                else if (e.Property == SelectedChildItemNameProperty)
                {
                    // Unlike ConnectionString, null is passed through rather than turned into an
                    // empty string.
                    sqlServerLocationEditor._viewModel.SelectedChildItemName = e.NewValue as string;
                }
            }
        #endregion
    }
}
