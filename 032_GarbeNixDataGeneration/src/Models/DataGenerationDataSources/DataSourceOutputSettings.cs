/*
 * Describes the output of a data source by its CLR data type and nullability, and persists both to
 * an XML element tagged with a fixed settings id. The validation and capability members return
 * constants. Seeding, constraint and generation calls do nothing, so the values these settings
 * describe are always produced somewhere else.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.DataGeneration.Contracts;

namespace GarbeNix.DataGeneration.Models.DataGenerationDataSources
{
  // The DataSourceOutputSettings class isn't actually used as a "settings" strictly. It's more of a carrier for meta
  // data about a Data Generation Solution so things like seeding and constraint information can be passed down to
  // sources.
  [Export(typeof(IDataGeneratorOutputSettings))]
  public class DataSourceOutputSettings : IDataGeneratorOutputSettings, IXElementSerializable
  {
    /// <summary>
    /// Every instance shares this id, which Id returns and ToXElement writes as the "Id" attribute.
    /// </summary>
    private static readonly Guid SettingsTypeId = new Guid("3BF73A2F-A6AB-4831-822C-C70AED1DC2C6");
    private const string ElementName = "DataSourceOutputSettings";

    public DataSourceOutputSettings()
    {
    }

    /// <summary>
    /// DataType and IsNullable have private setters, so this constructor and FromXElement are the
    /// only ways to set them.
    /// </summary>
    public DataSourceOutputSettings(Type dataType, bool isNullable)
    {
      DataType = dataType;
      IsNullable = isNullable;
    }

    private const string DataGenerationColumnPropertyName = "DataGenerationColumn";
    private IDataGenerationColumn _dataGenerationColumn;

    #region Serialization

    public XElement ToXElement()
    {
      // A null DataType is written as an empty string, which FromXElement then skips instead of
      // resolving.
      return new XElement(ElementName
        , Id.ToXAttribute("Id")
        , (DataType == null ? String.Empty : DataType.FullName).ToXAttribute("dataType")
        , IsNullable.ToXAttribute("isNullable"));
    }

    /// <summary>
    /// The Id attribute is not read back because Id is constant. A blank dataType leaves DataType
    /// as it was, while a name that Type.GetType cannot resolve sets DataType to null.
    /// </summary>
    public void FromXElement(XElement element)
    {
      string dataType = element.GetChildAttributeValue("dataType");
      if (!String.IsNullOrWhiteSpace(dataType))
      {
        DataType = Type.GetType(dataType);
      }

      element.ParseChildAttribute("isNullable", XAttributeParsers.Boolean(x => IsNullable = x));
    }

    #endregion

    #region Properties

    /// <summary>
    /// For every column name the indexer reports no error; Error and IsErrorPresent are likewise
    /// constant.
    /// </summary>
    public string this[string columnName]
    {
      get { return String.Empty; }
    }

    [Browsable(false)]
    public string Error
    {
      get { return String.Empty; }
    }

    /// <summary>
    /// Only explicit values are reported as supported; random and sequential generation both report
    /// false.
    /// </summary>
    [Browsable(false)]
    public bool CanGenerateExplicitValues
    {
      get { return true; }
    }

    [Browsable(false)]
    public bool CanGenerateRandomValues
    {
      get { return false; }
    }

    [Browsable(false)]
    public bool CanGenerateSequentialValues
    {
      get { return false; }
    }

    [Browsable(false)]
    public IDataGenerationColumn DataGenerationColumn
    {
      get
      {
        return _dataGenerationColumn;
      }
      set
      {
        // PropertyChanged is raised only when a different column reference is assigned, so
        // assigning the same column again raises nothing.
        if (_dataGenerationColumn != value)
        {
          _dataGenerationColumn = value;
          PropertyChanged.Raise(this, DataGenerationColumnPropertyName);
        }
      }
    }

    [Browsable(false)]
    public bool IsUseExplicitValue { get; set; }

    [Browsable(false)]
    public Type DataType { get; private set; }

    [Browsable(false)]
    public Guid Id
    {
      get { return SettingsTypeId; }
    }

    [Browsable(false)]
    public bool IsErrorPresent
    {
      get { return false; }
    }

    [Browsable(false)]
    public bool IsNullable { get; private set; }

    #endregion

    #region Methods

    public object Clone()
    {
      // The copy carries the data type and nullability, and starts with no column.
      return new DataSourceOutputSettings(DataType, IsNullable);
    }

    /// <summary>
    /// Returns null instead of a value, and the seed and constraint calls below are ignored.
    /// </summary>
    public object GenerateOutput()
    {
      // Noop
      return null;
    }

    public void ApplySeed(int seed)
    {
      // Noop
    }

    public void ApplyConstraintsFrom(IDataGenerationColumn column)
    {
      // Noop
    }

    #endregion

    #region Events

    public event PropertyChangedEventHandler PropertyChanged;

    #endregion
  }
}
