// Stand-in for WPF's System.Windows.Controls.UserControl (PresentationFramework) under Mono, which has no WPF:
// only the type, so that classes whose signatures name it (the data generation editors' GeneratorEditor base)
// load; nothing here draws or hosts a control.
namespace System.Windows.Controls
{
    public class UserControl
    {
    }
}
