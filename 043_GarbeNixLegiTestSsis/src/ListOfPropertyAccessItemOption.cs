namespace GarbeNix.LegiTest.Ssis
{
  using System.Collections.Generic;
  using GarbeNix.Common.Options;

  /// <summary>Class ListOfPropertyAccessItemOption.</summary>
  public class ListOfPropertyAccessItemOption : ComposedOption<IList<PropertyAccessItem>>
  {
    /// <summary>Initializes a new instance of the <see cref="ListOfPropertyAccessItemOption" /> class.</summary>
    /// <param name="elementName">Name of the element.</param>
    /// <param name="title">The title.</param>
    /// <param name="description">The description.</param>
    public ListOfPropertyAccessItemOption(string elementName, string title, string description)
      : base(elementName, title, description, new List<PropertyAccessItem>(), new ListOfPropertyAccessItemEditor())
    {
    }
  }
}
