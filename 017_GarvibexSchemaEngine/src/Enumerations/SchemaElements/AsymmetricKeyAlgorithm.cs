/*
 * Asymmetric key algorithms with their SQL keywords; None, value 0, is the only member without
 * one.
 */
using System;
using GarbeNix.Common.Sql.Attributes;

namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [Serializable()]
    public enum AsymmetricKeyAlgorithm
    {
        None,
        [Sql("RSA_512")]
        Rsa512Bit,
        [Sql("RSA_1024")]
        Rsa1024Bit,
        [Sql("RSA_2048")]
        Rsa2048Bit
    }
}
