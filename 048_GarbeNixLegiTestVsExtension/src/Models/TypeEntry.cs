namespace GarbeNix.LegiTest.VsExtension.Models
{
  using System;

  /// <summary>
  /// Entry model for associating a Type as a category for test suite items.
  /// </summary>
  public class TypeEntry
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="TypeEntry"/> class.
    /// </summary>
    /// <param name="type">The type.</param>
    /// <exception cref="System.ArgumentNullException">If the type parameter is null.</exception>
    public TypeEntry(Type type)
    {
      if (type == null)
      {
        throw new ArgumentNullException("type");
      }

      // The type is kept only for display; ToString shows its short Name, not the
      // namespace-qualified name.
      this._type = type;
    }

    /// <summary>
    /// Returns a string that represents the current object.
    /// </summary>
    /// <returns>
    /// A string that represents the current object.
    /// </returns>
    public override string ToString()
    {
      // Two different types with the same short name display identically.
      return this._type.Name;
    }

    /// <summary>
    /// The type
    /// </summary>
    private readonly Type _type;
  }
}
