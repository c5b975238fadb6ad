/*
 * Internal check over a file's properties object that returns a bool.
 */
namespace GarbeNix.TaskFactory.FileGateway.Validation
{
    internal interface IFileValidator
    {
        bool ValidateFile(GarbeNix.TaskFactory.FileGateway.FileProperties.FilePropertiesBase properties);
    }
}
