/*
 * Column separators whose enum values are the separator character codes, with Tab as 9.
 */
namespace GarbeNix.TaskFactory.FileGateway
{
    public enum ColumnDelimiter
    {
        Comma = ',',
        VerticalBar = '|',
        SemiColon = ';',
        Colon = ':',
        Tab = 9
    }
}
