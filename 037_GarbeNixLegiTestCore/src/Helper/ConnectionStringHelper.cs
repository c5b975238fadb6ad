// ReSharper disable once CheckNamespace
namespace GarbeNix.LegiTest.Core.Helper
{
    using System;
    using System.Collections.Generic;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Linq;

    /// <summary>
    /// Used to handle a connection string.
    /// </summary>
    public class ConnectionStringHelper
    {
        /// <summary>
        /// Used to hold possible keys for data source.
        /// </summary>
        private static readonly string[] DataSourceKeys =
            new[]
            {
                "data source",
                "addr",
                "address",
                "network address",
                "server",
            };

        /// <summary>
        /// Used to hold possible keys for initial catalog.
        /// </summary>
        private static readonly string[] InitialCatalogKeys =
            new[]
            {
                "initial catalog",
                "database",
            };

        /// <summary>
        /// Used to hold possible keys for integrated security.
        /// </summary>
        private static readonly string[] IntegratedSecurityKeys =
            new[]
            {
                "integrated security",
            };

        /// <summary>
        /// Used to hold possible keys for user id.
        /// </summary>
        private static readonly string[] UserIdKeys =
            new[]
            {
                "user id",
            };

        /// <summary>
        /// Used to hold possible keys for password.
        /// </summary>
        private static readonly string[] PasswordKeys =
            new[]
            {
                "password",
            };

        /// <summary>
        /// The connection string supplied at construction time.
        /// </summary>
        private readonly string connectionStringInput;

        /// <summary>
        /// The server, if found during parsing.
        /// </summary>
        private string serverValue;

        /// <summary>
        /// The initial catalog, if found during parsing.
        /// </summary>
        private string initialCatalogValue;

        /// <summary>
        /// The user name/id, if found during parsing.
        /// </summary>
        private string userNameValue;

        /// <summary>
        /// The password if found during parsing.
        /// </summary>
        private string passwordValue;

        /// <summary>
        /// Initializes a new <see cref="ConnectionStringHelper"/> instance.
        /// </summary>
        /// <param name="connectionString">The raw connection string to handle.</param>
        public ConnectionStringHelper(string connectionString)
        {
            if (string.IsNullOrWhiteSpace(connectionString))
            {
                // Whitespace is rejected as well as null, and both raise ArgumentNullException.
                throw new ArgumentNullException("connectionString");
            }

            this.connectionStringInput = connectionString;
            // Every property starts as empty or false, so callers never see null even when parsing
            // fails or a key is absent.
            this.Server = string.Empty;
            this.InitialCatalog = string.Empty;
            this.IntegratedSecurity = false;
            this.UserName = string.Empty;
            this.Password = string.Empty;
            // Parsing comes last so that a parse failure leaves the defaults set above in place.
            this.ExtractParts();
        }

        /// <summary>
        /// Gets the server for this connection string.
        /// </summary>
        public string Server
        {
            get
            {
                return this.serverValue;
            }

            private set
            {
                this.serverValue = value;
            }
        }       

        /// <summary>
        /// Gets the database catalog for this connection string.
        /// </summary>
        public string InitialCatalog
        {
            get
            {
                return this.initialCatalogValue;
            }

            private set
            {
                this.initialCatalogValue = value;
            }
        }

        /// <summary>
        /// Gets a value indicating whether to use integrated security on this connection string.
        /// </summary>
        public bool IntegratedSecurity { get; private set; }

        /// <summary>
        /// Gets the name of the user for this connection string.
        /// </summary>
        public string UserName
        {
            get
            {
                return this.userNameValue;
            }

            private set
            {
                this.userNameValue = value;
            }
        }

        /// <summary>
        /// Gets the password to use for this connection string.
        /// </summary>
        public string Password
        {
            get
            {
                return this.passwordValue;
            }

            private set
            {
                this.passwordValue = value;
            }
        }

