/*
 * Defines an editable asset that holds OAuth1 credentials (token, token secret, API key, API
 * secret and signature type) on top of the base REST connection settings. WriteSettings and
 * ReadSettings store these values in a binary format, and the two must keep the same field order.
 * GetConnection turns the asset into a live OAuth1RestConnection. ReadToVariable and
 * ConvertFromStorageType generate code that, at run time, calls ReadFromByteArray on the stored
 * bytes and then emits one reassignment for each parameterizable OAuth1 property.
 */
namespace GarbeNix.LegiTest.Core.Assets
{
	using System;
	using System.CodeDom;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;
	using System.IO;

	using GarbeNix.Common.Wrappers;
	using GarbeNix.LegiTest.Contracts.Core;
	using GarbeNix.LegiTest.Core.Categories;
	using GarbeNix.LegiTest.Core.Elements;
	using GarbeNix.LegiTest.Core.Properties;
	using GarbeNix.Common.Rest;

	using Lambda = GarbeNix.LegiTest.Core.Helper.PropertyHelper;

	///<summary>
	/// An asset for a rest connection that involves OAuth1 authentication.
	///</summary>
	public class OAuth1RestConnectionAsset : RestConnectionAsset
	{
		internal const string DisplayName = "Rest Connection (OAuth1)";


		///<summary>
		/// The unique asset type id for this asset type.
		///</summary>
		public static readonly Guid UniqueAssetTypeId = new Guid( "A7E852F5-D75B-4A2E-80BC-3EEC62E22DAD" );

		/// <summary>
		/// Any of these credential strings may be null; the settings format records whether each
		/// one is present.
		/// </summary>
		public string ApiKey { get; set; }
		public string ApiSecret { get; set; }
		public string TokenSecret { get; set; }
		public string Token { get; set; }
        public OAuth1RestConnection.SignatureTypes SignatureType { get; set; }

		/// <summary>
		/// The base constructor receives the display name, the type id and the connections group.
		/// IconGeometry holds vector path data used to draw the asset's icon.
		/// </summary>
		public OAuth1RestConnectionAsset() : base( DisplayName, UniqueAssetTypeId, CoreAssetGroups.Connections )
		{
			this.TestCategory = CloudTestCategory.Instance;
			this.IconGeometry = "M0,109.774 L6.2859955,109.774 6.2859955,118.149 0,118.149 z M63.999996,109.409 C63.365997,109.409 62.767998,109.534 62.222996,109.774 60.589996,110.462 59.445995,112.087 59.445995,113.962 59.445995,115.836 60.589996,117.454 62.214996,118.149 62.763996,118.391 63.365997,118.516 63.999996,118.516 64.633995,118.516 65.235996,118.391 65.789997,118.149 67.414997,117.454 68.557997,115.836 68.557997,113.962 68.557997,112.087 67.414997,110.462 65.780994,109.774 65.231995,109.534 64.633995,109.409 63.999996,109.409 z M112.122,79.194 L121.478,79.194 121.478,127.45 110.562,127.45 110.562,89.216002 110.416,89.216002 101.209,93.599 99.352997,85.136 z M84.185996,6.5680008 C76.266996,6.5680008 66.168995,11.624001 61.962997,23.57 L61.290997,23.57 60.454998,8.4179993 38.410995,8.4179993 C38.752995,15.487 39.081997,23.406002 39.081997,35.518002 L39.081997,90.706001 64.661995,90.706001 64.661995,48.971001 C64.661995,46.958 64.825996,44.944 65.167995,43.257999 66.852997,35.34 73.237997,30.298 82.663996,30.298 85.527996,30.298 87.706996,30.639999 89.569997,30.969002 L89.569997,6.9100037 C87.706996,6.5680008 86.527996,6.5680008 84.185996,6.5680008 z M31.564995,0 L96.415997,0 96.415997,76.576001 89.017996,80.019 92.849995,97.491001 68.191996,97.491001 68.191996,101.774 C71.945995,103.079 74.928997,106.034 76.223997,109.774 L101.561,109.774 101.561,118.149 76.186996,118.149 C74.436996,123.221 69.669996,126.899 63.999996,126.899 58.329998,126.899 53.565998,123.221 51.820995,118.149 L12.490997,118.149 12.490997,109.774 51.780994,109.774 C53.079998,106.034 56.053997,103.079 59.811996,101.774 L59.811996,97.491001 31.564995,97.491001 z";
		}

		/// <summary>
		/// Generated code calls this at run time. It builds a fresh asset, loads the stored bytes
		/// into it, and returns the connection. The `as` cast succeeds because this class's
		/// GetConnection always builds an OAuth1RestConnection.
		/// </summary>
		public static OAuth1RestConnection ReadFromByteArray( byte[] array )
		{
			var asset = new OAuth1RestConnectionAsset();
			asset.ReadValue( array );

            return asset.GetConnection() as OAuth1RestConnection;
		}

		public override Type RuntimeType
		{
			get
			{
				return typeof( OAuth1RestConnection );
			}
		}

		protected override IValidationResult Validate( IParameterProvider parameterProvider )
		{
			return ValidationResult.Valid;
		}

