/*
 * Sealed message carrying one flag, IsDatabaseValid, which reports the outcome of a database
 * validation. The flag is set once in the constructor.
 */
namespace GarbeNix.Common.Messages
{
    /// <summary>
    /// DatabaseValidationCompletedMessage
    /// </summary>
    public sealed class DatabaseValidationCompletedMessage
    {
        public DatabaseValidationCompletedMessage(bool isDatabaseValid)
        {
            this.IsDatabaseValid = isDatabaseValid;
        }

        public bool IsDatabaseValid { get; private set; }
    }
}
