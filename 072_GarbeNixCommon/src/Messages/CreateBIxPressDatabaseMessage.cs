/*
 * Message bundling the values needed to address a database: server instance, database name, an
 * authentication flag, user name and password. All five are stored as given. Nothing here links
 * UserName and Password to the value of IsWindowsAuthentication, so each receiver decides which of
 * these values it uses.
 */
namespace GarbeNix.Common.Messages
{
    /// <summary>
    /// CreateBIxPressDatabaseMessage
    /// </summary>
    public class CreateBIxPressDatabaseMessage
    {
        public CreateBIxPressDatabaseMessage(
            string serverInstance,
            string databaseName,
            bool isWindowsAuthentication,
            string userName,
            string password)
        {
            this.ServerInstance = serverInstance;
            this.DatabaseName = databaseName;
            this.IsWindowsAuthentication = isWindowsAuthentication;
            this.UserName = userName;
            this.Password = password;
        }

        public string DatabaseName { get; private set; }

        public bool IsWindowsAuthentication { get; private set; }

        public string Password { get; private set; }

        public string ServerInstance { get; private set; }

        public string UserName { get; private set; }
    }
}
