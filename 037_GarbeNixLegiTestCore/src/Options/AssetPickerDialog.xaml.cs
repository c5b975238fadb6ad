/*
 * Code-behind for the asset picker window: once its markup is loaded, it builds the view model
 * from a dispatcher wrapper, a dialog provider titled from localized strings and the AssetEditor
 * element, and uses that model as the data context.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.UI.Helper;

using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Options
{
	public partial class AssetPickerDialog
	{
		public AssetPickerDialog( Guid token, ITestSuite owningSuite, IEnumerable<Guid> assetGroupOrUniqueIds, ITestElement element, string optionName )
		{
			if ( owningSuite == null )
			{
				throw new ArgumentNullException( "owningSuite" );
			}
			InitializeComponent();
			// InitializeComponent has to run first so that Dispatcher and AssetEditor exist before
			// they are passed on; one instance is stored in both DataContext and ViewModel.
			DataContext = ViewModel = new AssetPickerDialogViewModel( token, new DispatcherWrapper( Dispatcher ), VsDialogProviderFactory.CreateDialogProvider( this, Core.Properties.Strings.AssetPickerDialog_AssetPickerDialog_Asset_Picker ), owningSuite, assetGroupOrUniqueIds, AssetEditor, element, optionName );
		}
		public AssetPickerDialogViewModel ViewModel { get; private set; }
	}
}
