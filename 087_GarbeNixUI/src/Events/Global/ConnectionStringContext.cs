/*
 * StringContext subtype adding nothing but its distinct type.
 */
namespace GarbeNix.UI.Events.Global
{
    public class ConnectionStringContext : StringContext
    {
        public ConnectionStringContext(string value) : base(value)
		{
		}
    }
}
