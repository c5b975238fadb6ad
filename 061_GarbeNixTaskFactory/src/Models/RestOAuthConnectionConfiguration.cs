/*
 * Declares an OAuth REST connection configuration that adds no members to its base.
 */
namespace GarbeNix.TaskFactory.Models
{
    public class RestOAuthConnectionConfiguration : RestConnectionConfiguration
    {
    }
}
