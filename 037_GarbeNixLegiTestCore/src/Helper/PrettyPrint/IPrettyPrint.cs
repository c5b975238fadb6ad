/*
 * Turns a data string into a formatted string.
 */
namespace GarbeNix.LegiTest.Core.Helper.PrettyPrint
{
    public interface IPrettyPrint
    {
        string Format(string dataToFormat);
    }
}
