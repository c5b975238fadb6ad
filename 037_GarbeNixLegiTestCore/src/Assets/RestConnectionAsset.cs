using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Linq.Expressions;
using System.Text;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Rest;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Assets
{
	/// <summary>
	/// Represents a base class for an asset that contains a REST connection
	/// </summary>
	public abstract class RestConnectionAsset : BinaryAsset, IGridDataProvider
	{
		#region Serialization

		/// <summary>
		/// The version of the serialization API supported by this type.
		/// This value should be incremented in the case of a breaking change.
		/// </summary>
		private const int SerializationVersion = 2;

		private const string ProxyHostAttributeName = "proxyHost";
		private const string ProxyDomainAttributeName = "proxyDomain";
		private const string ProxyUserNameAttributeName = "proxyUserName";
		private const string ProxyPasswordAttributeName = "proxyPassword";
		/// <summary>
		/// The stored name differs from the pattern of the other constants; existing metadata may
		/// depend on the exact text, so renaming it could break reading.
		/// </summary>
		private const string ProxyPortAttributeName = "proxyPortAttributeName";
		private const string SecurityProtocolAttributeName = "securityProtocol";
		private const string HeadersElementName = "headers";
		#endregion

		/// <summary>
		/// Prevents a default instance of the <see cref="RestConnectionAsset"/> class from being created
		/// </summary>
		protected RestConnectionAsset(string name, Guid uniqueTypeId, Guid assetGroupId) : base(name, uniqueTypeId, assetGroupId)
		{
			// New assets default to this protocol; stores read at version 1 are given ForceTls12
			// instead.
			SecurityProtocol = RestSecurityProtocolType.DefaultToTls12IfDotNetIsBefore45;
		}

		/// <summary>
		/// Writes the settings to a binary 
		/// </summary>
		/// <param name="writer">The writer used</param>
		protected abstract void WriteSettings(BinaryWriter writer);

		/// <summary>
		/// Reads the settings from a binary 
		/// </summary>
		/// <param name="reader">The reader used</param>
		protected abstract void ReadSettings(BinaryReader reader);

		/// <summary>
		/// Gets a Rest Connection used to communicate rest request/responses
		/// </summary>
		/// <returns>Returns a rest connection object</returns>
// ReSharper disable once InconsistentNaming
		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")]
		public abstract RestConnection GetConnection();

		private readonly IList<RestRequestHeader> headersField = new List<RestRequestHeader>();

		/// <summary>
		/// Gets a collection of the headers associated with the Rest Connection
		/// </summary>
		[SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
		[SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
		public IList<RestRequestHeader> Headers
		{
			get
			{
				return headersField;
			}
		}

		/// <summary>
		/// Gets or sets a enum that determines which Security Protocol should be used by WebRequest if any.  
		/// </summary>
		public RestSecurityProtocolType SecurityProtocol { get; set; }

		#region Http Proxy Settings
		
		private string proxyHostField;
		private string proxyDomainField;
		private string proxyUserNameField;
		private string proxyPasswordField;

		/// <summary>
		/// Gets or sets the proxy host
		/// </summary>
		public string ProxyHost
		{
			get
			{
				return proxyHostField;
			}
			set
			{
				proxyHostField = value;
			}
		}

		/// <summary>
		/// Gets or sets the proxy domain
		/// </summary>
		public string ProxyDomain
		{
			get
			{
				return proxyDomainField;
			}
			set
			{
				proxyDomainField = value;
			}
		}

		/// <summary>
		/// Gets or sets the proxy username
		/// </summary>
		public string ProxyUserName
		{
			get
			{
				return proxyUserNameField;
			}
			set
			{
				proxyUserNameField = value;
			}
		}

		/// <summary>
		/// Gets or sets the proxy password
		/// </summary>
		public string ProxyPassword
		{
			get
			{
				return proxyPasswordField;
			}
			set
			{
				proxyPasswordField = value;
			}
		}

		/// <summary>
		/// Gets or sets the proxy port
		/// </summary>
		public int ProxyPort { get; set; }
		#endregion

		/// <summary>
		/// Reads the asset metadata.
		/// This metadata is not stored with the binary value of the asset.
		/// </summary>
		/// <param name="element">The element containing the metadata.</param>
		protected sealed override void ReadAssetMetadata(XElement element)
		{}

		/// <summary>
		/// Writes the asset metadata.
		/// This metadata is not stored with the binary value of the asset.
		/// </summary>
		/// <param name="element">The element containing the metadata.</param>
		protected sealed override void WriteAssetMetadata(XElement element)
		{}

		/// <summary>
		/// Generates code statements which read the value of this asset into a variable.
		/// </summary>
		/// <param name="variableName">The name of the variable</param>
		/// <returns>A set of code statements which read the value of this asset into a variable.</returns>
		public override IEnumerable<CodeStatement> ReadToVariable(string variableName)
		{
			// The order here should match ParameterizablePropertyNames so that generated code and
			// the editor list the same six properties.
			yield return GetParameterReassignmentExpression(variableName, () => ProxyHost);

			yield return GetParameterReassignmentExpression(variableName, () => ProxyUserName);

			yield return GetParameterReassignmentExpression(variableName, () => ProxyDomain);

			yield return GetParameterReassignmentExpression(variableName, () => ProxyPassword);

			yield return GetParameterReassignmentExpression(variableName, () => ProxyPort);

			yield return GetParameterReassignmentExpression(variableName, () => SecurityProtocol);
		} 

		/// <summary>
		/// Gets an sequence of property paths for which this asset type supports parameterized expressions.
		/// </summary>
		/// <returns>A set of strings for the parameterizable property names.</returns>
		public override IEnumerable<string> ParameterizablePropertyNames
		{
			get
			{
				// Headers are not listed, so they cannot be parameterized at the asset level.
				yield return PropertyHelper.GetPropertyName(() => ProxyHost);
				yield return PropertyHelper.GetPropertyName(() => ProxyUserName);
				yield return PropertyHelper.GetPropertyName(() => ProxyDomain);
				yield return PropertyHelper.GetPropertyName(() => ProxyPassword);
				yield return PropertyHelper.GetPropertyName(() => ProxyPort);
				yield return PropertyHelper.GetPropertyName(() => SecurityProtocol);
			}
		} 

		#region Serialization

		/// <summary>
		/// Invoke this method on subclass implementation inside the <see cref="GetConnection"/> method.
		/// </summary>
		/// <typeparam name="T">The specific type of the connection.</typeparam>
		/// <param name="connection">The <see cref="RestConnection"/> or implementation that is being configured.</param>
		protected T ApplyBaseConnectionProperties<T>(T connection) where T : RestConnection
		{
			if (connection == null) throw new ArgumentNullException("connection");

			// Each value goes through parameter resolution, so the connection gets the effective
			// values, not the raw stored ones.
			connection.ProxyUserName = GetParameterizedValue(() => ProxyUserName);
			connection.ProxyDomain = GetParameterizedValue(() => ProxyDomain);
			connection.ProxyPort = GetParameterizedValue(() => ProxyPort);
			connection.ProxyHost = GetParameterizedValue(() => ProxyHost);
			connection.ProxyPassword = GetParameterizedValue(() => ProxyPassword);

			// Clearing first keeps repeated calls on the same connection from piling up duplicate
			// headers.
			connection.Headers.Clear();
			// Header values are copied as stored, unlike the grid action's headers in Execute,
			// which are resolved as parameters.
			Headers.Each(connection.Headers.Add);
			connection.SecurityProtocol = GetParameterizedValue(() => SecurityProtocol);
			return connection;
		}

		[SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification="KeepOpen = true")]
		protected void WriteToStream(Stream stream)
		{
			// leaveOpen is true so disposing the GZip stream flushes the compressed trailer
			// without closing the caller's stream; WriteValue calls ToArray only after this block
			// ends.
			using (var compressionStream = new GZipStream(stream, CompressionMode.Compress, true))
			using (var writer = new BinaryWriter(compressionStream, Encoding.UTF8))
			{
				// The field order written here is the wire format: ReadFromStream reads the same
				// fields in the same order, and any change needs a SerializationVersion bump and a
				// matching branch there.
				writer.Write((byte)'R');
				writer.Write((byte)'E');
				writer.Write((byte)'S');
				writer.Write((byte)'T');
				writer.Write(SerializationVersion);

				// Each nullable string is preceded by a presence flag, so null and empty
				// round-trip as distinct values.
				writer.Write(ProxyHost != null);
				if (ProxyHost != null)
				{
					writer.Write(ProxyHost);
				}

				writer.Write(ProxyDomain != null);
				if (ProxyDomain != null)
				{
					writer.Write(ProxyDomain);
				}

				writer.Write(ProxyUserName != null);
				if (ProxyUserName != null)
				{
					writer.Write(ProxyUserName);
				}

				writer.Write(ProxyPassword != null);
				if (ProxyPassword != null)
				{
					writer.Write(ProxyPassword);
				}

				// The port is always written, even when no proxy host is set; zero is stored as
				// is.
				writer.Write(ProxyPort);

				// Headers is never null here, so the flag is always true; readers still honour it.
				writer.Write(Headers != null);
				if (Headers != null)
				{
					writer.WriteList(Headers, (x, w) => x.Serialize(w));
				}

				// Added in version 2; it must stay before WriteSettings so subclass data follows
				// it.
				writer.Write((int)SecurityProtocol);

				// Subclass settings come last, so a subclass can extend its own layout without
				// shifting the base fields.
				WriteSettings(writer);
			}
		}

		[SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "KeepOpen = true")]
		private void ReadFromStream(Stream stream)
		{
			using (var compressionStream = new GZipStream(stream, CompressionMode.Decompress, true))
			using (var reader = new BinaryReader(compressionStream, Encoding.UTF8))
			{
				// The four signature bytes must match the ones WriteToStream emits; any mismatch
				// aborts the load before the version is read.
				CheckSignatureByte(reader, 'R');
				CheckSignatureByte(reader, 'E');
				CheckSignatureByte(reader, 'S');
				CheckSignatureByte(reader, 'T');
				// Version 0 carries only the signature and version; every field below is skipped
				// and keeps its current value.
				var serializationVersion = reader.ReadInt32();
				if (serializationVersion > 0)
				{
					if (reader.ReadBoolean())
					{
						ProxyHost = reader.ReadString();
					}

					if (reader.ReadBoolean())
					{
						ProxyDomain = reader.ReadString();
					}

					if (reader.ReadBoolean())
					{
						ProxyUserName = reader.ReadString();
					}

					if (reader.ReadBoolean())
					{
						ProxyPassword = reader.ReadString();
					}

					ProxyPort = reader.ReadInt32();

					// A false flag yields an empty list, so loading always replaces the current
					// headers rather than leaving them untouched.
					IList<RestRequestHeader> headers = reader.ReadBoolean() ? reader.ReadList(RestRequestHeader.Deserialize) : new List<RestRequestHeader>();
					// Headers is read-only and shared with callers, so it is refilled in place
					// instead of being reassigned.
					Headers.Clear();
					headers.Each(Headers.Add);

					if (serializationVersion > 1)
					{
						// The integer is cast without range checking, so an unknown value passes
						// through as an undefined enum member.
						SecurityProtocol = (RestSecurityProtocolType)reader.ReadInt32();
					}
					else
					{
						// Stores written at version 1 had no protocol field; they are read as
						// ForceTls12, not as the constructor default, so older assets keep a fixed
						// TLS 1.2 behaviour.
						SecurityProtocol = RestSecurityProtocolType.ForceTls12;
					}

					ReadSettings(reader);
				}

				// The version check runs after the fields are read, so a newer store is consumed
				// before the exception is thrown; a subclass reading a newer layout may fail in
				// ReadSettings first.
				if (serializationVersion > SerializationVersion)
				{
					throw new InvalidDataException(
						string.Format(CultureInfo.InvariantCulture, "Could not deserialize Connection instance with serialization version of {0}", serializationVersion));
				}
			}
		}

		private static void CheckSignatureByte(BinaryReader reader, char value)
		{
			if (reader.ReadByte() != (byte)value)
			{
				throw new InvalidDataException(@"Connection binary store did not have a valid signature.");
			}
		}

		/// <summary>
		/// Serializes the asset to a binary array.
		/// </summary>
		/// <returns>A binary representation of the asset.</returns>
		protected sealed override byte[] WriteValue()
		{
			using (var stream = new MemoryStream())
			{
				WriteToStream(stream);
				return stream.ToArray();
			}
		}

		/// <summary>
		/// Deserializes the asset from a binary array.
		/// </summary>
		/// <param name="array">The binary array.</param>
		protected sealed override void ReadValue(byte[] array)
		{
			using (var stream = new MemoryStream(array))
			{
				ReadFromStream(stream);
			}
		}

		#endregion

		#region IGridDataProvider Members

		/// <summary>
		/// Creates a new instance of a grid execution action when this asset is provided for the connection.
		/// </summary>
		/// <returns>
		/// A new grid execution action.
		/// </returns>
		public ITestStepAction CreateExecuteGridAction()
		{
			// Both implicit flags are set so the action uses this asset as its connection and
			// resource key.
			var action = new RestExecuteQueryGridAction
			{
				ConnectionAssetUniqueId = UniqueId
				,
				HasImplicitConnection = true
				,
				HasImplicitResourceKey = true
			};
			return action;
		}

		/// <summary>
		/// Applies the grid execution action properties.
		/// </summary>
		/// <param name="action">The action to apply the properties to.</param>
		/// <param name="connectionAssetId">The unique identifier of the connection asset associated with the query.</param>
		/// <param name="queryAssetId">The unique identifier of the query used by the action.</param>
		/// <param name="timeout">The important property value.</param>
		/// <param name="diskBased">The diskBased property value.</param>
		/// <param name="targetResourceKey">The target Resource Key that the results should be returned to</param>
		public void ApplyExecuteGridActionProperties(ITestStepAction action, Guid connectionAssetId, Guid queryAssetId, int timeout, bool diskBased, string targetResourceKey)
		{
			var restAction = action as RestExecuteQueryGridAction;
			if (restAction != null)
			{
				restAction.ConnectionAssetUniqueId = connectionAssetId;
				restAction.TimeoutSeconds = timeout;
				restAction.TargetResourceKey = targetResourceKey;
				// Setting the implicit flags again keeps actions built elsewhere consistent with
				// CreateExecuteGridAction.
				restAction.HasImplicitResourceKey = true;
				restAction.HasImplicitConnection = true;
			}
		}

		/// <summary>
		/// Prepares the action for IDE editing.
		/// </summary>
		/// <param name="action">The action being edited.</param>
		public void PrepareActionForEdit(ITestStepAction action)
		{
			var restAction = action as RestExecuteQueryGridAction;
			if (restAction != null)
			{
				restAction.HasImplicitResourceKey = true;
				restAction.HasImplicitConnection = true;
			}
		}

		/// <summary>
		/// Gets a value indicating whether this asset's execute grid action requires a query.
		/// </summary>
		/// <value>
		///   <c>true</c> if the asset requires a query; otherwise, <c>false</c>.
		/// </value>
		public bool RequiresQuery { get { return false; } }

		/// <summary>
		/// Executes the specified grid action on the specified query.
		/// Only called if RequiresQuery is true.
		/// </summary>
		/// <param name="query">The query.</param>
		/// <param name="action">The action.</param>
		/// <param name="timeout">(Ignored) The timeout value in seconds.</param>
		/// <param name="diskBased">(Ignored) Determines if the grid data generated should be stored to non-distributed disk based storage if available.</param>
		/// <returns>
		/// A grid representing the result of executing the query.
		/// </returns>
		[SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "1#")]
		public IGrid Execute(string query, ITestStepAction action, int timeout, bool diskBased)
		{
			var restAction = action as RestExecuteQueryGridAction;
			if (restAction != null)
			{
				// A fresh connection is built on every call, so current parameter values are
				// applied each time; the query, timeout and diskBased arguments are not used here.
				return RestGridHelper.LoadGrid(
					GetConnection(),
					restAction.GetParameterizedValue(() => restAction.EndpointUrl),
					restAction.GetParameterizedValue(() => restAction.PostData),
					restAction.GetParameterizedValue(() => restAction.ContentType),
					restAction.GridColumns,
					restAction.GetParameterizedValue(() => restAction.HttpRequestMethod),
					restAction.GetParameterizedValue(() => restAction.ResultsReturnFormat),
					restAction.GetParameterizedValue(() => restAction.RootPath),
					restAction.GetParameterizedValue(() => restAction.CursorValueTokenPath),
					restAction.GetParameterizedValue(() => restAction.CursorQueryStringParameter),
					restAction.GetParameterizedValue(() => restAction.CursorFinishedValue),
					restAction.GetParameterizedValue(() => restAction.IsCursorValueUrl),
					restAction.Headers.Select(h => new RestRequestHeader(h.Name, GetParameterizedValue(() => h.Value))).ToList(),
					restAction.GetParameterizedValue(() => restAction.FilterExpression));
			}
			// Actions of any other type produce no grid.
			return null;
		}

		/// <summary>
		/// Creates code statements used to execute the specified grid action on the specified query.
		/// </summary>
		/// <param name="query">The query.</param>
		/// <param name="executeAction">The execute action.</param>
		/// <returns>
		/// A set of code statements which execute the specified action.
		/// </returns>
		public IEnumerable<CodeStatement> CreateExecuteCodeStatements(string query, ITestStepAction executeAction)
		{
			var action = executeAction as RestExecuteQueryGridAction;

			if (action != null)
			{
				// The generated code assigns to a variable named "connection" and returns one
				// named "grid"; the statements from CreateConnectionStatements must declare and
				// use these same names.
				var connectionStatements = ReadToVariable("connection");

				foreach (var connStatement in connectionStatements)
				{
					yield return connStatement;
				}

				// These statements come after the connection assignments because they read the
				// variable those assignments fill.
				foreach (var cs in action.CreateConnectionStatements())
				{
					yield return cs;
				}
				// When the action is not a RestExecuteQueryGridAction the sequence is empty and no
				// return statement is emitted.
				yield return new CodeMethodReturnStatement(new CodeVariableReferenceExpression("grid"));
			}
		}

		/// <summary>
		/// Applies the query to the specified asset.
		/// </summary>
		/// <param name="query">The query to apply to the asset.</param>
		/// <param name="asset">The asset to apply the query.</param>
		public void ApplyQuery(string query, ITestAsset asset)
		{
			//Rests must have urls so we aren't doing anything here.
		}

		/// <summary>
		/// Creates a new query asset reference from the specified source.
		/// </summary>
		/// <param name="query">The source used to create the reference.</param>
		/// <returns>
		/// A query.
		/// </returns>
		public ITestAsset CreateQuery(string query)
		{
			//Rests must have urls so we don't have a way to create a query.
			//MemberwiseClone isn't a deep clone so it won't work as a new query.
			return null;
		}

		/// <summary>
		/// Gets the unique identifier of the query asset associated with an action.
		/// </summary>
		/// <param name="action">The action associated with a query asset.</param>
		/// <returns>
		/// The query asset unique identifier.
		/// </returns>
		public Guid GetQueryUniqueId(ITestStepAction action)
		{
			// Callers get Guid.Empty because no query asset is involved.
			return Guid.Empty; //Return an empty guid because we don't utilize a query asset
		}

		/// <summary>
		/// Gets a value indicating whether the action is disk based.
		/// This only returns true if the GridFactory is using disk based storage 
		/// and the GetRowStoreGridFactory() has been called.
		/// </summary>
		/// <returns>A value indicating whether the action is disk based.</returns>
		public bool GetIsDiskBased(ITestStepAction action)
		{
			return false;
		}

		/// <summary>
		/// Gets the timeout.
		/// </summary>
		/// <param name="action">The action.</param>
		/// <returns>The timeout in seconds.</returns>
		public int GetTimeout(ITestStepAction action)
		{
			var restAction = action as RestExecuteQueryGridAction;
			// Thirty seconds is the fallback when the action is not a REST grid action.
			return restAction == null ? 30 : restAction.TimeoutSeconds;
		}

		/// <summary>
		/// Gets the effective provider invariant name.
		/// </summary>
		/// <value>
		/// The effective provider invariant name.
		/// </value>
		public string EffectiveProviderInvariantName
		{
			get
			{
				// These providers have no ADO.NET provider name or connection string, so both are
				// null.
				return null;
			}
		}

		/// <summary>
		/// Gets the effective connection string.
		/// </summary>
		/// <value>
		/// The effective connection string.
		/// </value>
		public string EffectiveConnectionString
		{
			get
			{
				return null;
			}
		}

		#endregion

	}
}
