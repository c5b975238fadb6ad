/*
 * Two modes: only validate a file, or clean it.
 */
namespace GarbeNix.TaskFactory.FileGateway
{
    public enum ValidationMode
    {
        ValidateOnly,
        CleanFile
    }
}
