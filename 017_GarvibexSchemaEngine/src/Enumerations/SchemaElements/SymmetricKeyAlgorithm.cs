/*
 * Lists symmetric key algorithms, each member except None tagged through SqlAttribute with its SQL
 * keyword text, such as AES_256 for Aes256 and TRIPLE_DES_3KEY for TripleDes3Key.
 */
namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    using GarbeNix.Common.Sql.Attributes;

    [System.SerializableAttribute]
    public enum SymmetricKeyAlgorithm
    {
        /// <summary>
        /// None is the only member without a SqlAttribute, and it is the default zero value.
        /// </summary>
        None,
        [SqlAttribute("RC2")]
        Rc2,
        [SqlAttribute("RC4")]
        Rc4,
        [SqlAttribute("DES")]
        Des,
        [SqlAttribute("TRIPLE_DES")]
        TripleDes,
        [SqlAttribute("TRIPLE_DES_3KEY")]
        TripleDes3Key,
        [SqlAttribute("DESX")]
        DesX,
        [SqlAttribute("AES_128")]
        Aes128,
        [SqlAttribute("AES_192")]
        Aes192,
        [SqlAttribute("AES_256")]
        Aes256,
        [SqlAttribute("EKM_KEY")]
        EkmKey
    }
}