		/// <summary>
		/// Emits the expression
		/// `OAuth1RestConnectionAsset.ReadFromByteArray(&lt;storageRetriever&gt;)`. The method name
		/// is a plain string, so renaming ReadFromByteArray would break generated code without any
		/// compile error here.
		/// </summary>
		protected override CodeExpression ConvertFromStorageType( CodeExpression storageRetriever )
		{
			return new CodeMethodInvokeExpression( new CodeMethodReferenceExpression( new CodeTypeReferenceExpression( typeof( OAuth1RestConnectionAsset )
				), "ReadFromByteArray" ), storageRetriever );
		}
		
        /// <summary>
        /// The declaration must come first because the base statements and the reassignments that
        /// follow refer to the variable. This method adds one reassignment for each of the five
        /// OAuth1 properties, in the same set listed by ParameterizablePropertyNames.
        /// </summary>
        public override IEnumerable<CodeStatement> ReadToVariable( string variableName )
        {
            yield return new CodeCommentStatement( string.Format( System.Globalization.CultureInfo.CurrentCulture, Strings.TestAsset_Read_asset__0_, this.Name ) );
            yield return new CodeVariableDeclarationStatement( this.RuntimeType, variableName, new CodeCastExpression( typeof( OAuth1RestConnection ), this.ConvertFromStorageType( AssetResources.Get( this ) ) ) );
            foreach( var stmt in base.ReadToVariable( variableName ) )
                yield return stmt;
            yield return this.GetParameterReassignmentExpression<string>( variableName, () => this.ApiKey );
            yield return this.GetParameterReassignmentExpression<string>( variableName, () => this.ApiSecret );
            yield return this.GetParameterReassignmentExpression<string>( variableName, () => this.Token );
            yield return this.GetParameterReassignmentExpression<string>( variableName, () => this.TokenSecret );
            yield return this.GetParameterReassignmentExpression<OAuth1RestConnection.SignatureTypes>( variableName, () => this.SignatureType );
        }


        /// <summary>
        /// Adds the five OAuth1 property names after the base names. If you add a property, keep
        /// this list in step with ReadToVariable and GetConnection.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                foreach( var name in base.ParameterizablePropertyNames )
                    yield return name;

                yield return Lambda.GetPropertyName<string>( () => this.ApiKey );
                yield return Lambda.GetPropertyName<string>( () => this.ApiSecret );
                yield return Lambda.GetPropertyName<string>( () => this.Token );
                yield return Lambda.GetPropertyName<string>( () => this.TokenSecret );
                yield return Lambda.GetPropertyName<OAuth1RestConnection.SignatureTypes>( () => this.SignatureType );
            }
        }


		/// <summary>
		/// Each string is written as a boolean presence flag, followed by the string only when it
		/// is not null. For example, if Token is null and the rest are set, the stream holds false,
		/// then true plus TokenSecret, and so on. The signature type is written last as an Int32.
		/// </summary>
		[SuppressMessage( "Microsoft.Globalization",
			"CA1305:SpecifyIFormatProvider",
			MessageId="System.Convert.ToInt32(System.Object)" )]
		protected override void WriteSettings( BinaryWriter writer )
		{
			if( writer == null )
				throw new ArgumentNullException( "writer" );

			writer.Write( this.Token != null );
			if( this.Token != null )
				writer.Write( this.Token );

			writer.Write( this.TokenSecret != null );
			if( this.TokenSecret != null )
				writer.Write( this.TokenSecret );

			writer.Write( this.ApiKey != null );
			if( this.ApiKey != null )
				writer.Write( this.ApiKey );

			writer.Write( this.ApiSecret != null );
			if( this.ApiSecret != null )
				writer.Write( this.ApiSecret );

			writer.Write( Convert.ToInt32( this.SignatureType ) );
		}

		/// <summary>
		/// Reads fields in exactly the order WriteSettings wrote them; any change to that order
		/// corrupts loading. When a flag is false, the property keeps its current value rather than
		/// being set to null. The integer is cast to the enum without a range check.
		/// </summary>
		protected override void ReadSettings( BinaryReader reader )
		{
			if( reader == null )
				throw new ArgumentNullException( "reader" );

			if( reader.ReadBoolean() )
				this.Token = reader.ReadString();

			if( reader.ReadBoolean() )
				this.TokenSecret = reader.ReadString();

			if( reader.ReadBoolean() )
				this.ApiKey = reader.ReadString();

			if( reader.ReadBoolean() )
				this.ApiSecret = reader.ReadString();

			this.SignatureType = (OAuth1RestConnection.SignatureTypes)reader.ReadInt32();
		}

		public override RestConnection GetConnection()
		{
            // Base connection properties are applied first. Each OAuth1 value is then resolved
            // through GetParameterizedValue, so parameters can replace the stored values.
            var connection = this.ApplyBaseConnectionProperties( new OAuth1RestConnection() );
			connection.ApiKey = GetParameterizedValue( () => this.ApiKey );
			connection.SignatureType = GetParameterizedValue( () => this.SignatureType );
			connection.ApiSecret = GetParameterizedValue( () => this.ApiSecret );
			connection.Token = GetParameterizedValue( () => this.Token );
			connection.TokenSecret = GetParameterizedValue( () => this.TokenSecret );

			return connection;
		}

    }
}
