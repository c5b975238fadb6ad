/*
 * Holds the connection type name and the assembly-qualified type name of the user interface class
 * for this connection.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth
{
    public class Constants
    {
        public const string ConnectionType = "SocialOAuthConnectionTF";
	    public const string PropertyFileUiDescription = "GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.SocialOAuthConnectionUI, GarbeNix.TaskFactory.ConnectionManagers100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
