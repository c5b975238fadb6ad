#region

using System;

#endregion

namespace Garvibex.SchemaEngine.Exceptions
{
  /// <summary>
  /// Fatal error exceptions
  /// </summary>
  public class FatalErrorException : Exception
  {
    /// <summary>
    /// Initializes the exception
    /// </summary>
    /// <param name="message">Exception message</param>
    public FatalErrorException(string message) : base(message)
    {
    }

    /// <summary>
    /// Initializes the exception
    /// </summary>
    /// <param name="message">Exception message</param>
    /// <param name="innerException">Exception being wrapped</param>
    public FatalErrorException(string message, Exception innerException) : base(message, innerException)
    {
    }
  }

  /// <summary>
  /// Schema loading fatal error exception
  /// </summary>
  public class SchemaLoadFatalErrorException : FatalErrorException
  {
    /// <summary>
    /// Kept so the handler can tell which data source failed to load.
    /// </summary>
    private readonly string _dataSource;

    /// <summary>
    /// Initializes the exception
    /// </summary>
    /// <param name="message">Exception message</param>
    /// <param name="dataSource">Data source</param>
    public SchemaLoadFatalErrorException(string message, string dataSource)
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
    public SchemaLoadFatalErrorException(string message, Exception innerException, string dataSource)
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
