// Stand-in for WPF's System.Windows.Media.Geometry (PresentationCore) under Mono, which has no WPF: the type, so that
// classes with a Geometry field (the LegiTest wizard factories' IconGeometry) load, e.g. while MEF scans an assembly
// for parts, and Parse/Empty, which those factories call when they are made. A parsed geometry keeps its path markup
// as its text and draws nothing.
using System.Reflection;

[assembly: AssemblyVersion("4.0.0.0")]

namespace System.Windows.Media
{
    public abstract class Geometry
    {
        private static readonly Geometry EmptyGeometry = new StreamGeometry(string.Empty);

        public static Geometry Empty
        {
            get { return EmptyGeometry; }
        }

        public static Geometry Parse(string source)
        {
            return new StreamGeometry(source);
        }
    }

    public sealed class StreamGeometry : Geometry
    {
        private readonly string _markup;

        internal StreamGeometry(string markup)
        {
            _markup = markup;
        }

        public override string ToString()
        {
            return _markup;
        }
    }
}
