using System;
using System.Diagnostics.CodeAnalysis;
using System.Security.Cryptography;

using GarbeNix.LegiTest.HostIntegration;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Class HashHelper.
    /// </summary>
    public static class HashHelper
    {
        /// <summary>Computes the SHA1 hash of the passed in item.</summary>
        /// <param name="value">The value.</param>
        /// <returns>System.String.</returns>
        [SuppressMessage("ReSharper", "InconsistentNaming", Justification = "SHA1 is correct name of algorithm")]
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", Justification = "SHA1 is correct name of algorithm")]
        public static string ComputeSHA1Hash(this object value)
        {
            return ComputeHash<SHA1CryptoServiceProvider>(value);
        }

        /// <summary>Computes the hash.</summary>
        /// <typeparam name="THash">The type of the t hash.</typeparam>
        /// <param name="value">The value.</param>
        /// <returns>System.String.</returns>
        private static string ComputeHash<THash>(object value)
            where THash : HashAlgorithm, new()
        {
            // The algorithm instance is disposed once the hash is read.
            using (var calculator = new THash())
            {
                // The hash covers the serialized form of the value, so equal serializations give
                // equal hashes.
                calculator.ComputeHash(SerializationHandler.Serialize(value));
                return Convert.ToBase64String(calculator.Hash);
            }
        }
    }
}
