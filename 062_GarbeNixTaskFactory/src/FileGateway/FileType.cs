/*
 * Supported file formats; Csv is the only member.
 */
namespace GarbeNix.TaskFactory.FileGateway
{
    public enum FileType
    {
        Csv
    }
}
