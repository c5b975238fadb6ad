namespace GarbeNix.Common.Sql.Helper
{
    using System;
    using System.Data.SqlClient;
    using System.Diagnostics.CodeAnalysis;
    using GarbeNix.Common.Helper;

    /// <summary>
    /// Used to simplify many of the ConnectionString operations that used to be done repeatedly
    /// </summary>
    /// <remarks>This class should not be directly instantiated</remarks>
    public static class ConnectionStringHelper
    {
        /// <summary>
        /// Determines whether the two connection strings are equal.
        /// </summary>
        /// <param name="connectionString1">The first string to test equality.</param>
        /// <param name="connectionString2">The second string to test equality.</param>
        /// <returns>
        ///   <c>true</c> if the connection strings are equal; otherwise, <c>false</c>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// Parameter value was a null reference.
        /// </exception>
        public static bool AreEqual(string connectionString1, string connectionString2)
        {
            // Each string is parsed by SqlConnectionStringBuilder, so keyword synonyms and
            // ordering do not affect the result. A malformed string throws from the builder rather
            // than returning false.
            return ConnectionStringHelper.AreEqual(new SqlConnectionStringBuilder(connectionString1), new SqlConnectionStringBuilder(connectionString2));
        }

        /// <summary>
        /// Determines whether the two connection strings are equal.
        /// </summary>
        /// <param name="connectionString1">The first string to test equality.</param>
        /// <param name="connectionString2">The second parsed string to test equality.</param>
        /// <returns>
        ///   <c>true</c> if the connection strings are equal; otherwise, <c>false</c>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// Parameter value was a null reference.
        /// </exception>
        public static bool AreEqual(string connectionString1, SqlConnectionStringBuilder connectionString2)
        {
            return ConnectionStringHelper.AreEqual(new SqlConnectionStringBuilder(connectionString1), connectionString2);
        }

        /// <summary>
        /// Determines whether the two connection strings are equal.
        /// </summary>
        /// <param name="connectionString1">The first parsed string to test equality.</param>
        /// <param name="connectionString2">The second string to test equality.</param>
        /// <returns>
        ///   <c>true</c> if the connection strings are equal; otherwise, <c>false</c>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// Parameter value was a null reference.
        /// </exception>
        public static bool AreEqual(SqlConnectionStringBuilder connectionString1, string connectionString2)
        {
            return ConnectionStringHelper.AreEqual(connectionString1, new SqlConnectionStringBuilder(connectionString2));
        }

        /// <summary>
        /// Determines whether the two connection strings are equal.
        /// </summary>
        /// <param name="connectionString1">The first parsed string to test equality.</param>
        /// <param name="connectionString2">The second parsed string to test equality.</param>
        /// <returns>
        ///   <c>true</c> if the connection strings are equal; otherwise, <c>false</c>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// Parameter value was a null reference.
        /// </exception>
        public static bool AreEqual(SqlConnectionStringBuilder connectionString1, SqlConnectionStringBuilder connectionString2)
        {
            if (connectionString1==null)
            {
                throw new ArgumentNullException("connectionString1");
            }

            if (connectionString2==null)
            {
                throw new ArgumentNullException("connectionString2");
            }

            // Server, database and user are compared case-insensitively; the password is compared
            // with case. Other keywords, such as timeouts or encryption, are ignored, so strings
            // that differ only there count as equal.
            return (string.Equals(connectionString1.DataSource, connectionString2.DataSource, StringComparison.OrdinalIgnoreCase) &&
                string.Equals(connectionString1.InitialCatalog, connectionString2.InitialCatalog, StringComparison.OrdinalIgnoreCase) &&
                string.Equals(connectionString1.UserID, connectionString2.UserID, StringComparison.OrdinalIgnoreCase) &&
                string.Equals(connectionString1.Password, connectionString2.Password, StringComparison.Ordinal) &&
                (connectionString1.IntegratedSecurity == connectionString2.IntegratedSecurity));
        }
        
        /// <summary>
        /// Provide the same connection string as typed, but without password so that it may be stored in the
        /// data flow package without being become a security risk.
        /// </summary>
        /// <param name="actualValue">The actual value.</param>
        /// <returns>Connection string value</returns>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification="Traps multiple exceptions possible from ConnectionStringBuilder")]
        public static string CleanConnectionString(string actualValue)
        {
            try
            {
                if (string.IsNullOrEmpty(actualValue))
                {
                    // Empty input gives null, not an empty string.
                    return null;
                }

                SqlConnectionStringBuilder connectionStringBuilder = new SqlConnectionStringBuilder(actualValue);

                // Clear password so we don't save it in the data flow package
                if (!string.IsNullOrEmpty(connectionStringBuilder.Password))
                {
                    // Any non-empty password is swapped for a fixed mask, so the result cannot be
                    // used to connect. Whether a password was set can still be seen; its length
                    // cannot.
                    connectionStringBuilder.Password = "***********";
                }

                // Rebuilt by the builder, so keywords may be normalized and reordered compared
                // with the input.
                return connectionStringBuilder.ConnectionString;
            }
            catch (Exception)
            {
                // Unparseable input gives null, since a password in it could not be removed.
                return null;
            }
        }

        /// <summary>
        /// Gets the password decrypted connection string.
        /// </summary>
        /// <param name="connectionString">The connection string.</param>
        /// <returns>String value</returns>
        public static string GetPasswordDecryptedConnectionString(string connectionString)
        {
            // Null or malformed input throws from the builder here; only CryptographicException
            // from decryption is absorbed below.
            SqlConnectionStringBuilder connectionStringBuilder = new SqlConnectionStringBuilder(connectionString);

            if (!string.IsNullOrEmpty(connectionStringBuilder.Password))
            {
                try
                {
                    // The password is assumed to have been produced by
                    // GetPasswordEncryptedConnectionString. If it cannot be decrypted, it is kept
                    // as-is, so plain-text passwords pass through.
                    string decrypted = StringEncrypt.Decrypt(connectionStringBuilder.Password);
                    connectionStringBuilder.Password = decrypted;
                }
                catch (System.Security.Cryptography.CryptographicException)
                {
                    /* just return existing password if it is not encrypted correctly */
                }
            }

            return connectionStringBuilder.ConnectionString;
        }

        /// <summary>
        /// Gets the password encrypted connection string.
        /// </summary>
        /// <param name="connectionString">The connection string.</param>
        /// <returns>String value</returns>
        public static string GetPasswordEncryptedConnectionString(string connectionString)
        {
            SqlConnectionStringBuilder connectionStringBuilder = new SqlConnectionStringBuilder(connectionString);

            if (!string.IsNullOrEmpty(connectionStringBuilder.Password))
            {
                // Calling this twice encrypts an already encrypted password again; one decrypt
                // then leaves ciphertext.
                connectionStringBuilder.Password = StringEncrypt.Encrypt(connectionStringBuilder.Password);
            }

            return connectionStringBuilder.ConnectionString;
        }

        /// <summary>
        /// Like AreEqual, but only determines whether the server and database of the two connection strings are equal.
        /// </summary>
        /// <param name="connectionString1">The first string to test equality.</param>
        /// <param name="connectionString2">The second string to test equality.</param>
        /// <returns>
        ///   <c>true</c> if the server and database are equal; otherwise, <c>false</c>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// Parameter value was a null reference.
        /// </exception>
        public static bool ServerAndDatabaseAreEqual(string connectionString1, string connectionString2)
        {
            return ConnectionStringHelper.ServerAndDatabaseAreEqual(new SqlConnectionStringBuilder(connectionString1), new SqlConnectionStringBuilder(connectionString2));
        }

        /// <summary>
        /// Like AreEqual, but only determines whether the server and database of the two connection strings are equal.
        /// </summary>
        /// <param name="connectionString1">The first string to test equality.</param>
        /// <param name="connectionString2">The second parsed string to test equality.</param>
        /// <returns>
        ///   <c>true</c> if the server and database are equal; otherwise, <c>false</c>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// Parameter value was a null reference.
        /// </exception>
        public static bool ServerAndDatabaseAreEqual(string connectionString1, SqlConnectionStringBuilder connectionString2)
        {
            return ConnectionStringHelper.ServerAndDatabaseAreEqual(new SqlConnectionStringBuilder(connectionString1), connectionString2);
        }

        /// <summary>
        /// Like AreEqual, but only determines whether the server and database of the two connection strings are equal.
        /// </summary>
        /// <param name="connectionString1">The first parsed string to test equality.</param>
        /// <param name="connectionString2">The second string to test equality.</param>
        /// <returns>
        ///   <c>true</c> if the server and database are equal; otherwise, <c>false</c>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// Parameter value was a null reference.
        /// </exception>
        public static bool ServerAndDatabaseAreEqual(SqlConnectionStringBuilder connectionString1, string connectionString2)
        {
            return ConnectionStringHelper.ServerAndDatabaseAreEqual(connectionString1, new SqlConnectionStringBuilder(connectionString2));
        }

        /// <summary>
        /// Like AreEqual, but only determines whether the server and database of the two connection strings are equal.
        /// </summary>
        /// <param name="connectionString1">The first parsed string to test equality.</param>
        /// <param name="connectionString2">The second parsed string to test equality.</param>
        /// <returns>
        ///   <c>true</c> if the server and database are equal; otherwise, <c>false</c>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// Parameter value was a null reference.
        /// </exception>
        public static bool ServerAndDatabaseAreEqual(SqlConnectionStringBuilder connectionString1, SqlConnectionStringBuilder connectionString2)
        {
            if (connectionString1==null)
            {
                throw new ArgumentNullException("connectionString1");
            }

            if (connectionString2==null)
            {
                throw new ArgumentNullException("connectionString2");
            }

            // Only server and database count, so strings with different credentials still match.
            return (string.Equals(connectionString1.DataSource, connectionString2.DataSource, StringComparison.OrdinalIgnoreCase) &&
                string.Equals(connectionString1.InitialCatalog, connectionString2.InitialCatalog, StringComparison.OrdinalIgnoreCase));
        }
        
        /// <summary>
        /// Tries to convert the string into a database connection string, or returns <c>null</c>.
        /// </summary>
        /// <param name="candidate">The connection string candidate to inspect.</param>
        /// <param name="assumeIntegratedSecurityServerName">
        /// Determines whether to assume that the content of the string is a server name.
        /// </param>
        /// <returns>The connection string expression (from the connection string builder), or <c>null</c>.</returns>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Data.SqlClient.SqlConnectionStringBuilder", Justification = "Reviewed.")]
        public static string TryParseConnectionString(string candidate, bool assumeIntegratedSecurityServerName)
        {
            bool invalidCandidate = false;

            // Try connection manager
            try
            {
                // The builder is used purely as a validator. Its result is discarded and the
                // original candidate text is returned, not a normalized form.
                new SqlConnectionStringBuilder(candidate);
            }
            catch (ArgumentException)
            {
                invalidCandidate = true;
            }
            catch (System.Collections.Generic.KeyNotFoundException)
            {
                invalidCandidate = true;
            }
            catch (FormatException)
            {
                invalidCandidate = true;
            }

            if (invalidCandidate && assumeIntegratedSecurityServerName)
            {
                // Try Server
                if (candidate != null && candidate.IndexOfAny(new[] { '=', ';' }) < 0)
                {
                    invalidCandidate = false;
                    try
                    {
                        // A bare server name becomes a full integrated-security connection string,
                        // for example "Data Source=srv;Integrated Security=True".
                        candidate = new SqlConnectionStringBuilder { DataSource = candidate, IntegratedSecurity = true }.ToString();
                    }
                    catch (ArgumentException)
                    {
                        invalidCandidate = true;
                    }
                    catch (System.Collections.Generic.KeyNotFoundException)
                    {
                        invalidCandidate = true;
                    }
                    catch (FormatException)
                    {
                        invalidCandidate = true;
                    }
                }
            }

            return invalidCandidate ? null : candidate;
        }
    }
}
