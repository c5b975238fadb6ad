using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.GeneratorInterfaces;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.Models.DataGenerationDataSources
{
  /// <summary>
  /// A data generation source that is based on a Ado .Net compliant data source.
  /// </summary>
  [Export(typeof(IDataGenerator))]
  public sealed class AdoNetDataGenerationDataSource : DataGenerationDataSourceBase
  {
    /// <summary>
    /// The id of the data generation type.
    /// </summary>
    private const string AdoNetDataGenerationDataSourceId = "{1E50B52D-D448-4CAC-A059-7A1EA1946106}";

    /// <summary>
    /// The name of the data generation element.
    /// </summary>
    private const string AdoNetDataSourceElementName = "AdoNetDataSource";
    /// <summary>
    /// The name of the batch size attribute.
    /// </summary>
    private const string BatchSizeAttributeName = "BatchSize";

    /// <summary>
    /// The name of the connection string attribute.
    /// </summary>
    private const string ConnectionStringAttributeName = "ConnectionString";

    /// <summary>
    /// The name of the invariant name element.
    /// </summary>
    private const string InvariantNameAttributeName = "InvariantName";

    /// <summary>
    /// The name of the name element.
    /// </summary>
    private const string NameAttributeName = "Name";

    /// <summary>
    /// The name of the query element.
    /// </summary>
    private const string QueryAttributeName = "Query";

    /// <summary>
    /// The name of the IsSequential element.
    /// </summary>
    private const string IsSequentialAttributeName = "IsSequential";

    /// <summary>
    /// The provider id.
    /// </summary>
    private string _providerId;

    /// <summary>
    /// The query to execute.
    /// </summary>
    private string _query;

    /// <summary>
    /// The batch size.
    /// </summary>
    private int _batchSize;

    /// <summary>
    /// The editor connection string
    /// </summary>
    private string _editorConnectionString;

    /// <summary>
    /// The invariant name.
    /// </summary>
    private string _invariantName;

    /// <summary>
    /// If true indicates the data should be pulled sequentially.
    /// </summary>
    private bool _isSequential;

    /// <summary>
    /// Initializes a new instance of the <see cref="AdoNetDataGenerationDataSource" /> class.
    /// </summary>
    /// <remarks>
    /// Default Constructor required for exporting.
    /// </remarks>
    public AdoNetDataGenerationDataSource()
      : base(AdoNetDataSourceElementName, new Guid(AdoNetDataGenerationDataSourceId))
    {
      // Defaults to reading rows in order. RowIndex starts at -1 so the first sequential call
      // moves to row 0.
      IsSequential = true;
      RowIndex = -1;
    }

    /// <summary>
    /// Gets the display name.
    /// </summary>
    /// <value>
    /// The display name.
    /// </value>
    public override string DisplayName
    {
      get
      {
        return Strings.AdoNetDataSource;
      }
    }

    /// <summary>
    /// Gets the provider id.
    /// </summary>
    /// <value>
    /// The provider id.
    /// </value>
    public string ProviderId
    {
      get
      {
        return _providerId;
      }

      set
      {
        if (value == _providerId)
        {
          return;
        }

        _providerId = value;
        RaisePropertyChanged("ProviderId");
      }
    }

    /// <summary>
    /// Gets the query to get the data.
    /// </summary>
    /// <value>
    /// The query.
    /// </value>
    public string Query
    {
      get
      {
        return _query;
      }

      set
      {
        if (value == _query)
        {
          return;
        }

        _query = value;
        RaisePropertyChanged(QueryAttributeName);
      }
    }

    /// <summary>
    /// Gets the batch size.
    /// </summary>
    /// <value>
    /// The batch size.
    /// </value>
    public int BatchSize
    {
      get
      {
        return _batchSize;
      }

      set
      {
        if (value == _batchSize)
        {
          return;
        }

        _batchSize = value;
        RaisePropertyChanged(BatchSizeAttributeName);
      }
    }

    /// <summary>
    /// Gets the editor connection string.
    /// </summary>
    /// <value>
    /// The editor connection string.
    /// </value>
    public string EditorConnectionString
    {
      get
      {
        return _editorConnectionString;
      }

      set
      {
        // There is no equality check here, so every assignment raises both events.
        // ConnectionString is read from this field, so its listeners are notified too.
        _editorConnectionString = value;
        RaisePropertyChanged("EditorConnectionString");
        RaisePropertyChanged(ConnectionStringAttributeName);
      }
    }

    /// <summary>
    /// Gets the connection string
    /// </summary>
    /// <value>The connection string.</value>
    public string ConnectionString
    {
      get
      {
        // Inside a solution, the parameterization provider can replace the stored value; outside a
        // solution, the stored value is used as is.
        return Solution != null
          ? Solution.ParameterizationProvider.GetTypedParameter(() => ConnectionString, _editorConnectionString)
          : _editorConnectionString;
      }
    }

    /// <summary>
    /// Gets the invariant name.
    /// </summary>
    /// <value>
    /// The invariant name.
    /// </value>
    public string InvariantName
    {
      get
      {
        return _invariantName;
      }

      set
      {
        if (value == _invariantName)
        {
          return;
        }

        _invariantName = value;
        RaisePropertyChanged(InvariantNameAttributeName);
      }
    }

    /// <summary>
    /// Gets or sets a value indicating whether this instance is sequential.
    /// </summary>
    /// <value>
    ///   <c>true</c> if this instance is sequential; otherwise, <c>false</c>.
    /// </value>
    public bool IsSequential
    {
      get
      {
        return _isSequential;
      }
      set
      {
        if (value.Equals(_isSequential))
        {
          return;
        }

        _isSequential = value;
        RaisePropertyChanged(IsSequentialAttributeName);
      }
    }

    /// <summary>
    /// Creates a new instance of the IDataGenerator.
    /// </summary>
    /// <returns>
    /// New instance of this settings object.
    /// </returns>
    public override IDataGenerator CreateNewInstance()
    {
      return new AdoNetDataGenerationDataSource();
    }

    /// <summary>
    /// Executes the generator 1 time and generates the output collection.
    /// </summary>
    public override void Execute()
    {
      // The query runs once per instance; later calls keep the loaded table until IsExecuted is
      // reset.
      if (IsExecuted)
      {
        return;
      }

      if (String.IsNullOrWhiteSpace(InvariantName))
      {
        throw new InvalidOperationException(String.Format(CultureInfo.CurrentCulture, Strings.TheXXXMustBePopulated, InvariantNameAttributeName));
      }

      // This check uses the resolved ConnectionString, not the stored editor value, so a value
      // supplied through parameters passes.
      if (string.IsNullOrWhiteSpace(ConnectionString))
      {
        throw new InvalidOperationException(String.Format(CultureInfo.CurrentCulture, Strings.TheXXXMustBePopulated, ConnectionStringAttributeName));
      }

      if (String.IsNullOrWhiteSpace(Query))
      {
        throw new InvalidOperationException(String.Format(CultureInfo.CurrentCulture, Strings.TheXXXMustBePopulated, QueryAttributeName));
      }

      // The whole result set is loaded into memory; BatchSize is not used in this call.
      Data = AdoNetHelper.ExecuteQueryIntoDataTable(InvariantName, ConnectionString, Query, false);
      IsExecuted = true;
    }

    /// <summary>
    /// Moves the generator to the next row and pushes the generated values to the outputs. Additionally, configures the IsRowGenerated property.
    /// </summary>
    /// <exception cref="System.InvalidOperationException">The data source must be executed before retrieving the next row of data.</exception>
    public override void GenerateNextRow()
    {
      if (!IsExecuted || Data == null)
      {
        throw new InvalidOperationException("The data source must be executed before retrieving the next row of data.");
      }

      // The row is marked generated even when the table is empty; in that case no output receives
      // a value.
      IsRowGenerated = true;

      if (Data.Rows == null || Data.Rows.Count < 1)
      {
        return;
      }

      if (IsSequential)
      {
        // Sequential reading wraps around. With 3 rows, successive calls use rows 0, 1, 2, 0 and
        // so on.
        RowIndex++;
        if (RowIndex >= Data.Rows.Count)
        {
          RowIndex = 0;

        }
      }
      else
      {
        // The upper bound of Random.Next is exclusive, so the index always falls within the row
        // count.
        RowIndex = Data.Rows.Count == 1 ? 0 : Random.Next(0, Data.Rows.Count);
      }

      foreach (IDataGeneratorOutput output in Outputs)
      {
        // Each output reads the column whose name equals its own Name; a name missing from the
        // result set makes the indexer throw.
        output.SetGeneratedValue(Data.Rows[RowIndex][output.Name]);
      }
    }

    /// <summary>
    /// Creates a new instance of the settings editor for configuring this generator.
    /// </summary>
    /// <param name="solution">The solution.</param>
    /// <param name="implicitOutputs">The implicit outputs.</param>
    /// <returns>An editor</returns>
    public override GeneratorEditor CreateEditor(IDataGenerationSolution solution, IList<IDataGeneratorOutput> implicitOutputs)
    {
      return new AdoNetDataGenerationEditor(solution, this);
    }

    /// <summary>
    /// Populates this object from the specified <c>element</c>.
    /// </summary>
    /// <param name="element">The element.</param>
    public override void FromXElement(XElement element)
    {
      // The base class reads the element before the null check here, so a null element reaches the
      // base first.
      base.FromXElement(element);

      if (element == null)
      {
        throw new ArgumentNullException("element");
      }

      Name = element.GetChildAttributeValue(NameAttributeName);
      Query = element.GetChildAttributeValue(QueryAttributeName);
      InvariantName = element.GetChildAttributeValue(InvariantNameAttributeName);

      element.ParseChildAttribute(BatchSizeAttributeName, XAttributeParsers.Int32(x => BatchSize = x));

      // The value is stored encrypted and decrypted on load; a blank attribute clears the
      // connection string to null.
      string encryptedConnectionString = element.GetChildAttributeValue(ConnectionStringAttributeName);
      EditorConnectionString = !string.IsNullOrWhiteSpace(encryptedConnectionString)
        ? StringEncrypt.Decrypt(encryptedConnectionString)
        : null;

      // When the attribute is missing or cannot be parsed, this falls back to sequential reading,
      // matching the constructor default.
      if (!element.ParseChildAttribute(IsSequentialAttributeName, XAttributeParsers.Boolean(x => IsSequential = x)))
      {
        IsSequential = true;
      }
    }

    /// <summary>
    /// Serializes this object to an <see cref="XElement"/>.
    /// </summary>
    public override XElement ToXElement()
    {
      XElement returnValue = base.ToXElement();

      returnValue.Add
      (
        BatchSize.ToXAttribute(BatchSizeAttributeName),
        String.IsNullOrWhiteSpace(Query) ? String.Empty.ToXAttribute(QueryAttributeName) : Query.ToXAttribute(QueryAttributeName),
        String.IsNullOrWhiteSpace(InvariantName) ? String.Empty.ToXAttribute(InvariantNameAttributeName) : InvariantName.ToXAttribute(InvariantNameAttributeName),
        String.IsNullOrWhiteSpace(EditorConnectionString) ? String.Empty.ToXAttribute(ConnectionStringAttributeName) : StringEncrypt.Encrypt(EditorConnectionString).ToXAttribute(ConnectionStringAttributeName),
        IsSequential.ToXAttribute(IsSequentialAttributeName)
      );

      return returnValue;
    }
  }
}
