#region

using System;

#endregion

namespace Garvibex.SchemaEngine.Exceptions
{
  /// <summary>
  /// General warning exception
  /// </summary>
  public class WarningException : Exception
  {
    /// <summary>
    /// Initializes the exception
    /// </summary>
    /// <param name="message">Exception message</param>
    public WarningException(string message) : base(message)
    {
    }

    /// <summary>
    /// Initializes the exception
    /// </summary>
    /// <param name="message">Exception message</param>
    /// <param name="innerException">Exception being wrapped</param>
    public WarningException(string message, Exception innerException) : base(message, innerException)
    {
    }
  }
}
