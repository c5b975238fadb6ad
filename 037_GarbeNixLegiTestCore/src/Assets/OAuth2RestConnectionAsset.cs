/*
 * Defines the asset that stores the settings of an OAuth2 REST connection: an access token, API
 * key and secret, a refresh token, a bearer flag, and the refresh request URL, parameters and JSON
 * path. WriteSettings and ReadSettings move these values to and from a binary stream in one fixed
 * order. GetConnection rebuilds a live OAuth2RestConnection from them, resolving each value
 * through the parameter mechanism. ReadToVariable emits CodeDOM statements so that generated test
 * code loads the stored bytes through ReadFromByteArray and then re-applies each parameterizable
 * property to the new variable.
 */
#define CODE_ANALYSIS

namespace GarbeNix.LegiTest.Core.Assets
{
  using System;
  using System.CodeDom;
  using System.Collections.Generic;
  using System.Diagnostics.CodeAnalysis;
  using System.Globalization;
  using System.IO;
  using System.Linq.Expressions;
  using Categories;
  using GarbeNix.Common.Rest;
  using Contracts.Core;
  using Elements;
  using Helper;
  using Properties;
  using GarbeNix.Common.Wrappers;
  using Contracts;
  using JetBrains.Annotations;

  /// <summary>
  /// The oauth 2 rest connection asset.
  /// </summary>
  public class OAuth2RestConnectionAsset : RestConnectionAsset
  {
    /// <summary>
    /// The unique id for this type of asset.
    /// </summary>
    [NotNull]
    public static readonly Guid UniqueAssetTypeId = new Guid("DA01C9D5-0ADD-4716-BA33-7AC4A5006951");

    /// <summary>
    /// The friendly name of the oauth2 rest connection.
    /// </summary>
    internal const string AssetDisplayName = "Rest Connection (OAuth2)";

    /// <summary>
    /// Initializes a new instance of the OAuth2 Rest Connection asset.
    /// </summary>
    public OAuth2RestConnectionAsset()
      : base(AssetDisplayName, UniqueAssetTypeId, CoreAssetGroups.Connections)
    {
      this.TestCategory = CloudTestCategory.Instance;
      this.IconGeometry = "M0,109.774 L6.2859955,109.774 6.2859955,118.149 0,118.149 z M63.999996,109.409 C63.365995,109.409 62.767996,109.534 62.222996,109.774 60.589996,110.462 59.445995,112.087 59.445995,113.962 59.445995,115.836 60.589996,117.454 62.214996,118.149 62.763996,118.391 63.365995,118.516 63.999996,118.516 64.633997,118.516 65.235996,118.391 65.789997,118.149 67.414997,117.454 68.557997,115.836 68.557997,113.962 68.557997,112.087 67.414997,110.462 65.780996,109.774 65.231997,109.534 64.633997,109.409 63.999996,109.409 z M109.723,79.193 C120.453,79.193001 126.367,85.473001 126.367,94.087002 126.367,102.044 120.602,108.395 113.736,114.527 L109.361,118.178 109.361,118.326 127.241,118.326 127.241,127.451 93.589997,127.451 93.589997,120.733 99.718995,115.187 C110.086,105.914 115.127,100.585 115.27,95.035002 115.27,91.166 112.933,88.101001 107.458,88.101001 103.368,88.101001 99.795996,90.146001 97.310997,92.042001 L94.171997,84.086 C97.750996,81.384001 103.297,79.193001 109.723,79.193 z M84.185995,6.5680008 C76.266996,6.5680008 66.168997,11.624001 61.962996,23.57 L61.290997,23.57 60.454998,8.4179993 38.410995,8.4179993 C38.752995,15.487 39.081997,23.406002 39.081997,35.518002 L39.081997,90.706 64.661997,90.706 64.661997,48.971001 C64.661997,46.958 64.825996,44.944 65.167995,43.257999 66.852997,35.34 73.237997,30.298 82.663997,30.298 85.527996,30.298 87.706996,30.639999 89.569996,30.969002 L89.569996,6.9100037 C87.706996,6.5680008 86.527997,6.5680008 84.185995,6.5680008 z M31.564995,0 L96.415997,0 96.415997,72.684 C93.622996,73.770001 91.021996,75.186001 88.748997,76.903 L83.288998,81.025002 89.784997,97.491001 68.191996,97.491001 68.191996,101.774 C71.945997,103.079 74.928997,106.034 76.223997,109.774 L92.285996,109.774 84.589995,116.739 84.589995,118.149 76.186996,118.149 C74.436996,123.221 69.669996,126.899 63.999996,126.899 58.329998,126.899 53.565998,123.221 51.820995,118.149 L12.490997,118.149 12.490997,109.774 51.780998,109.774 C53.079998,106.034 56.053997,103.079 59.811996,101.774 L59.811996,97.491001 31.564995,97.491001 z";
    }

    /// <summary>
    /// Gets the runtime type of REST connection.
    /// </summary>
    [NotNull]
    public override Type RuntimeType
    {
      get { return typeof(OAuth2RestConnection); }
    }