        /// <summary>
        /// Extracts the parts from the connection string supplied at construction time.
        /// </summary>
        private void ExtractParts()
        {
            DbConnectionStringBuilder builder;

            try
            {
                // A generic DbConnectionStringBuilder is used, so keys are kept as written, in
                // lower case, without SQL Server synonym mapping. The alias lists above take the
                // place of that mapping.
                builder = new DbConnectionStringBuilder
                              {
                                  ConnectionString = this.connectionStringInput,
                              };
            }
            catch (FormatException)
            {
                // A malformed string is swallowed, and the helper keeps its empty defaults instead
                // of throwing.
                return;
            }
            catch (ArgumentException)
            {
                return;
            }

            // If several aliases of one setting appear, for example both "server" and "data
            // source", the one read last wins.
            foreach (KeyValuePair<string, object> pair in builder.OfType<KeyValuePair<string, object>>().Where(x => x.Value != null))
            {
                if (DataSourceKeys.Any(x => x.Equals(pair.Key, StringComparison.OrdinalIgnoreCase)))
                {
                    this.Server = pair.Value.ToString();
                }
                else if (InitialCatalogKeys.Any(x => x.Equals(pair.Key, StringComparison.OrdinalIgnoreCase)))
                {
                    this.InitialCatalog = pair.Value.ToString();
                }
                else if (IntegratedSecurityKeys.Any(x => x.Equals(pair.Key, StringComparison.OrdinalIgnoreCase)))
                {
                    bool value;
                    // Only "true", "false" or "SSPI" in any case is accepted here. Values such as
                    // "yes" fail to parse and leave IntegratedSecurity false.
                    if (bool.TryParse(pair.Value.ToString(), out value))
                    {
                        this.IntegratedSecurity = value;
                    }
                    else if (pair.Value.ToString().Trim().Equals("sspi", StringComparison.OrdinalIgnoreCase))
                    {
                        this.IntegratedSecurity = true;
                    }
                }
                else if (UserIdKeys.Any(x => x.Equals(pair.Key, StringComparison.OrdinalIgnoreCase)))
                {
                    this.UserName = pair.Value.ToString();
                }
                else if (PasswordKeys.Any(x => x.Equals(pair.Key, StringComparison.OrdinalIgnoreCase)))
                {
                    this.Password = pair.Value.ToString();
                }
            }
        }

        /// <summary>
        /// Creates a connection string from a data source and initial catalog.
        /// </summary>
        /// <param name="dataSource">The server to use for this connection string.</param>
        /// <param name="initialCatalog">The database catalog to use for this connection string.</param>
        /// <returns>A newly created connection string, an empty string if the supplied arguments was null, 
        /// empty or whitespace, or an exception was thrown on constructing the connection string.</returns>
        public static string Create(string dataSource, string initialCatalog)
        {
            // Null, empty or whitespace input gives an empty string, not an exception.
            if (string.IsNullOrWhiteSpace(dataSource) ||
                string.IsNullOrWhiteSpace(initialCatalog))
            {
                return string.Empty;
            }

            try
            {
                // This overload always uses Windows authentication, and SqlConnectionStringBuilder
                // produces the key names in its own standard form.
                var builder = new SqlConnectionStringBuilder
                                  {
                                      DataSource = dataSource,
                                      InitialCatalog = initialCatalog,
                                      IntegratedSecurity = true,
                                  };
                return builder.ConnectionString;
            }            
            catch (KeyNotFoundException)
            {
            }
            catch (FormatException)
            {
            }
            catch (ArgumentException)
            {
            }

            return string.Empty;
        }

        /// <summary>
        /// Creates a connection string from a data source and initial catalog.
        /// </summary>
        /// <param name="dataSource">The server to use for this connection string.</param>
        /// <param name="initialCatalog">The database catalog to use for this connection string.</param>
        /// <param name="userId">The user name to use for this connection string.</param>
        /// <param name="password">The password to use for this connection string.</param>
        /// <returns>A newly created connection string, an empty string if the supplied arguments was null, 
        /// empty or whitespace, or an exception was thrown on constructing the connection string.</returns>
        public static string Create(string dataSource, string initialCatalog, string userId, string password)
        {
            // The password is not checked here, so an empty password is allowed. A null password
            // becomes empty below.
            if (string.IsNullOrWhiteSpace(dataSource) ||
                string.IsNullOrWhiteSpace(initialCatalog) ||
                string.IsNullOrWhiteSpace(userId))
            {
                return string.Empty;
            }

            try
            {
                // IntegratedSecurity is set to false explicitly so that the user id and password
                // are the ones used.
                var builder = new SqlConnectionStringBuilder
                                  {
                                      DataSource = dataSource,
                                      InitialCatalog = initialCatalog,
                                      IntegratedSecurity = false,
                                      UserID = userId,
                                      Password = password ?? string.Empty,
                                  };
                return builder.ConnectionString;
            }
            catch (KeyNotFoundException)
            {
            }
            catch (FormatException)
            {
            }
            catch (ArgumentException)
            {
            }

            return string.Empty;
        }
    }
}
