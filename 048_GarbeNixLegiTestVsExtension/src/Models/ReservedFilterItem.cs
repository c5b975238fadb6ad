namespace GarbeNix.LegiTest.VsExtension.Models
{
  using System.Collections.Generic;

  /// <summary>
  /// Internal item
  /// </summary>
  public class ReservedFilterItem
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="ReservedFilterItem"/> class.
    /// </summary>
    /// <param name="pair">The pair.</param>
    public ReservedFilterItem(KeyValuePair<string, string> pair)
    {
      this._pair = pair;
    }

    /// <summary>
    /// Gets the key.
    /// </summary>
    /// <value>
    /// The key.
    /// </value>
    public string Key
    {
      get
      {
        // A default KeyValuePair has null key and value; the getters map those to empty strings so
        // bindings never see null.
        return this._pair.Key ?? string.Empty;
      }
    }

    /// <summary>
    /// Gets the value.
    /// </summary>
    /// <value>
    /// The value.
    /// </value>
    public string Value
    {
      get
      {
        // Same rule as Key: a null value is exposed as an empty string.
        return this._pair.Value ?? string.Empty;
      }
    }

    /// <summary>
    /// Field to initialize
    /// </summary>
    private readonly KeyValuePair<string, string> _pair;
  }
}
