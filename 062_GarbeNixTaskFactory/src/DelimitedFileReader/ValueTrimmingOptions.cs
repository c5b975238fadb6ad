/*
 * Trimming scopes; All's value 3 equals UnquotedOnly and QuotedOnly combined bitwise.
 */
namespace GarbeNix.TaskFactory.DelimitedFileReader
{
    public enum ValueTrimmingOptions
    {
        None = 0,
        UnquotedOnly = 1,
        QuotedOnly = 2,
        All = 3,
    }
}
