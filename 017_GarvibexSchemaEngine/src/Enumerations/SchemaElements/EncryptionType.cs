/*
 * Enumerates encryption kinds as plain numbers, with no Sql keyword attached to members.
 */
namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    public enum EncryptionType
    {
        /// <summary>
        /// An unset field defaults to this zero value.
        /// </summary>
        None = 0,
        Deterministic = 1,
        Randomized = 2
    }
}
