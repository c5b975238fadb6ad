/*
 * A WPF editor for a connection asset: the user picks an ADO.NET provider and edits a connection
 * string by typing, through the connection dialog, or by copying a connection that another object
 * in the suite already holds. SetTypedAsset loads the asset's values into the text box and
 * provider combo box, edits ask the base editor for a commit, and CommitTypedAsset writes the
 * controls back to the asset. Providers are matched by invariant name, ignoring case, and a name
 * with no matching entry leaves nothing selected. Testing resolves suite parameters and then opens
 * a connection on a background task, returning to the UI through the dispatcher.
 */
using GalaSoft.MvvmLight;

using GarbeNix.Common;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Refactoring;
using GarbeNix.LegiTest.DataComparison.Helper;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.VisualStudioExtensibility.Helper;
using System;
using System.Reflection;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Controls;
using System.Windows.Media;
using System.Threading.Tasks;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
	/// <summary>
	/// Interaction logic for ConnectionAssetEditor.xaml
	/// </summary>
	public partial class ConnectionAssetEditor
	{
		#region Initialization

		/// <summary>
		/// Initializes a new instance of the <see cref="ConnectionAssetEditor"/> class.
		/// </summary>
		/// <param name="owningSuite">The suite.</param>
		public ConnectionAssetEditor(ITestSuite owningSuite)
			: base(owningSuite)
		{
			// Creates the XAML controls that every handler below reads or writes, so it must run
			// before anything touches them.
			InitializeComponent();

			// The provider list is filled once the control has loaded rather than in the
			// constructor.
			Loaded += OnLoaded;
		}

		private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
		{
			// Unsubscribing first keeps a later Loaded event from adding the provider entries a
			// second time.
			Loaded-= OnLoaded;

			ProviderEntryHelper.GetProviderEntries().Each(x => ProviderComboBox.Items.Add(x));

			// Preselects the asset's provider, or System.Data.SqlClient when no asset is set yet.
			String sqlClientProvider = Asset != null ? Asset.ProviderInvariantName : "System.Data.SqlClient";
			ProviderComboBox.SelectedItem = ProviderComboBox.Items.OfType<ProviderEntry>().FirstOrDefault(x =>
				string.Equals(x.InvariantName, sqlClientProvider, StringComparison.OrdinalIgnoreCase));
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Copies the data from the UI to the UserInterfaceDetail.
		/// </summary>
		protected override void CommitTypedAsset()
		{
			// The connection string is stored exactly as typed; suite parameters are resolved only
			// when the connection is tested.
			Asset.ConnectionString = ConnectionStringTextBox.Text;
			var providerEntry = ProviderComboBox.SelectedItem as ProviderEntry;

			// With no provider selected, the asset keeps the provider name it already had.
			if (providerEntry != null)
			{
				Asset.ProviderInvariantName = providerEntry.InvariantName;
				ProviderComboBox.SelectedItem = ProviderComboBox.Items.OfType<ProviderEntry>().FirstOrDefault(x =>
					string.Equals(x.InvariantName, Asset.ProviderInvariantName, StringComparison.OrdinalIgnoreCase));
			}
		}

		/// <summary>
		/// Sets the asset.
		/// </summary>
		/// <param name="asset">The UI detail.</param>
		protected override void SetTypedAsset(ConnectionAsset asset)
		{
			// A null asset leaves the text box unchanged and falls back to selecting the SqlClient
			// entry.
			if (null != asset)
			{
				ConnectionStringTextBox.Text = asset.ConnectionString;
				ProviderComboBox.SelectedItem = ProviderComboBox.Items.OfType<ProviderEntry>().FirstOrDefault(x =>
					string.Equals(x.InvariantName, asset.ProviderInvariantName, StringComparison.OrdinalIgnoreCase));
			}
			else
			{
				ProviderComboBox.SelectedItem = ProviderComboBox.Items.OfType<ProviderEntry>().FirstOrDefault(x =>
					string.Equals(x.InvariantName, "System.Data.SqlClient", StringComparison.OrdinalIgnoreCase));
			}
		}

		private void OnTextChanged(object sender, TextChangedEventArgs e)
		{
			// A commit is requested only while both an asset and a suite are attached. Hiding the
			// status grid removes an earlier test's success mark, which no longer describes the
			// edited values.
			if (Asset != null && Suite != null)
			{
				RaiseCommitRequired();
				StatusGrid.Visibility = Visibility.Collapsed;
			}
		}

		private void OnProviderSelected(object sender, RoutedEventArgs e)
		{
			if (Asset != null && Suite != null)
			{
				RaiseCommitRequired();
				StatusGrid.Visibility = Visibility.Collapsed;
			}
		}

		[SuppressMessage("Microsoft.Design",
			"CA1031:DoNotCatchGeneralExceptionTypes",
			Justification = "Exceptions can't be predicted")]
		private void ConfigureConnectionClick(object sender, RoutedEventArgs e)
		{
			// Stays null when no provider is selected and is passed to the dialog that way.
			string invariantName = null;
			var selectedProvider = ProviderComboBox.SelectedItem as ProviderEntry;
			if (selectedProvider != null)
			{
				invariantName = selectedProvider.InvariantName;
			}

			IConnection response = null;

			// Any exception from the dialog is reported, and the response is reset to null so the
			// fields keep their current values.
			try
			{
				response = Connection.ShowConnectionDialog(new Connection(){ConnectionString = ConnectionStringTextBox.Text, ProviderInvariantName = invariantName});
			}
			catch (Exception ex)
			{
				VsDialogProviderFactory.CreateDialogProvider(this, "LegiTest").ShowException(ex, "showing the connection UI", false, GetType().Assembly);
				response = null;
			}

			// A null response leaves both controls untouched.
			if (null != response)
			{
				ProviderComboBox.SelectedItem = ProviderComboBox.Items.OfType<ProviderEntry>().FirstOrDefault(x =>
					string.Equals(x.InvariantName, response.ProviderInvariantName, StringComparison.OrdinalIgnoreCase));
				ConnectionStringTextBox.Text = response.ConnectionString;
				StatusGrid.Visibility = Visibility.Collapsed;
			}
		}

		private void ExtractExistingConnectionClick(object sender, RoutedEventArgs e)
		{
			// The dialog gets its tree from BuildConnnectionExtractTree, passed as a delegate.
			var connectionSelectorDialog =
				new ConnectionSelectorDialog(BuildConnnectionExtractTree,
					Strings.ConnectionAssetEditor_ExtractFromObjectClick_LegiTest_Connection_Selector,
					Strings.ConnectionAssetEditor_ExtractFromObjectClick_Select_a_connection_from_an_existing_object);

			var result = connectionSelectorDialog.ShowVsDialog();

			// A null or false dialog result means no choice was made, so nothing changes.
			if (!result.HasValue || !result.Value)
			{
				return;
			}

			// Only connection leaves carry an IConnection. Category and object nodes carry other
			// items or none, so choosing one of them does nothing.
			var asConnection = connectionSelectorDialog.SelectedItem.Item as IConnection;
			if (asConnection == null)
			{
				return;
			}

			ProviderComboBox.SelectedItem = ProviderComboBox.Items.OfType<ProviderEntry>().FirstOrDefault(x =>
				String.Equals(x.InvariantName, asConnection.ProviderInvariantName, StringComparison.OrdinalIgnoreCase));

			ConnectionStringTextBox.Text = asConnection.ConnectionString;
		}

		/// <summary>
		/// The tree has a single root, the owning suite, which the recursive pass below fills with
		/// connection nodes.
		/// </summary>
		private TreeItem[] BuildConnnectionExtractTree()
		{
			var suiteItems = new TreeItem(Suite, false, false);

			this.ApplyConnectionProviderItems(suiteItems);
			return new [] {suiteItems};
		}

		private void ApplyConnectionProviderItems(TreeItem treeItem)
		{
			if (null == treeItem)
			{
				throw new ArgumentNullException("treeItem");
			}

			// Existing children are walked before this node's categories are added, so the new
			// category and connection nodes are never walked themselves.
			treeItem.Children.Each(this.ApplyConnectionProviderItems);

			// Nodes whose item is not a test object return here, which skips the unselectable and
			// expanded settings at the end.
			var asTestObject = treeItem.Item as ITestObject;
			if (asTestObject == null)
			{
				return;
			}
			
			// A suite adds its assets, a group its four step lists and its assets, and a test its
			// steps, tracks, assertions and assets. An assert adds nothing.
			switch (asTestObject.TestObjectType)
			{
				case TestObjectType.TestSuite:
					var asSuite = treeItem.Item as ITestSuite;
					if (asSuite == null)
					{
						return;
					}
					AddConnectionProviderItems(treeItem, Strings.ConnectionAssetEditor_Suite_Assets, asSuite.Assets);
					break;
				case TestObjectType.TestGroup:
					ApplyConnectionProviderItems(treeItem, treeItem.Item as ITestGroup);
					break;
				case TestObjectType.Test:
					ApplyConnectionProviderItems(treeItem, treeItem.Item as ITest);
					break;
				case TestObjectType.Assert:
					break;
			}
			// Test object nodes are made unselectable, so only connection leaves can be picked,
			// and they are expanded to show those leaves.
			treeItem.IsSelectable = false;
			treeItem.IsExpanded = true;
		}

		private void ApplyConnectionProviderItems(TreeItem treeItem, ITestGroup group)
		{
			if (null == group)
			{
				return;
			}

			AddConnectionProviderItems(treeItem, Strings.ConnectionAssetEditor_Group_Initialization_Steps, group.GroupInitializationSteps);
			AddConnectionProviderItems(treeItem, Strings.ConnectionAssetEditor_Test_Initialization_Steps, group.TestInitializationSteps);
			AddConnectionProviderItems(treeItem, Strings.ConnectionAssetEditor_Test_Teardown_Steps, group.TestTeardownSteps);
			AddConnectionProviderItems(treeItem, Strings.ConnectionAssetEditor_Group_Teardown_Steps, group.GroupTeardownSteps);
			AddConnectionProviderItems(treeItem, Strings.ConnectionAssetEditor_Group_Assets, group.Assets);
		}

		private void ApplyConnectionProviderItems(TreeItem treeItem, ITest test)
		{
			if (null == test)
			{
				return;
			}
			
			AddConnectionProviderItems(treeItem, Strings.ConnectionAssetEditor_Initialization_Steps, test.InitializationSteps);
			// Tracks are grouped under one node and numbered from one, so index 0 is labelled
			// "Execution Track 1".
			TreeItem trackItems = new TreeItem("Execution Tracks", null, new List<TreeItem>(), Geometry.Empty);
			for (int i = 0; i < test.ExecutionTracks.Count; i++) 
			{
				string trackName = string.Format(CultureInfo.CurrentCulture, "Execution Track {0}", i + 1);
				AddConnectionProviderItems(trackItems, trackName, test.ExecutionTracks[i].Steps);	
			}

			// The group node is attached only if at least one track added a category, since a
			// track without connections adds nothing.
			if (trackItems.Children.Any())
			{
				treeItem.Children.Add(trackItems);	
			}

			AddConnectionProviderItems(treeItem, Strings.ConnectionAssetEditor_Assertions, test.Assertions);
			AddConnectionProviderItems(treeItem, Strings.ConnectionAssetEditor_Teardown_Steps, test.TeardownSteps);
			AddConnectionProviderItems(treeItem, Strings.ConnectionAssetEditor_Test_Assets, test.Assets);
		}

		private void AddConnectionProviderItems(TreeItem treeItem, string itemName, IEnumerable<ITestObject> testObjects)
		{
			// do not allow ourselves as a parent item.
			var resultList = new List<TreeItem>();

			// An object is skipped if it is the asset being edited (so it cannot copy its own
			// connection), if it is not an IConnectionProvider, or if it yields no connections.
			// The category node is added only when at least one object remains.
			testObjects.Each(
				testObject =>
				{
					if (testObject == Asset)
					{
						return;
					}

					var provider = testObject as IConnectionProvider;
					if (provider == null)
					{
						return;
					}

					var item = new TreeItem(testObject) { IsSelectable = false };
					
					provider.ReadConnections().Each(connection => AddConnectionItems(item, connection));

					if (!item.Children.Any())
					{
						return;
					}

					resultList.Add(item);
				});

			if (!resultList.Any())
			{
				return;
			}

			treeItem.Children.Add(new TreeItem(itemName, null, resultList, Geometry.Empty) { IsSelectable = false, IsExpanded = true });
		}

		/// <summary>
		/// The leaf is labelled with the raw connection string and carries the IConnection itself
		/// as its item, which ExtractExistingConnectionClick reads back.
		/// </summary>
		private static void AddConnectionItems(TreeItem treeItem, IConnection connection)
		{
			treeItem.Children.Add(
				new TreeItem(connection.ConnectionString, connection, Enumerable.Empty<TreeItem>(), Geometry.Empty)
				{IsExpanded = false});
		}

		private void TestConnectionClick(object sender, RoutedEventArgs e)
		{
			// Clears the previous success mark before a new test starts.
			StatusGrid.Visibility = Visibility.Collapsed;

			IExtendedDialogProvider dialogProvider = VsDialogProviderFactory.CreateDialogProvider("ADO.NET Connection");
			// Both values go through the suite's parameter provider, keyed by the asset's UniqueId
			// and property name and given the text currently in the controls, so the test uses
			// values that need not have been committed yet.
			IParameterProvider parameterProvider = Suite.CreateParameterProvider();

			string resolvedConnectionString = parameterProvider.GetTypedParameter(Asset.UniqueId, "ConnectionString", ConnectionStringTextBox.Text);
			string connectionProvider;

			var selectedProvider = ProviderComboBox.SelectedItem as ProviderEntry;
			if (selectedProvider != null)
			{
				connectionProvider = selectedProvider.InvariantName;
				connectionProvider = parameterProvider.GetTypedParameter<string>(Asset.UniqueId, "ProviderInvariantName", connectionProvider);
			}
			else
			{
				// Without a provider the test stops with an error before any connection attempt.
				dialogProvider.ShowError(Strings.ConnectionAssetEditor_TestConnectionClick_No_provider_is_selected_,
					Strings.ConnectionAssetEditor_TestConnectionClick_Please_select_a_provider_);
				return;
			}

			// Test the connection

			TestConnection(connectionProvider, resolvedConnectionString, dialogProvider);
		}

		[SuppressMessage("Microsoft.Design",
			"CA1031:DoNotCatchGeneralExceptionTypes",
			Justification = "Is marshalled.")]
		private void TestConnection(String providerInvariantName, String connectionString, IExtendedDialogProvider dialogProvider)
		{
			DbProviderFactory dbFactory;
			try
			{
				// Any exception from the factory lookup is reported as an invalid provider name.
				dbFactory = DbProviderFactories.GetFactory(providerInvariantName);
			}
			catch
			{
				dialogProvider.ShowError(Strings.ConnectionAssetEditor_TestConnectionClick_The_specified_provider_name_was_not_valid_,
					Strings.ConnectionAssetEditor_TestConnectionClick_Please_select_a_different_provider_from_the_list_);
				return;
			}

			// The connection string must pass validation before any connection is opened.
			if (!ConnectionStringValidator.IsValid(connectionString))
			{
				dialogProvider.ShowError(Strings.ConnectionAssetEditor_TestConnectionClick_Connection_not_valid,
					Strings.ConnectionAssetEditor_TestConnectionClick_The_specified_connection_string_was_not_valid_);
				return;
			}

			TestConnection(dbFactory, connectionString, dialogProvider);
		}

		[SuppressMessage("Microsoft.Design",
			"CA1031:DoNotCatchGeneralExceptionTypes",
			Justification = "Is marshalled.")]
		private void TestConnection(DbProviderFactory dbFactory, String connectionString, IExtendedDialogProvider dialogProvider)
		{
			// The busy indicator is turned off in the task's finally block, so it clears on both
			// success and failure.
			BusyIndicator.IsBusy = true;

			// The connection is opened on a background task so that Open does not block the UI.
			// Each UI change from the task is posted back with DispatcherWrapper.BeginInvoke.
			Task.Factory.StartNew(() =>
								  {
									  try
									  {
										  using (DbConnection dbConnection = dbFactory.CreateConnection())
										  {
											  // A factory can return null here; throwing sends
											  // that case through the same error report as a
											  // failed Open.
											  if (dbConnection == null)
											  {
												  throw new InvalidOperationException(
													  Strings.
														  ConnectionAssetEditor_TestConnectionClick_Could_not_create_a_connection_);
											  }
											  dbConnection.ConnectionString = connectionString;
											  // Success means Open returned without throwing; the
											  // using block then disposes the connection at once.
											  dbConnection.Open();
										  }
										  // The status grid is shown only after a successful open.
										  DispatcherWrapper.BeginInvoke(() => {
																	  StatusGrid.Visibility =
																		  Visibility.Visible;
																  });
									  }
									  catch (Exception exception)
									  {
										  // The exception is shown asynchronously on the UI thread
										  // with the ConnectionAsset assembly passed along.
										  DispatcherWrapper.BeginInvoke(() => dialogProvider.ShowException(exception, Strings.ConnectionAssetEditor_TestConnectionClick_connecting, true, typeof(ConnectionAsset).Assembly));
									  }
									  finally
									  {
										  // This post is queued after the success or error post,
										  // so the busy state ends after either has been queued.
										  DispatcherWrapper.BeginInvoke(() => BusyIndicator.IsBusy = false);
									  }
								  });
		}

		#endregion
	}
}
