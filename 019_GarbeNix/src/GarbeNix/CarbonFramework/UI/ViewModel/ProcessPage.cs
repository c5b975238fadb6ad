/*
 * Declares three pages: loading containers, comparing containers and showing results.
 */
namespace GarbeNix.CarbonFramework.UI.ViewModel
{
    public enum ProcessPage
    {
        LoadingContainers,
        ComparingContainers,
        ShowingResults
    }
}
