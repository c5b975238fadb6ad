/*
 * Lists how a private key is protected; None, the default zero value, is a separate member from
 * NotEncrypted.
 */
namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [System.SerializableAttribute]
    public enum PrivateKeyEncryptionType
    {
        None,
        NotEncrypted,
        KeyIsEncryptedByTheMasterKey,
        KeyIsEncryptedByAUserDefinedPassword,
        KeyIsEncryptedByServiceMasterKey
    }
}
