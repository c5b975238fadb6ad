/*
 * Hosts a wizard editor in a dialog window whose title the caller supplies. The constructor
 * rejects a null editor or an empty title. It then binds a view model built from this window's
 * dispatcher, a dialog provider and the editor. Once loaded, the window grows until the editor
 * reaches its desired minimum size. Whenever the editor's active page changes, that page's
 * container in PagesControl is scrolled into view.
 */
#region Using Directives

using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.VsExtension.ViewModels;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

#endregion

namespace GarbeNix.LegiTest.VsExtension.Views
{
    [ComVisible( false )]
    public partial class NewItemWizardDialog : Window
    {
        #region Fields

        private readonly WizardEditor _editor;

        #endregion

        #region Constructors

        public NewItemWizardDialog( WizardEditor editor, string title )
        {
            if( null == editor )
            {
                throw new ArgumentNullException( "editor" );
            }
            else if( string.IsNullOrEmpty( title ) )
            {
                throw new ArgumentNullException( "title" );
            }

            this.InitializeComponent();

            // Set after InitializeComponent so it replaces any title the markup assigns.
            this.Title = title;
            _editor = editor;

            base.DataContext = new NewItemWizardDialogViewModel(
                new DispatcherWrapper( this.Dispatcher ),
                VsDialogProviderFactory.CreateDialogProvider(
                    this, VsExtension.Resources.NewItemWizardDialog_NewItemWizardDialog_Add_Test_Suite ),
                editor );

            editor.PropertyChanged += this.EditorPropertyChanged;
            this.Loaded += this.OnLoaded;
        }

        #endregion

        #region Event Handlers

        private void OnLoaded( object sender, RoutedEventArgs routedEventArgs )
        {
            // NaN means no minimum was requested; otherwise the shortfall is added, e.g. a minimum
            // of 600 with an actual width of 450 widens the window by 150.
            if( false == Double.IsNaN( _editor.DesiredMinimumWidth ) &&
                _editor.ActualWidth < _editor.DesiredMinimumWidth )
            {
                this.Width += _editor.DesiredMinimumWidth - _editor.ActualWidth;
            }

            if( false == Double.IsNaN( _editor.DesiredMinimumHeight ) &&
                _editor.ActualHeight < _editor.DesiredMinimumHeight )
            {
                this.Height += _editor.DesiredMinimumHeight - _editor.ActualHeight;
            }
        }

        private void EditorPropertyChanged( object sender, PropertyChangedEventArgs e )
        {
            // Only ActivePage changes matter here; ContainerFromItem may return null when no
            // container exists for the page yet, and the null-conditional call then skips
            // scrolling.
            if( "ActivePage" != e.PropertyName )
            {
                return;
            }

            ( PagesControl.ItemContainerGenerator.ContainerFromItem( _editor.ActivePage ) as FrameworkElement )
                ?.BringIntoView();
        }

        #endregion
    }
}
