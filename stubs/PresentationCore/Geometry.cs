// Stand-in for WPF's System.Windows.Media.Geometry (PresentationCore) under Mono, which has no WPF: only the type,
// so that classes with a Geometry field (the LegiTest wizard factories' IconGeometry) load, e.g. while MEF scans an
// assembly for parts. It parses and draws nothing; code that makes a geometry still needs WPF.
using System.Reflection;

[assembly: AssemblyVersion("4.0.0.0")]

namespace System.Windows.Media
{
    public abstract class Geometry
    {
    }
}
