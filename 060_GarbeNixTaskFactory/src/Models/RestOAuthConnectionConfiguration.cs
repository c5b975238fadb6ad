/*
 * Marks an OAuth REST connection configuration; it adds no members to its base.
 */
#region Using Directives


#endregion

namespace GarbeNix.TaskFactory.Models
{
    public class RestOAuthConnectionConfiguration : RestConnectionConfiguration
    {

    }
}
