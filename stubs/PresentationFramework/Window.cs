// Stand-in for WPF's System.Windows.Window (PresentationFramework) under Mono, which has no WPF: only the type, so
// that classes implementing GarbeNix.UI's IDialogProvider (whose ApplyOwner<T> is constrained to Window) load, e.g.
// the licence manager's dialog provider in its view model tests; it opens and owns no window.
namespace System.Windows
{
    public class Window
    {
    }
}
