/*
 * Supplies one output for each supported CLR type, each backed by settings from a factory, and on
 * every row asks each output to produce its own value. LoadOutputs fills Outputs once, and
 * DetectBestAvailableOutputForColumn clones the output whose data type matches a column, binds it
 * to that column and seeds it. ApplySeed stores a base seed and derives a separate seed for each
 * output from its name. The object is persisted as XML, and the edit methods use a serialized
 * snapshot to roll back changes.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.CustomDataTypes;
using GarbeNix.DataGeneration.DefaultDataGenerator;
using GarbeNix.DataGeneration.Factories;
using GarbeNix.DataGeneration.Helpers;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.Models.DataGenerationDataSources
{
  [Export(typeof(IDataGenerator))]
  public class RandomDataGenerator : IDataGenerator, IEditableObject
  {
    private const string DisplayNameAttributeName = "DisplayName";
    private const string IdAttributeName = "GeneratorTypeId";
    private const string OutputsElementName = "Outputs";
    private const string RandomDataGeneratorElementName = "RandomDataGenerator";

    /// <Note>
    /// This must be maintained so when display names are created for these types, they are structured the
    /// same as they would be if derived for Generic Types.
    /// </Note>
    private static readonly Type[] SupportedTypesCollection =
    {
      typeof(String),
      typeof(Int32), typeof(Int64), typeof (Double), 
      typeof(Int32?), typeof(Int64?), typeof(Double?),
      typeof(Boolean), typeof(Boolean?), typeof(float), typeof(float?),
      typeof(Int16), typeof(Int16?), typeof(Char), typeof(Char?),
      typeof(Byte), typeof(Byte?), typeof(Decimal), typeof(Decimal?),
      typeof(DateTime), typeof(DateTime?), typeof(DateTimeOffset), typeof(DateTimeOffset?),
      typeof(Guid), typeof(Guid?),
      typeof(AsciiChar), typeof(AsciiString)
    };

    private const string NameAttributeName = "Name";
    private string _name;
    /// <summary>
    /// Holds the base seed from the last ApplySeed and is reused when seeding clones; it stays 0
    /// until ApplySeed is called, which makes every derived seed 0.
    /// </summary>
    private int _seed;

    public RandomDataGenerator()
    {
      Outputs = new ObservableCollection<IDataGeneratorOutput>();
    }

    public bool IsRowGenerated { get; private set; }

    public string ElementName
    {
      get { return RandomDataGeneratorElementName; }
    }

    public IDataGenerationSolution Solution
    {
      get;
      set;
    }

    public void ApplySeed(int seed)
    {
      _seed = seed;
      Outputs.Each(ApplySeed);
    }

    private void ApplySeed(IDataGeneratorOutput output)
    {
      // Nameless outputs use this multiplier instead of a name hash, so base seed 3 becomes 3 *
      // 1371243 = 4113729. The product wraps on overflow because C# is unchecked by default.
      int variantValue = 1371243;
      if (!String.IsNullOrWhiteSpace(output.Name))
      {
        // When the output has a name, its hash replaces the fallback, so the derived seed depends
        // on the output name.
        variantValue = output.Name.GetStableHashCode();
      }

      int sourceSeed = _seed * variantValue;

      if (output.Settings != null)
      {
        output.Settings.ApplySeed(sourceSeed);
      }
    }

    public void Execute()
    {
      // Noop
    }

    public void ClearData()
    {
      ClearGeneratedValues();
    }

    public void ClearGeneratedValues()
    {
      Outputs.Where(x => x != null).Each(x => x.ClearGeneratedValues());
      // Clears the row flag as well, so the next GenerateNextRow has to set it again.
      ResetIsRowGenerated();
    }

    public IDataGenerator CreateNewInstance()
    {
      return new RandomDataGenerator();
    }

    public IDataGeneratorOutput DetectBestAvailableOutputForColumn(IDataGenerationColumn column)
    {
      if (column == null)
      {
        throw new ArgumentNullException("column");
      }

      // Types must be exactly equal, so int and int? columns match different outputs. When no
      // output matches, the clone below is null and null is returned.
      IDataGeneratorOutput sourceOutput = Outputs.FirstOrDefault(x => x.Settings != null
        && x.Settings.DataType == column.InternalDataType);

      // The clone is bound to the column, leaving the template in Outputs shared and unbound.
      IDataGeneratorOutput clone = sourceOutput?.Clone() as IDataGeneratorOutput;

      if (clone != null && clone.Settings != null)
      {
        // The column is bound first, then its constraints are applied, and the seed is applied
        // last to the constrained settings.
        clone.Settings.DataGenerationColumn = column;
        clone.Settings.ApplyConstraintsFrom(column);
        ApplySeed(clone);
      }

      return clone;
    }

    public void LoadOutputs()
    {
      // Returns early when any outputs exist, so repeated calls do not duplicate them and outputs
      // loaded from XML are kept.
      if (Outputs.Any())
      {
        return;
      }
      
      foreach (Type supportedType in SupportedTypesCollection)
      {
        IDataGeneratorOutputSettings settings = DataGeneratorOutputSettingsFactory.CreateOutputSettings(supportedType);

        // Types for which the factory has no settings get no output.
        if (settings == null)
        {
          continue;
        }

        string outputDisplayName;
        // A nullable entry is named after its type argument: typeof(int?) yields " Int32", which
        // is trimmed to "Int32", the same name the plain Int32 entry gets.
        if (supportedType.IsGenericType)
        {
          string genericTypeArguments = GetGenericArgumentsDisplay(supportedType);
          genericTypeArguments = genericTypeArguments.Trim().Trim(',').Trim();
          outputDisplayName = String.IsNullOrWhiteSpace(genericTypeArguments) ? supportedType.Name : genericTypeArguments;
        }
        else
        {
          outputDisplayName = supportedType.Name;
        }
        
        DefaultDataGeneratorOutput output = new DefaultDataGeneratorOutput(outputDisplayName, settings);
        Outputs.Add(output);
      }
    }

    public GeneratorEditor CreateEditor(IDataGenerationSolution solution, IList<IDataGeneratorOutput> implicitOutputs)
    {
      // There is no settings editor for this generator.
      return null;
    }

    public Guid Id
    {
      get { return Guid.Empty; }
    }

    public IList<IDataGeneratorOutput> Outputs { get; private set; }

    public string DisplayName
    {
      get { return Strings.DefaultRandomDataGenerator; }
    }

    public string Name
    {
      // With no name set, the display name is used, so ToXElement writes the display name as Name.
      get { return _name ?? DisplayName; }
      set
      {
        if (value == _name)
        {
          return;
        }

        _name = value;
        RaisePropertyChanged(NameAttributeName);
      }
    }

    private static string GetGenericArgumentsDisplay(Type type)
    {
      // Folds the type arguments into a space-separated string and wraps nested generics in angle
      // brackets. For example, Dictionary<string, List<int>> gives " String" and then " String <
      // Int32>".
      return type.GetGenericArguments().Aggregate(String.Empty, (current, genericArgument) => genericArgument.IsGenericType
        ? String.Format(CultureInfo.CurrentCulture, "{0} <{1}>", current, GetGenericArgumentsDisplay(genericArgument))
        : String.Format(CultureInfo.CurrentCulture, "{0} {1}", current, genericArgument.Name));
    }

    public event PropertyChangedEventHandler PropertyChanged;

    [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Is event raiser.")]
    [NotifyPropertyChangedInvocator]
    protected virtual void RaisePropertyChanged(string propertyName)
    {
      PropertyChanged.Raise(this, propertyName);
    }

    public XElement ToXElement()
    {
      XElement root = new XElement(RandomDataGeneratorElementName
        , string.IsNullOrWhiteSpace(Name) ? String.Empty.ToXAttribute(NameAttributeName) : Name.ToXAttribute(NameAttributeName)
        , string.IsNullOrWhiteSpace(DisplayName) ? String.Empty.ToXAttribute(DisplayNameAttributeName) : DisplayName.ToXAttribute(DisplayNameAttributeName)
        , Id.ToXAttribute(IdAttributeName));

      XElement outputsElement = new XElement(OutputsElementName);
      // Null outputs are skipped when writing.
      Outputs.Where(x => x != null).Each(x => outputsElement.Add(x.ToXElement()));

      root.Add(outputsElement);

      return root;
    }

    public void FromXElement(XElement element)
    {
      if (element == null)
      {
        throw new ArgumentNullException("element");
      }

      // The element name is matched case-insensitively.
      if (String.IsNullOrWhiteSpace(element.Name.LocalName)
        || String.Compare(element.Name.LocalName, RandomDataGeneratorElementName, StringComparison.OrdinalIgnoreCase) != 0)
      {
        throw new ArgumentException(Strings.IncorrectElementName, "element");
      }

      Name = element.GetChildAttributeValue(NameAttributeName);

      // Outputs are cleared before reading, so a missing Outputs element leaves the list empty,
      // and a later LoadOutputs call would refill it.
      Outputs.Clear();

      XElement outputsElement = element.Element(OutputsElementName);
      if (outputsElement == null)
      {
        return;
      }

      // A factory turns each child element into an output; the lazy query runs when Each
      // enumerates it.
      IEnumerable<IDataGeneratorOutput> outputs = outputsElement.Elements()
        .Select(DataGeneratorOutputFactory.CreateGeneratorOutputFromXElement);

      outputs.Each(Outputs.Add);
    }

    public void GenerateNextRow()
    {
      // The row flag is set before generating, and null outputs are skipped.
      IsRowGenerated = true;
      Outputs.Each(GenerateSingleOutput);
    }

    private static void GenerateSingleOutput(IDataGeneratorOutput x)
    {
      if (x == null)
      {
        return;
      }

      x.GenerateOutput();
    }

    public void ResetIsRowGenerated()
    {
      IsRowGenerated = false;
    }

    /// <summary>
    /// Holds the snapshot taken by BeginEdit; EndEdit discards it.
    /// </summary>
    private XElement _backup;

    public void BeginEdit()
    {
      _backup = ToXElement();
    }

    public void EndEdit()
    {
      _backup = null;
    }

    public void CancelEdit()
    {
      // Without a snapshot, CancelEdit does nothing. Otherwise, replaying the snapshot replaces
      // Outputs with newly deserialized objects instead of restoring the original instances.
      if (_backup != null)
      {
        FromXElement(_backup);
      }
    }
  }
}
