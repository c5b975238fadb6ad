#region

using System;

#endregion

namespace Garvibex.SchemaEngine.Exceptions
{
  /// <summary>
  /// Exception thrown when schema warning occurs
  /// </summary>
  public class SchemaLoadWarningException : WarningException
  {
    /// <summary>
    /// Kept so the handler can tell which data source raised the warning.
    /// </summary>
    private readonly string _dataSource;

    /// <summary>
    /// Initializes the exception
    /// </summary>
    /// <param name="message">Exception message</param>
    /// <param name="dataSource">Data source</param>
    public SchemaLoadWarningException(string message, string dataSource)
      : base(message)
    {
      _dataSource = dataSource;
    }

    /// <summary>
    /// Initializes the exception
    /// </summary>
    /// <param name="message">Exception message</param>
    /// <param name="innerException">Exception being wrapped</param>
    /// <param name="dataSource">Data source</param>
    public SchemaLoadWarningException(string message, Exception innerException, string dataSource)
      : base(message, innerException)
    {
      _dataSource = dataSource;
    }

    /// <summary>
    /// Gets the data source
    /// </summary>
    public string DataSource
    {
      get
      {
        return _dataSource;
      }
    }
  }
}
