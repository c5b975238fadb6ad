/*
 * Lists message type validation kinds; None, the zero value, is a separate member from
 * NoValidation.
 */
namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [System.SerializableAttribute]
    public enum ServiceMessageTypeValidation
    {
        None,
        NoValidation,
        Xml,
        Empty
    }
}
