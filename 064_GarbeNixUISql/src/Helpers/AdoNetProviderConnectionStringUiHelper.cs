namespace GarbeNix.UI.Sql.Helpers
{
	using GarbeNix.UI.Dialog;
	using System;
	using System.Collections.Generic;
	using System.Data.Common;
	using System.Data.SqlClient;
	using System.Diagnostics.CodeAnalysis;
	using System.Globalization;
	using System.Windows.Forms;
	using GarbeNix.UI.Sql.Dialog;

	/// <summary>
	/// Various helper methods around displaying UI for specifying connection strings for ADO.NET Providers.
	/// </summary>
	public static class AdoNetProviderConnectionStringUiHelper
	{
		/// <summary>
		/// Defers to overloaded method (<see cref="ShowProviderConnectionStringBuilderUserInterface(string, string, bool)" />)
		/// </summary>
		/// <param name="providerInvariantName">The provider invariant name, for example: System.Data.SqlClient</param>
		/// <returns>A model based on the selected connection, null if the user decides to cancel.</returns>
		public static string ShowProviderConnectionStringBuilderUserInterface(string providerInvariantName)
		{
			return ShowProviderConnectionStringBuilderUserInterface(providerInvariantName, null, false);
		}

		/// <summary>
		/// Creates a connection string hash based on the provider invariant name.
		/// </summary>
		/// <param name="providerInvariantName">The provider invariant name, for example: System.Data.SqlClient</param>
		/// <param name="existingConnectionString">An existing connection string, used to initialize the model</param>
		/// <param name="isUseGarbeNixDialogsIfAvailable">if set to <c>true</c> uses the custom dialogs wherever available.</param>
		/// <returns>A connection string based on the selections, null if the user decides to cancel.</returns>
		[SuppressMessage(
			"Microsoft.Reliability",
			"CA2000:Dispose objects before losing scope",
			Justification = "TODO: Fix")]
		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "TODO: Fix")]
		public static string ShowProviderConnectionStringBuilderUserInterface(
			string providerInvariantName,
			string existingConnectionString,
			bool isUseGarbeNixDialogsIfAvailable)
		{
			try
			{
				if (string.IsNullOrWhiteSpace(providerInvariantName))
				{
					throw new ArgumentException(Properties.Strings.The_provider_invariant_name_must_be_specified__e_g__System_Data_SqlClient, "providerInvariantName");
				}

				// SSIS is not a provider name, so it is mapped to OLE DB before the factory
				// lookup.
				if (providerInvariantName == "SSIS")
				{
					providerInvariantName = "System.Data.OleDb";
				}

				if (isUseGarbeNixDialogsIfAvailable && string.Compare("System.Data.SqlClient", providerInvariantName, StringComparison.OrdinalIgnoreCase) == 0)
				{
					// An existing string that cannot be parsed falls back to an empty builder
					// instead of failing the dialog.
					SqlConnectionStringBuilder connectionHash;
					if (!string.IsNullOrWhiteSpace(existingConnectionString))
					{
						try
						{
							//Initialize with an initial connection string
							connectionHash = new SqlConnectionStringBuilder(existingConnectionString);
						}
						catch (KeyNotFoundException)
						{
							//Instantiate a new connection object if there was a problem initializing it from an existing connection string
							connectionHash = new SqlConnectionStringBuilder();
						}
						catch (FormatException)
						{
							//Instantiate a new connection object if there was a problem initializing it from an existing connection string
							connectionHash = new SqlConnectionStringBuilder();
						}
						catch (ArgumentException)
						{
							//Instantiate a new connection object if there was a problem initializing it from an existing connection string
							connectionHash = new SqlConnectionStringBuilder();
						}
					}
					else
					{
						connectionHash = new SqlConnectionStringBuilder();
					}

					// The custom dialog gets the raw existing string only when it parsed to
					// something non-empty.
					using (var dialog = string.IsNullOrWhiteSpace(connectionHash.ConnectionString)
					? new ConnectToDatabase()
					: new ConnectToDatabase(existingConnectionString))
					{
						switch (dialog.ShowDialog())
						{
							// OK, Retry and Yes all count as acceptance; any other result returns
							// null, as does cancelling.
							case DialogResult.OK:
							case DialogResult.Retry:
							case DialogResult.Yes:
								return dialog.Result;
							default:
								break;
						}
					}

					return null;
				}

				// An unregistered invariant name throws here, and the catch below turns it into an
				// error dialog and a null result.
				var builder = DbProviderFactories.GetFactory(providerInvariantName).CreateConnectionStringBuilder();
				if (builder == null)
				{
					throw new ArgumentException(Properties.Strings.AdoNetProviderConnectionStringUiHelper_ShowProviderConnectionStringBuilderUserInterface_A_connection_string_builder_could_not_be_created_from_the_ADO_NET_provider_, "providerInvariantName");
				}

				try
				{
					if (!string.IsNullOrWhiteSpace(existingConnectionString))
					{
						// An existing string the provider rejects is ignored, leaving the builder
						// at its defaults.
						builder.ConnectionString = existingConnectionString;
					}
				}
				catch (ArgumentException)
				{
				}

				using (var userInterface = new PropertyGridOkCancelDialog { ObjectToManipulate = builder, Text = string.Format(CultureInfo.CurrentCulture, Properties.Strings.AdoNetProviderConnectionStringUiHelper_ShowProviderConnectionStringBuilderUserInterface__0__Connection_String, providerInvariantName) })
				{
					switch (userInterface.ShowDialog())
					{
						case DialogResult.OK:
						case DialogResult.Retry:
						case DialogResult.Yes:
							return builder.ConnectionString;
					}
				}

				return null;
			}
			catch (Exception exception)
			{
				// Every failure, including an empty provider name, is shown to the user and
				// reported as null, the same as a cancel.
				ErrorDialog.Show(exception.Message, string.Empty, Properties.Strings.AdoNetProviderConnectionStringUiHelper_ShowProviderConnectionStringBuilderUserInterface_Connection_String_Builder_Error, null);
				return null;
			}
		}
	}
}
