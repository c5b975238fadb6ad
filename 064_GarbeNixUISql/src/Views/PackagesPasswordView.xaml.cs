/*
 * Code-behind for a WPF dialog that collects package passwords and is paired with its view model
 * through an instance ID. The constructor binds the title and the ID to the DataContext and keeps
 * the file objects and SQL Server versions it receives. When the window loads, it registers again
 * for PackagePasswordsPostedMessage under the bound ID. It then sends those collections in a
 * PackagePasswordsLoadedMessage with the same token. A later posted message sets DialogResult to
 * true, which ends the dialog.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Data;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Wrappers;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

#endregion

namespace GarbeNix.UI.Sql.Views
{
    /// <summary>
    ///     Interaction logic for PackagesPasswordView.xaml
    /// </summary>
    [SuppressMessage(
        "Microsoft.Performance",
        "CA1823:AvoidUnusedPrivateFields"
        )]
    public partial class PackagesPasswordView
    {
        #region Static Fields

        /// <summary>
        /// The name under which ViewModelInstanceIdProperty is registered.
        /// </summary>
        public const string ViewModelInstanceIdPropertyName = "ViewModelInstanceId";
        private const string DialogTitlePropertyName = "DialogTitle";

        #endregion

        #region Dependency properties

        /// <summary>
        /// Its change callback copies each new value into the window's Title, so the caption
        /// follows the bound view model property.
        /// </summary>
        public static readonly DependencyProperty DialogTitleProperty =
            DependencyProperty.Register(DialogTitlePropertyName, typeof (string), typeof (PackagesPasswordView),
                new PropertyMetadata(null, OnDialogTitlePropertyChanged));

        /// <summary>
        /// Registered without metadata, so it holds Guid.Empty until the binding supplies a value.
        /// </summary>
        public static readonly DependencyProperty ViewModelInstanceIdProperty =
            DependencyProperty.Register(ViewModelInstanceIdPropertyName, typeof (Guid), typeof (PackagesPasswordView));

        #endregion

        #region Fields

        /// <summary>
        /// Both collections are held unchanged until load and are then passed on in the loaded
        /// message.
        /// </summary>
        private readonly IEnumerable<SqlServerVersion> _availableSqlServerVersions;
        private readonly IEnumerable<FileSystemObject> _fileSystemObjectsRequiringPasswords;

        #endregion

        #region Constructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="PackagesPasswordView" /> type.
        /// </summary>
        public PackagesPasswordView(IEnumerable<FileSystemObject> fileSystemObjectsRequiringPasswords, IEnumerable<SqlServerVersion> availableSqlServerVersions)
        {
            // A Telerik application theme is set only when none exists yet, and before
            // InitializeComponent so it is in place before the XAML elements are created.
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            InitializeComponent();

            // Neither binding names a source, so both read DialogTitle and InstanceId from
            // whatever DataContext the window gets.
            SetBinding(DialogTitleProperty, new Binding(DialogTitlePropertyName));
            SetBinding(ViewModelInstanceIdProperty, new Binding("InstanceId"));

            _availableSqlServerVersions = availableSqlServerVersions;
            _fileSystemObjectsRequiringPasswords = fileSystemObjectsRequiringPasswords;

            // The token is read at this point, before a DataContext is likely set, so it may be
            // the empty Guid. It is registered again with the bound ID once the window has loaded.
            // The false argument means derived message types are not received.
            Messenger.Default.Register<PackagePasswordsPostedMessage>(
                this,
                ViewModelInstanceId,
                false,
                message =>
                {
                    DialogResult = true;
                });
        }

        #endregion

        #region Instance Properties

        public string DialogTitle
        {
            get
            {
                return (string) GetValue(DialogTitleProperty);
            }
            set
            {
                SetValue(DialogTitleProperty, value);
            }
        }

        public Guid ViewModelInstanceId
        {
            get
            {
                return (Guid) GetValue(ViewModelInstanceIdProperty);
            }
            set
            {
                SetValue(ViewModelInstanceIdProperty, value);
            }
        }

        #endregion

        #region Static Methods

        private static void OnDialogTitlePropertyChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs args)
        {
            // Any object other than this view is ignored.
            PackagesPasswordView passwordView = dependencyObject as PackagesPasswordView;

            if (passwordView == null)
            {
                return;
            }

            // A value that isn't a string becomes a null title.
            passwordView.Title = args.NewValue as string;
        }

        #endregion

        #region Event Handling

        private void WindowLoaded(object sender, RoutedEventArgs e)
        {
            // Removes every PackagePasswordsPostedMessage registration of this window, including
            // the one made in the constructor, so only one handler remains.
            Messenger.Default.Unregister<PackagePasswordsPostedMessage>(this);
            Messenger.Default.Register<PackagePasswordsPostedMessage>(
                this,
                ViewModelInstanceId,
                false,
                message =>
                {
                    // Setting DialogResult closes the window and returns true to the caller of
                    // ShowDialog.
                    DialogResult = true;
                });

            // Only recipients registered with this same ID token receive the collections, so
            // several open dialogs don't see each other's data.
            Messenger.Default.Send(
                new PackagePasswordsLoadedMessage(_fileSystemObjectsRequiringPasswords, _availableSqlServerVersions),
                ViewModelInstanceId
                );
        }

        #endregion
    }
}
