using System;

using GarbeNix.LegiTest.Contracts.Generation;

namespace GarbeNix.LegiTest.Contracts.Generation
{
  /// <summary>
  /// Provides arguments for log messages.
  /// </summary>
  public class GenerationLogMessageEventArgs : EventArgs
  {
    private string message;

    /// <summary>
    /// Initializes a new instance of the <see cref="GenerationLogMessageEventArgs"/> class.
    /// </summary>
    /// <param name="level">The log level.</param>
    /// <param name="message">The log message.</param>
    public GenerationLogMessageEventArgs(GenerationLogMessageLevel level, string message)
    {
      // Empty or whitespace-only messages are rejected too, although the exception type names only
      // null.
      if (string.IsNullOrWhiteSpace(message))
        throw new ArgumentNullException("message");

      this.Level = level;
      this.Message = message;
    }

    /// <summary>
    /// Gets the verbosity of this message.
    /// </summary>
    /// <value>The log message level.</value>
    public GenerationLogMessageLevel Level
    {
      // Level is stored as given, with no range check on the enum value.
      get; private set;
    }

    /// <summary>
    /// Gets the message.
    /// </summary>
    /// <value>The message.</value>
    public string Message
    {
      get
      {
        return this.message;
      }
      private set
      {
        this.message = value;
      }
    }
  }
}
