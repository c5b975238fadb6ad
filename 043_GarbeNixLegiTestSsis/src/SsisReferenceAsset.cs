namespace GarbeNix.LegiTest.Ssis
{
   using System;
   using System.CodeDom;
   using System.Collections.Generic;
   using System.IO;
   using System.Linq.Expressions;
   using System.Xml.Linq;

   using GarbeNix.Common.Helper;
   using GarbeNix.Common.Wrappers;
   using GarbeNix.LegiTest.Core.Assets;
   using GarbeNix.LegiTest.Core.Helper;
  using GarbeNix.UI.Sql.Enums;

  /// <summary>
  /// An asset encapsulating an SQL Server Integration Services reference
  /// </summary>
  public abstract class SsisReferenceAsset : XElementAsset
  {
    /// <summary>
    /// The parent SSIS action provider
    /// </summary>
    private ISsisActionProvider actionProvider;

    /// <summary>
    /// The original item path.
    /// </summary>
    private string originalItemPath;

    /// <summary>
    /// The connection string
    /// </summary>
    private string connectionString;

    /// <summary>
    /// The actual location.
    /// </summary>
    private FileSystemObject location;

    /// <summary>
    /// The actual value.
    /// </summary>
    private XElement value;

    /// <summary>
    /// Initializes a new instance of the <see cref="SsisReferenceAsset" /> class.
    /// </summary>
    /// <param name="defaultName">The default name.</param>
    /// <param name="uniqueAssetTypeId">The unique asset type ID.</param>
    /// <param name="assetTypeGroupId">The asset type group ID.</param>
    /// <param name="actionProvider">The parent SSIS action provider.</param>
    /// <exception cref="System.ArgumentNullException">actionProvider;</exception>
    protected SsisReferenceAsset(string defaultName, Guid uniqueAssetTypeId, Guid assetTypeGroupId, ISsisActionProvider actionProvider)
      : base(defaultName, uniqueAssetTypeId, assetTypeGroupId)
    {
      // ActionProvider is used later when generating code and when assigning a location, so null
      // is rejected here.
      if (actionProvider == null)
      {
        throw new ArgumentNullException("actionProvider");
      }

      ActionProvider = actionProvider;
    }

    /// <summary>
    /// Gets the parent SSIS action provider.
    /// </summary>
    protected ISsisActionProvider ActionProvider
    {
      get
      {
        return this.actionProvider;
      }

      private set
      {
        this.actionProvider = value;
      }
    }

    /// <summary>
    /// Gets the runtime type used to initialize variables that store the results of this asset.
    /// </summary>
    /// <remarks>
    /// I.e. when used with the ReadToVariable method, this property is used to determine the type of the variable declared
    /// </remarks>
    public override Type RuntimeType
    {
      get
      {
        return typeof(FileSystemObject);
      }
    }

    /// <summary>
    /// Converts the storage retriever code expression according to the <see cref="TestAsset"/>'s specified storage type and runtime type.
    /// </summary>
    /// <param name="storageRetriever">The retriever code expression to be converted.</param>
    /// <returns>
    /// The conversion code expression resolved for the storage type and runtime type
    /// </returns>
    protected override CodeExpression ConvertFromStorageType(CodeExpression storageRetriever)
    {
      var basePosition = base.ConvertFromStorageType(storageRetriever);
      // Wraps the base retrieval so that the generated code turns the stored XElement into a
      // FileSystemObject, which matches RuntimeType.
      return new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(FileSystemObject)), "ConvertFromXElement", basePosition);
    }

    /// <summary>
    /// Reads the test asset's value into the specified named variable.
    /// </summary>
    /// <param name="variableName">Name of the variable.</param>
    /// <returns>Code statements which load this asset's value into the variable</returns>
    public override IEnumerable<CodeStatement> ReadToVariable(string variableName)
    {
      // This code causes test frameworks to pick up the SSIS version
      // specific composition targets
      yield return new CodeCommentStatement("This code causes test frameworks to pick up the SSIS version specific composition targets");
      // Each test run gets a fresh instance of the source provider's runtime type, created by its
      // parameterless constructor, so that type must have one. Clearing
      // PackagesToCheckProtectionLevel on the next line keeps that list from carrying entries into
      // the test.
      yield return new CodeVariableDeclarationStatement(typeof(GarbeNix.Common.Sql.Interface.ISsisSourceProvider), "sourceProvider", new CodeObjectCreateExpression(this.ActionProvider.SourceProvider.GetType()));
      yield return new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("sourceProvider"), "PackagesToCheckProtectionLevel"), "Clear"));
      // The generated code builds its own action provider from this provider's runtime type and
      // initializes it before the base statements read the value, so setup comes first.
      yield return new CodeVariableDeclarationStatement(typeof(ISsisActionProvider), "actionProvider", new CodeObjectCreateExpression(this.ActionProvider.GetType()));
      yield return new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("actionProvider"), "Initialize"));

      foreach (var statement in base.ReadToVariable(variableName))
      {
        yield return statement; 
      }

      // These reassignments come after the base statements because they overwrite parts of the
      // variable those statements have just filled. The connection string is assigned without a
      // target name, while the location path and the original path go to "FullPath" and
      // "OriginalSource".
      yield return this.GetParameterReassignmentExpression(variableName, () => this.ConnectionString);
      yield return this.GetParameterReassignmentExpression(variableName, () => this.Location.FullPath, "FullPath");
      yield return this.GetParameterReassignmentExpression(variableName, () => this.OriginalItemPath, "OriginalSource");
    }

    /// <summary>
    /// Gets or sets the reference source type.
    /// </summary>
    public SsisLocationType Source
    {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the original item path of a project package.
    /// </summary>
    public string OriginalItemPath
    {
      get
      {
        return originalItemPath;
      }

      set
      {
        this.originalItemPath = value;
      }
    }

    /// <summary>
    /// Gets or sets the connection string.
    /// </summary>
    public string ConnectionString
    {
      get
      {
       return this.connectionString;
      }

      set
      {
        this.connectionString = value;
      }
    }
    
    /// <summary>
    /// Gets the names of all parameterizable properties.
    /// </summary>
    public override IEnumerable<string> ParameterizablePropertyNames
    {
      get
      {
        yield return PropertyHelper.GetPropertyName(() => this.OriginalItemPath);
        yield return PropertyHelper.GetPropertyName(() => this.ConnectionString);
        // The names returned here are the ones that can be parameterized. Location.FullPath goes
        // through Location, which may parse Value.
        yield return PropertyHelper.GetPropertyName(() => this.Location.FullPath);
      }
    }

    /// <summary>
    /// Reads the test asset from the persisted XML element reference.
    /// </summary>
    /// <param name="element">The <see cref="System.Xml.Linq.XElement">XML element</see> from which the test asset's attributes are to be loaded.</param>
    protected override void ReadAssetMetadata(XElement element)
    {
        base.ReadAssetMetadata(element);

        element.ParseChildAttribute("source", XAttributeParsers.Enumeration<SsisLocationType>(x => this.Source = x));

      this.OriginalItemPath = element.GetChildAttributeValue("originalItemPath");

      // The connection string is stored encrypted. When the attribute is missing, the current
      // value is left as it is and not reset to null.
      string previouslyEncryptedValue = element.GetChildAttributeValue("connectionString");

      if (previouslyEncryptedValue != null)
      {
        this.ConnectionString = StringEncrypt.Decrypt(previouslyEncryptedValue);
      }
    }

    /// <summary>
    /// Writes the asset content to the specified stream.
    /// </summary>
    /// <param name="stream">The stream to which the asset is to be written.</param>
    protected override void WriteAssetContent(Stream stream)
    {
      if (this.location != null)
      {
        // Rebuilds Value from the cached location before writing, so changes made to the location
        // object after it was assigned get saved.
        this.Value = this.location.ConvertToXElement(false);
      }

      base.WriteAssetContent(stream);
    }

    /// <summary>
    /// Writes the asset metadata to the specified element.
    /// </summary>
    /// <param name="element">The element to which the test asset metadata is to be written.</param>
    /// <exception cref="System.ArgumentNullException">element</exception>
    protected override void WriteAssetMetadata(XElement element)
    {
      if (element == null)
      {
        throw new ArgumentNullException("element");
      }

        base.WriteAssetMetadata(element);


        // The source is always written, even when it was never set and still holds the enum
        // default.
        element.Add(this.Source.ToXAttribute("source"));

      // The attribute is left out when the path is null, which matches a read that finds no
      // attribute.
      if (this.OriginalItemPath != null)
      {
        element.Add(this.OriginalItemPath.ToXAttribute("originalItemPath"));
      }

      if (this.ConnectionString != null)
      {
        // Only the encrypted form goes into the metadata, and ReadAssetMetadata decrypts it. A
        // null connection string writes no attribute at all.
        element.Add(StringEncrypt.Encrypt(this.ConnectionString).ToXAttribute("connectionString"));
      }
    }

    /// <summary>
    /// Gets or sets the actual location.
    /// </summary>
    public FileSystemObject Location
    {
      get 
      {
        if (this.location != null)
        {
          return this.location;
        }
        else
        {
          // Lazily parses the stored XML on first read and caches the result. A null Value leaves
          // the field null, so the next read tries the parse again.
          return this.location = (this.Value == null) ? null : FileSystemObject.ConvertFromXElement(this.Value);
        } 
      }

      set 
      {
        if (value != null)
        {
          // The version, connection string and original source are copied when the location is
          // assigned. Setting ConnectionString or OriginalItemPath later does not update a
          // location that is already stored.
          value.SqlServerVersion = this.ActionProvider.Version;
          value.ConnectionString = this.ConnectionString;
          value.OriginalSource = this.OriginalItemPath;
        }

        this.location = value;
        // Value is kept in step with the location so that saving and reading back the asset give
        // the same object. Assigning null clears both.
        this.Value = (value == null) ? null : value.ConvertToXElement(false);
      }
    }

    /// <summary>
    /// Gets the underlying value of this test asset.
    /// 
    /// If the test asset is updated freely (e.g. not tied to application GUI controls), this property should
    ///   be used for establishing backing variables for the test asset.
    /// </summary>
    /// <value>
    /// The value.
    /// </value>
    public override XElement Value
    {
      get
      {
        return this.value;
      }

      protected set
      {
        this.value = value;
      }
    }
  }
}
