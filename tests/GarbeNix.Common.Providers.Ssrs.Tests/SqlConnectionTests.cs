using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Providers.Ssrs.Models;
using System.Data.SqlClient;
using Xunit;

namespace GarbeNix.Common.Providers.Ssrs.Tests
{
    public class SqlConnectionTests
    {
        // SQL Server authentication chosen before a password was typed: the connection string is still built.
        [Fact]
        public void SqlLoginWithoutAPasswordGivesAConnectionString()
        {
            var message = new ConnectToServerMessage { Server = "127.0.0.1", Database = "ReportServer", UserName = "reports" };

            var builder = new SqlConnectionStringBuilder(message.FormulateConnectionString());

            Assert.Equal("reports", builder.UserID);
            Assert.Equal(string.Empty, builder.Password);
        }

        // A server that can't be reached is reported to the caller, not shown as a server without databases.
        [Fact]
        public void DatabaseListOfAnUnreachableServerFails()
        {
            var server = new DatabaseServer { ServerName = "127.0.0.1,1", UserName = "reports", Password = "secret", ConnectTimeoutInSeconds = 2 };

            Assert.Throws<SqlException>(() => SqlDatabaseEnumerator.LoadDatabases(server, null));
        }
    }
}
