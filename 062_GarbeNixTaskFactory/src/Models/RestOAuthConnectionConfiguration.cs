/*
 * Marks an OAuth1 REST connection configuration; it adds no members to its base.
 */
namespace GarbeNix.TaskFactory.Models
{
    public class RestOAuthConnectionConfiguration : RestConnectionConfiguration
    {
    }
}
