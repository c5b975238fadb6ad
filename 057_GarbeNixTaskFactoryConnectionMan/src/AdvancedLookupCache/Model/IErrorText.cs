/*
 * Gives model items an error text that callers can set and read.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Model
{
    public interface IErrorText
    {
        string ErrorText { get; set; }
    }
}
