/*
 * Quote characters for enclosing text; enum values are the character codes.
 */
namespace GarbeNix.TaskFactory.FileGateway
{
    public enum TextQualifier
    {
        Quote = '"', 
        SingleQuote = '\''
    }
}
