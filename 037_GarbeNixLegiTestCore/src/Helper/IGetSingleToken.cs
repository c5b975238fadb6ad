/*
 * Pulls a single value for a named token out of a data string.
 */
namespace GarbeNix.LegiTest.Core.Helper
{
    public interface IGetSingleToken
    {
        object GetSingleToken(string data, string token);
    }
}
