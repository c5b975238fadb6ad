/*
 * StringContext subtype whose value comes out through Context.
 */
namespace GarbeNix.UI.Events.Global
{
    public class FileContext : StringContext
    {
        public FileContext(string value) : base(value)
        {
        }
    }
}
