// Stand-in for WPF's System.Windows.Visibility (PresentationCore) under Mono, which has no WPF: only the enum, so that
// classes with Visibility fields (the comparison view model's page visibilities) load; nothing is shown or hidden.
namespace System.Windows
{
    public enum Visibility
    {
        Visible = 0,
        Hidden = 1,
        Collapsed = 2
    }
}
