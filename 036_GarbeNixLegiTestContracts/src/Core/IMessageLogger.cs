using GarbeNix.LegiTest.Contracts.Generation;

namespace GarbeNix.LegiTest.Contracts.Core
{
    /// <summary>
    /// Represents anything which can log messages.
    /// </summary>
    // ReSharper disable once InconsistentNaming
    public interface IMessageLogger
    {
        /// <summary>
        /// Logs a message.
        /// </summary>
        void LogMessage(string message);

        /// <summary>
        /// Logs a message with a level.
        /// </summary>
        void LogMessage(GenerationLogMessageLevel level, string message);
    }
}