    /// <summary>
    /// Generated code calls this by name through the expression built in ConvertFromStorageType, so
    /// it must stay public and static and keep this name. It fills a fresh asset from the stored
    /// bytes and returns the rebuilt connection. Because of the `as` cast, the result is null
    /// rather than an exception if GetConnection ever yields another connection type.
    /// </summary>
    public static OAuth2RestConnection ReadFromByteArray([NotNull] byte[] array)
    {
      var oAuth2Asset = new OAuth2RestConnectionAsset();
      oAuth2Asset.ReadValue(array);
      return oAuth2Asset.GetConnection() as OAuth2RestConnection;
    }

    /// <summary>
    /// Returns Valid for every parameter provider without inspecting any of the settings.
    /// </summary>
    protected override IValidationResult Validate(IParameterProvider parameterProvider)
    {
      return ValidationResult.Valid;
    }

    protected override CodeExpression ConvertFromStorageType(CodeExpression storageRetriever)
    {
      // Builds the expression `OAuth2RestConnectionAsset.ReadFromByteArray(<storageRetriever>)`.
      // The method is referenced by a string, so renaming ReadFromByteArray without changing this
      // string breaks the generated code only when that code runs or compiles.
      return new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(OAuth2RestConnectionAsset)), "ReadFromByteArray"), storageRetriever);
    }

    /// <summary>
    /// Runs lazily as an iterator: nothing is built until the caller enumerates it. The output is a
    /// comment, then a variable declaration, then one reassignment statement per OAuth2 property.
    /// These are the same eight properties that ParameterizablePropertyNames adds, so a new
    /// property needs an entry in both places.
    /// </summary>
    [NotNull]
    public override IEnumerable<CodeStatement> ReadToVariable([NotNull] string variableName)
    {
      yield return new CodeCommentStatement(string.Format(CultureInfo.CurrentCulture, Strings.TestAsset_Read_asset__0_, this.Name));
      // Declares the variable as RuntimeType, which is OAuth2RestConnection, and initialises it
      // from the stored bytes through ConvertFromStorageType.
      yield return new CodeVariableDeclarationStatement(this.RuntimeType, variableName, new CodeCastExpression(typeof(OAuth2RestConnection), this.ConvertFromStorageType(AssetResources.Get(this))));
      yield return this.GetParameterReassignmentExpression(variableName, () => this.ApiKey);
      yield return this.GetParameterReassignmentExpression(variableName, () => this.ApiSecret);
      yield return this.GetParameterReassignmentExpression(variableName, () => this.RefreshToken);
      yield return this.GetParameterReassignmentExpression(variableName, () => this.AccessToken);
      yield return this.GetParameterReassignmentExpression(variableName, () => this.IsBearerToken);
      yield return this.GetParameterReassignmentExpression(variableName, () => this.RefreshTokenRequestUrl);
      yield return this.GetParameterReassignmentExpression(variableName, () => this.RefreshTokenAccessJsonPath);
      yield return this.GetParameterReassignmentExpression(variableName, () => this.RefreshTokenRequestParameters);
    }

    /// <summary>
    /// Yields the base class names first and then the eight OAuth2 properties. Each name is taken
    /// from a lambda through PropertyHelper, so renaming a property updates its name here as well.
    /// </summary>
    public override IEnumerable<string> ParameterizablePropertyNames
    {
      get
      {
        foreach (var property in base.ParameterizablePropertyNames)
        {
          yield return property;
        }

        yield return PropertyHelper.GetPropertyName(() => this.ApiKey);
        yield return PropertyHelper.GetPropertyName(() => this.ApiSecret);
        yield return PropertyHelper.GetPropertyName(() => this.RefreshToken);
        yield return PropertyHelper.GetPropertyName(() => this.AccessToken);
        yield return PropertyHelper.GetPropertyName(() => this.IsBearerToken);
        yield return PropertyHelper.GetPropertyName(() => this.RefreshTokenRequestUrl);
        yield return PropertyHelper.GetPropertyName(() => this.RefreshTokenAccessJsonPath);
        yield return PropertyHelper.GetPropertyName(() => this.RefreshTokenRequestParameters);
      }
    }

    /// <summary>
    /// Gets a reconstituted OAuth2 REST connection.
    /// </summary>
    /// <returns> The <see cref="RestConnection"/>. </returns>
    [NotNull]
    public override RestConnection GetConnection()
    {
      // Base connection properties are applied first; the OAuth2 values are then filled in. Every
      // value passes through GetParameterizedValue, so a value bound to a parameter replaces the
      // stored setting.
      var connection = this.ApplyBaseConnectionProperties(new OAuth2RestConnection());
      connection.AccessToken = this.GetParameterizedValue(() => this.AccessToken);
      connection.IsBearerToken = this.GetParameterizedValue(() => this.IsBearerToken);
      connection.RefreshTokenRequestUrl = this.GetParameterizedValue(() => this.RefreshTokenRequestUrl);
      connection.RefreshTokenAccessJsonPath = this.GetParameterizedValue(() => this.RefreshTokenAccessJsonPath);
      connection.RefreshTokenRequestParameters = this.GetParameterizedValue(() => this.RefreshTokenRequestParameters);
      connection.ApiKey = this.GetParameterizedValue(() => this.ApiKey);
      connection.ApiSecret = this.GetParameterizedValue(() => this.ApiSecret);
      connection.RefreshToken = this.GetParameterizedValue(() => this.RefreshToken);

      return connection;
    }

    /// <summary>
    /// Every string is written as a presence flag followed by the string only when it is non-null,
    /// so null survives a round trip. IsBearerToken is written as a bare bool. For example, with
    /// AccessToken "abc", IsBearerToken true and every other string null, the stream holds: true,
    /// "abc" (length-prefixed by BinaryWriter), true, then six false flags.
    /// </summary>
    protected override void WriteSettings(BinaryWriter writer)
    {
      if (writer == null) throw new ArgumentNullException("writer");

      // The field order here (AccessToken, IsBearerToken, RefreshTokenRequestUrl,
      // RefreshTokenRequestParameters, RefreshTokenAccessJsonPath, ApiKey, ApiSecret,
      // RefreshToken) must match ReadSettings exactly. Reordering fields or adding one in the
      // middle makes already stored data read into the wrong properties.
      writer.Write(this.AccessToken != null);
      if (this.AccessToken != null)
      {
        writer.Write(this.AccessToken);
      }

      writer.Write(this.IsBearerToken);

      writer.Write(this.RefreshTokenRequestUrl != null);
      if (this.RefreshTokenRequestUrl != null)
      {
        writer.Write(this.RefreshTokenRequestUrl);
      }

      writer.Write(this.RefreshTokenRequestParameters != null);
      if (this.RefreshTokenRequestParameters != null)
      {
        writer.Write(this.RefreshTokenRequestParameters);
      }

      writer.Write(this.RefreshTokenAccessJsonPath != null);
      if (this.RefreshTokenAccessJsonPath != null)
      {
        writer.Write(this.RefreshTokenAccessJsonPath);
      }

      writer.Write(this.ApiKey != null);
      if (this.ApiKey != null)
      {
        writer.Write(this.ApiKey);
      }

      writer.Write(this.ApiSecret != null);
      if (this.ApiSecret != null)
      {
        writer.Write(this.ApiSecret);
      }

      writer.Write(this.RefreshToken != null);
      if (RefreshToken != null)
      {
        writer.Write(RefreshToken);
      }
    }

    /// <summary>
    /// Mirrors WriteSettings step by step. When a presence flag is false the property is left as it
    /// was rather than set to null; on a newly created asset, as in ReadFromByteArray, it therefore
    /// stays null. If the stream ends early, BinaryReader throws EndOfStreamException.
    /// </summary>
    protected override void ReadSettings(BinaryReader reader)
    {
      if (reader == null) throw new ArgumentNullException("reader");

      if (reader.ReadBoolean())
      {
        this.AccessToken = reader.ReadString();
      }

      // No presence flag precedes this value, because WriteSettings always writes the bool.
      this.IsBearerToken = reader.ReadBoolean();

      if (reader.ReadBoolean())
      {
        this.RefreshTokenRequestUrl = reader.ReadString();
      }

      if (reader.ReadBoolean())
      {
        this.RefreshTokenRequestParameters = reader.ReadString();
      }

      if (reader.ReadBoolean())
      {
        this.RefreshTokenAccessJsonPath = reader.ReadString();
      }

      if (reader.ReadBoolean())
      {
        this.ApiKey = reader.ReadString();
      }

      if (reader.ReadBoolean())
      {
        this.ApiSecret = reader.ReadString();
      }

      if (reader.ReadBoolean())
      {
        // This is the last value read, matching the last value WriteSettings writes; new settings
        // must be appended after it in both methods.
        this.RefreshToken = reader.ReadString();
      }
    }

    /// <summary>
    /// Gets or sets the Access Token.
    /// </summary>
    public string AccessToken { get; set; }

    /// <summary>
    /// Gets or sets the Api Key.
    /// </summary>
    public string ApiKey { get; set; }

    /// <summary>
    /// Gets or sets the Api Secret.
    /// </summary>
    public string ApiSecret { get; set; }

    /// <summary>
    /// Gets or sets the Refresh Token.
    /// </summary>
    public string RefreshToken { get; set; }

    /// <summary>
    /// Gets or sets whether the Access Token is a Bearer Token.
    /// </summary>
    public bool IsBearerToken { get; set; }

    /// <summary>
    /// Gets or sets the Url that will be used to retrieve the Refresh Token.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1056:UriPropertiesShouldNotBeStrings")]
    public string RefreshTokenRequestUrl { get; set; }

    /// <summary>
    /// Gets or sets any parameters that need to be passed when using the refresh token request url.
    /// </summary>
    public string RefreshTokenRequestParameters { get; set; }

    /// <summary>
    /// Gets or sets the JSON path of the access token node.
    /// </summary>
    public string RefreshTokenAccessJsonPath { get; set; }
  }
}
