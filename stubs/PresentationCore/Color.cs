// Stand-in for WPF's System.Windows.Media.Color (PresentationCore) under Mono, which has no WPF: the struct and FromArgb,
// so that classes with Color fields (the grid's highlight colours) load and set their defaults; nothing is drawn.
namespace System.Windows.Media
{
    public struct Color
    {
        public byte A { get; set; }
        public byte R { get; set; }
        public byte G { get; set; }
        public byte B { get; set; }

        public static Color FromArgb(byte a, byte r, byte g, byte b)
        {
            return new Color { A = a, R = r, G = g, B = b };
        }
    }
}
