using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.CodeDom;
using System.IO;

using GarbeNix.Common.Helper;
using GarbeNix.Common.Rest;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Assets
{
	/// <summary>
	/// Basic authentication REST connection asset implementation.
	/// </summary>
	public class BasicRestConnectionAsset : RestConnectionAsset
	{
		/// <summary>
		/// Display name of the asset.
		/// </summary>
		internal const string DisplayName = "Rest Connection (Basic)";

		/// <summary>
		/// The asset type Id of <see cref="BasicRestConnectionAsset"/>.
		/// </summary>
		public static readonly Guid UniqueAssetTypeId = new Guid("A8630E77-3CCA-435D-9A5A-64A1DB5E2DE2");

		/// <summary>
		/// Initializes a new instance of the <see cref="BasicRestConnectionAsset"/> class.
		/// </summary>
		public BasicRestConnectionAsset()
			: base(DisplayName, UniqueAssetTypeId, CoreAssetGroups.Connections)
		{
			TestCategory = CloudTestCategory.Instance;
			IconGeometry = "M0,109.774 L6.2860031,109.774 6.2860031,118.149 0,118.149 z M64.000002,109.409 C63.366001,109.409 62.768002,109.534 62.223001,109.774 60.59,110.462 59.446003,112.087 59.446003,113.962 59.446003,115.836 60.59,117.454 62.215002,118.149 62.764002,118.391 63.366001,118.516 64.000002,118.516 64.634001,118.516 65.236002,118.391 65.790001,118.149 67.415001,117.454 68.558001,115.836 68.558001,113.962 68.558001,112.087 67.415001,110.462 65.781002,109.774 65.232,109.534 64.634001,109.409 64.000002,109.409 z M103.451,105.994 L103.451,119.362 C104.505,119.5 105.77,119.5 107.603,119.5 112.455,119.5 116.745,117.673 116.745,112.677 116.745,107.895 112.455,105.994 107.111,105.994 z M108.021,87.000002 C105.702,87.000001 104.367,87.143001 103.451,87.281 L103.451,98.33 106.968,98.33 C112.598,98.33 115.622,96.005001 115.622,92.487001 115.622,88.902 112.879,87.000001 108.021,87.000002 z M106.687,79.193001 C113.228,79.193001 117.238,79.829001 120.685,81.868 123.991,83.627001 126.385,86.863001 126.385,91.153002 126.385,95.374001 123.922,99.309 118.578,101.279 L118.578,101.423 C123.991,102.9 128,106.978 128,113.101 128,117.392 126.03,120.765 123.08,123.16 119.632,125.903 113.864,127.45 104.436,127.45 99.161001,127.45 95.220001,127.1 92.831001,126.746 L92.831001,80.178001 C95.643001,79.617001 101.343,79.193001 106.687,79.193001 z M84.186001,6.5680008 C76.267002,6.5680008 66.169001,11.624001 61.963001,23.57 L61.291,23.57 60.455002,8.4179993 38.411003,8.4179993 C38.753002,15.487 39.082001,23.406002 39.082001,35.518002 L39.082001,90.705999 64.662001,90.705999 64.662001,48.971001 C64.662001,46.958 64.826002,44.944 65.168001,43.257999 66.853001,35.34 73.238001,30.298 82.664001,30.298 85.528001,30.298 87.707001,30.639999 89.570002,30.969002 L89.570002,6.9100037 C87.707001,6.5680008 86.528001,6.5680008 84.186001,6.5680008 z M31.565002,0 L96.416,0 96.416,70.642 C94.321001,70.833001 92.467001,71.073001 91.069002,71.352001 L83.831001,72.797001 83.831001,97.491001 68.192001,97.491001 68.192001,101.774 C71.946001,103.079 74.929001,106.034 76.224001,109.774 L83.831001,109.774 83.831001,118.149 76.187002,118.149 C74.437002,123.221 69.670002,126.899 64.000002,126.899 58.330002,126.899 53.566002,123.221 51.821003,118.149 L12.491005,118.149 12.491005,109.774 51.781002,109.774 C53.080002,106.034 56.054001,103.079 59.812,101.774 L59.812,97.491001 31.565002,97.491001 z";
		}

		/// <summary>
		/// Reads a byte array into a <see cref="BasicRestConnection"/>.
		/// </summary>
		/// <param name="array">Byte array populated by <see cref="BasicRestConnectionAsset"/> serialization.</param>
		/// <returns>A valid <see cref="BasicRestConnection"/>.</returns>
		public static BasicRestConnection ReadFromByteArray(byte[] array)
		{
			// A throwaway asset is used only to deserialize the settings. The "as" cast yields
			// null if GetConnection returns a different connection type.
			var asset = new BasicRestConnectionAsset();
			asset.ReadValue(array);
			return asset.GetConnection() as BasicRestConnection;
		}

		/// <summary>
		/// Unique type of the connection produced.
		/// </summary>
		public override Type RuntimeType
		{
			get { return typeof(BasicRestConnection); }
		}

		/// <summary>
		/// User name supplied as part of the test.
		/// </summary>
		public string UserName { get; set; }

		/// <summary>
		/// Password of the user provided.
		/// </summary>
		public string Password { get; set; }

		/// <summary>
		/// A boolean value indicating whether to encode the authentication header using base64.
		/// </summary>
		public bool UseBase64AuthenticationHeader { get; set; }

		/// <summary>
		/// Reads the asset to a variable assignment.
		/// </summary>
		/// <param name="variableName">Name of the variable that should contain the asset contents.</param>
		/// <returns>Code statements necessary to read the asset and assign to a variable of the stated name.</returns>
		public override IEnumerable<CodeStatement> ReadToVariable(string variableName)
		{
			yield return new CodeCommentStatement(string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.TestAsset_Read_asset__0_, Name));
			// The generated code declares the variable and fills it from the stored resource
			// through ReadFromByteArray. The statements that follow then overwrite the three
			// settings with parameterized values, so run-time parameters take precedence over the
			// saved ones.
			yield return new CodeVariableDeclarationStatement(RuntimeType, variableName, new CodeCastExpression(typeof(BasicRestConnection), ConvertFromStorageType(AssetResources.Get(this))));
			// These three reassignments need to cover the same properties listed in
			// ParameterizablePropertyNames and applied in GetConnection; otherwise a parameter
			// would be accepted but have no effect in generated tests.
			yield return GetParameterReassignmentExpression(variableName, () => UserName);
			yield return GetParameterReassignmentExpression(variableName, () => Password);
			yield return GetParameterReassignmentExpression(variableName, () => UseBase64AuthenticationHeader);
		}

		/// <summary>
		/// List of the names of parameterizable properties.
		/// </summary>
		public override IEnumerable<string> ParameterizablePropertyNames
		{
			get
			{
				// Base properties come first, and this class's own names are added after them.
				foreach (var name in base.ParameterizablePropertyNames)
				{
					yield return name;
				}

				yield return PropertyHelper.GetPropertyName(() => UserName);
				yield return PropertyHelper.GetPropertyName(() => Password);
				yield return PropertyHelper.GetPropertyName(() => UseBase64AuthenticationHeader);
			}
		}

		/// <summary>
		/// Converts from a storage-compatible object, usually byte[], to the <see cref="RuntimeType"/>.
		/// </summary>
		/// <param name="storageRetriever">Expression that can be used to retrieve the object stored.</param>
		/// <returns>Expression that can be used to convert from the storage type to runtime type.</returns>
		protected override CodeExpression ConvertFromStorageType(CodeExpression storageRetriever)
		{
			// The method is referenced by name as a string, so renaming ReadFromByteArray would
			// break the generated code only when that code is compiled.
			return new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(BasicRestConnectionAsset)), "ReadFromByteArray"), storageRetriever);
		}

		/// <summary>
		/// Writes the settings of this asset to the supplied stream writer.
		/// </summary>
		/// <param name="writer">Writer where information about the settings should be written.</param>
		protected override void WriteSettings(BinaryWriter writer)
		{
			if (writer == null)
			{
				throw new ArgumentNullException("writer");
			}

			// Each optional string is written as a presence flag followed by the value, so a null
			// survives the round trip instead of becoming an empty string. ReadSettings must read
			// the fields in exactly this order: UserName, Password, then the Base64 flag.
			writer.Write(UserName != null);
			if (UserName != null)
			{
				writer.Write(UserName);
			}

			writer.Write(Password != null);
			if (Password != null)
			{
				writer.Write(Password);
			}

			writer.Write(UseBase64AuthenticationHeader);
		}

		/// <summary>
		/// Reads the settings of this asset from the supplied stream reader.
		/// </summary>
		/// <param name="reader">Reader where information about the settings should be read.</param>
		protected override void ReadSettings(BinaryReader reader)
		{
			if (reader == null)
			{
				throw new ArgumentNullException("reader");
			}

			// The order must mirror WriteSettings. When a flag is false the property is left as it
			// is rather than set to null, so a fresh instance keeps its default.
			if (reader.ReadBoolean())
			{
				UserName = reader.ReadString();
			}

			if (reader.ReadBoolean())
			{
				Password = reader.ReadString();
			}

			// The Base64 flag is always written last with no presence flag, so it is always read.
			UseBase64AuthenticationHeader = reader.ReadBoolean();
		}

		/// <summary>
		/// Validation routine.
		/// </summary>
		/// <param name="parameterProvider">Parameter provider used during validation.</param>
		/// <returns>Validation result.</returns>
		protected override GarbeNix.Common.Wrappers.IValidationResult Validate(IParameterProvider parameterProvider)
		{
			// No settings are checked, so empty credentials still pass validation.
			return GarbeNix.Common.Wrappers.ValidationResult.Valid;
		}

		/// <summary>
		/// Gets the <see cref="BasicRestConnection"/>.
		/// </summary>
		/// <returns><see cref="BasicRestConnection"/>.</returns>
		public override RestConnection GetConnection()
		{
			// Base connection properties are applied first, and the basic-authentication settings
			// are set on the result.
			var connection = ApplyBaseConnectionProperties(new BasicRestConnection());
			connection.UserName = GetParameterizedValue(() => UserName);
			connection.Password = GetParameterizedValue(() => Password);
			connection.UseBase64AuthenticationHeader = GetParameterizedValue(() => UseBase64AuthenticationHeader);
			return connection;
		}
	}
}
