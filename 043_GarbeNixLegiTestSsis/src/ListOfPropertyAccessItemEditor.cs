namespace GarbeNix.LegiTest.Ssis
{
  using System;
  using System.Collections.Generic;
  using System.Linq;
  using System.Xml.Linq;
  using GarbeNix.Common.Options;
  using GarbeNix.UI.Sql.Properties;

  /// <summary>Class ListOfPropertyAccessItemEditor.</summary>
  public class ListOfPropertyAccessItemEditor : IComposedOptionEditor<IList<PropertyAccessItem>>
  {
    /// <summary>Initializes a new instance of the <see cref="ListOfPropertyAccessItemEditor" /> class.</summary>
    public ListOfPropertyAccessItemEditor()
    {
    }

    /// <summary>Serializes the specified value to a string.</summary>
    /// <param name="value">The value.</param>
    /// <returns>The serialized string.</returns>
    public string Serialize(IList<PropertyAccessItem> value)
    {
      if (value == null)
      {
        throw new ArgumentNullException("value");
      }

      // The output has an "Objects" root element with one child per item; Deserialize reads back
      // only children named "PropertyAccessItem".
      var xElement = new XElement("Objects");
      foreach (var item in value)
      {
        xElement.Add(item.ConvertToXElement());
      }

      return xElement.ToString();
    }

    /// <summary>Deserializes the specified value from a string</summary>
    /// <param name="value">The serialized value.</param>
    /// <returns>An instance of the object represented by the string.</returns>
    public IList<PropertyAccessItem> Deserialize(string value)
    {
      // XElement.Parse throws on a null or malformed string; an empty root gives an empty list.
      var xml = XElement.Parse(value);
      return xml.Elements("PropertyAccessItem").Select(PropertyAccessItem.ConvertFromXElement).ToList();
    }

    /// <summary>Display an editor for this option</summary>
    /// <param name="value">The value.</param>
    /// <param name="owner">The owner.</param>
    /// <returns>The updated result</returns>
    public ComposedEditorResult<IList<PropertyAccessItem>> ShowEditor(IList<PropertyAccessItem> value, IntPtr owner)
    {
      // No dialog editor is provided; items are edited through the action's own editor control.
      return ComposedEditorResult<IList<PropertyAccessItem>>.Invalid("Cannot show an editor for this element.");
    }

    /// <summary>Gets a user presentable value of the one supplied.</summary>
    /// <param name="value">The value.</param>
    /// <returns>A user presentable value.</returns>
    public string GetShownValue(IList<PropertyAccessItem> value)
    {
      if (value == null)
      {
        throw new ArgumentNullException("value");
      }

      if (value.Count > 0)
      {
        // For example, names A and B are shown as "A, B". Aggregate is only called when the list
        // is non-empty, because it throws on an empty sequence.
        return value.Select(x => x.Name).Aggregate((c, n) => c + ", " + n);
      }

      return Strings.Editor_None_Selected;
    }
  }
}
