/*
 * Formatter that turns an input string into its formatted string form.
 */
namespace GarbeNix.TaskFactory.PrettyFormatting
{
    public interface IPrettyFormat
    {
        string Format(string dataToFormat);
    }
}
