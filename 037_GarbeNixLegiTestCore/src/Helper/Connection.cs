using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
	/// <summary>
	/// The connection.
	/// </summary>
	public class Connection : IConnection
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="Connection"/> class that
		/// can be used for serialization.
		/// </summary>
		public Connection()
		{}

		/// <summary>
		/// Gets or sets the provider invariant name, e.g. "System.Data.SqlClient".
		/// </summary>
		public string ProviderInvariantName { get; set; }
		
		/// <summary>
		/// Gets or sets the connection string, e.g. "Server=(LocalDb)\v11.0 Database=AdventureWorks".
		/// </summary>
		public string ConnectionString { get; set; }

		/// <summary>
		/// Readers accept any version above zero and read the same field layout, so a format change
		/// needs a bump plus a branch in the reader.
		/// </summary>
		private const int SerializationVersion = 1;

		/// <summary>
		/// Writes the compressed binary representation of the connection to an array.
		/// </summary>
		/// <returns>A <see cref="byte"/> array containing the serialized definition.</returns>
		public byte[] WriteToByteArray()
		{
			using (var memoryStream = new MemoryStream())
			{
				// The writer must be disposed inside WriteToStream before ToArray, or the gzip
				// footer would be missing from the bytes.
				this.WriteToStream(memoryStream);
				return memoryStream.ToArray();
			}
		}

		/// <summary>
		/// Writes the compressed binary representation of the connection to a stream.
		/// </summary>
		/// <param name="stream">The target stream to write to.</param>
		[SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "KeepOpen = true")]
		public void WriteToStream(Stream stream)
		{
			// The gzip stream leaves the caller's stream open, so the caller still owns and
			// disposes it.
			using (var gzipStream = new GZipStream(stream, CompressionMode.Compress, true))
			using (var writer = new BinaryWriter(gzipStream, Encoding.UTF8))
			{
				// Signature: CSDE
				writer.Write((byte)'C');
				writer.Write((byte)'S');
				writer.Write((byte)'D');
				writer.Write((byte)'E');

				// Written as a four-byte Int32 after the four signature bytes, so the reader must
				// read these in the same order.
				writer.Write(SerializationVersion);

				// A presence flag precedes each string so null survives the round trip distinctly
				// from an empty string.
				writer.Write(this.ProviderInvariantName != null);
				if (this.ProviderInvariantName != null)
				{
					writer.Write(this.ProviderInvariantName);
				}

				writer.Write(this.ConnectionString != null);
				if (this.ConnectionString != null)
				{
					writer.Write(this.ConnectionString);
				}
			}
		}

		/// <summary>
		/// Reads the compressed binary representation of the connection from the serialized form in <paramref name="source"/>.
		/// </summary>
		/// <param name="source">The source.</param>
		/// <returns>A <see cref="Connection"/> instance containing the deserialized information.</returns>
		public static Connection ReadFromByteArray(byte[] source)
		{
			using (var memoryStream = new MemoryStream(source))
			{
				return Connection.ReadFromStream(memoryStream);
			}
		}

		/// <summary>
		/// Reads the compressed binary representation of the connection from a source <see cref="Stream" />.
		/// </summary>
		/// <param name="stream">The source stream.</param>
		/// <returns>A <see cref="Connection"/> instance containing the deserialized information.</returns>
		[SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "KeepOpen = true")]
		public static Connection ReadFromStream(Stream stream)
		{
			var connection = new Connection();
			using (var gzipStream = new GZipStream(stream, CompressionMode.Decompress, true))
			using (var reader = new BinaryReader(gzipStream, Encoding.UTF8))
			{
				// Any byte mismatch throws InvalidDataException before the version is read, so
				// non-matching input never yields a partial instance.
				Connection.CheckSignatureByte(reader, 'C');
				Connection.CheckSignatureByte(reader, 'S');
				Connection.CheckSignatureByte(reader, 'D');
				Connection.CheckSignatureByte(reader, 'E');

				int serializationVersion = reader.ReadInt32();
				// Zero or negative versions are rejected; versions newer than 1 are read as
				// version 1.
				if (serializationVersion > 0)
				{
					if (reader.ReadBoolean())
					{
						connection.ProviderInvariantName = reader.ReadString();
					}

					if (reader.ReadBoolean())
					{
						connection.ConnectionString = reader.ReadString();
					}
				}
				else
				{
					throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize Connection instance with serialization version of {0}", serializationVersion));
				}
			}

			return connection;
		}

		private static void CheckSignatureByte(BinaryReader reader, char value)
		{
			if (reader.ReadByte() != (byte)value)
			{
				throw new InvalidDataException("Connection binary store did not have a valid signature.");
			}
		}

		/// <summary>
		/// Shows the data-connection dialog and returns the selected <see cref="IConnection"/>; otherwise <c>null</c> if the user canceled.
		/// </summary>
		/// <param name="existingConnection">The existing connection.</param>
		/// <returns>A <see cref="IConnection"/> containing the new connection details if the user selects a connection; otherwise <c>null</c> if the user canceled.</returns>
		public static IConnection ShowConnectionDialog(IConnection existingConnection)
		{
			using (Microsoft.Data.ConnectionUI.DataConnectionDialog dataConnectionDialog = new Microsoft.Data.ConnectionUI.DataConnectionDialog())
			{
				Microsoft.Data.ConnectionUI.DataSource.AddStandardDataSources(dataConnectionDialog);
				if (existingConnection != null)
				{
					if (!string.IsNullOrWhiteSpace(existingConnection.ProviderInvariantName))
					{
						// Provider names are matched case-insensitively; if no data source offers
						// the provider, the dialog opens without preselection.
						var source = dataConnectionDialog.DataSources.FirstOrDefault(source0 => source0.Providers.Any(provider => string.Equals(provider.Name, existingConnection.ProviderInvariantName, StringComparison.OrdinalIgnoreCase)));
                        if (source != null)
                        {
                            // First cannot fail here because the enclosing FirstOrDefault found a
                            // source holding a matching provider.
                            var provider = source.Providers.First(provider0 => string.Equals(provider0.Name, existingConnection.ProviderInvariantName, StringComparison.OrdinalIgnoreCase));
                            // hydrate with the supplied settings
                            dataConnectionDialog.SelectedDataSource = source;
                            dataConnectionDialog.SelectedDataProvider = provider;
                            try
                            {
                                // Source and provider must be set before the connection string so
                                // the right provider parses it.
                                dataConnectionDialog.ConnectionString = existingConnection.ConnectionString;
                            }
                            catch (ArgumentException)
                            {
                                // it's possible to supply a connection string that the provider doesn't like.
                                dataConnectionDialog.ConnectionString = string.Empty;
                            }
                        }
					}
				}

				// Any result other than OK falls through and yields null, which callers treat as
				// cancellation.
				switch (Microsoft.Data.ConnectionUI.DataConnectionDialog.Show(dataConnectionDialog))
				{
					case DialogResult.OK:
						return new Connection
						           {
						           	ProviderInvariantName = dataConnectionDialog.SelectedDataProvider.Name,
						           	ConnectionString = dataConnectionDialog.ConnectionString
						           };
				}
			}

			return null;
		}
	}
}
