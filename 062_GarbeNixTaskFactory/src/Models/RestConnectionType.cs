/*
 * Authentication schemes for a REST connection: Basic, OAuth1 or OAuth2.
 */
namespace GarbeNix.TaskFactory.Models
{
    public enum RestConnectionType
    {
        Basic,
        OAuth1,
        OAuth2
    }
}
