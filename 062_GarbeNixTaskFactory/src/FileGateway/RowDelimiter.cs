/*
 * Line-ending choices that separate rows: LF, CR, or CR followed by LF.
 */
namespace GarbeNix.TaskFactory.FileGateway
{
    public enum RowDelimiter
    {
        LineFeed,
        CarriageReturn,
        CrLf
    }
}
