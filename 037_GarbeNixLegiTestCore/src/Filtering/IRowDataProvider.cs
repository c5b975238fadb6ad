/*
 * A source of row values that can be looked up by column name.
 */
namespace GarbeNix.LegiTest.Core.Filtering
{
    public interface IRowDataProvider
    {
        object GetValue(string name);
    }
}
