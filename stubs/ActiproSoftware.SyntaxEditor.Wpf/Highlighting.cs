// Stand-in for Actipro's highlighting styles (ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting and
// .Highlighting.Implementation): a registry maps classification types to foreground/background brushes.
using System;
using System.Collections.Generic;
using System.Windows.Media;
using ActiproSoftware.Text;

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting
{
    public interface IHighlightingStyle
    {
        Brush Foreground { get; set; }
        Brush Background { get; set; }
        bool? Bold { get; set; }
        bool? Italic { get; set; }
    }

    public interface IHighlightingStyleRegistry
    {
        IHighlightingStyle this[IClassificationType classificationType] { get; }
        IEnumerable<IClassificationType> ClassificationTypes { get; }
        bool Register(IClassificationType classificationType, IHighlightingStyle style);
        bool Register(IClassificationType classificationType, IHighlightingStyle style, bool overwriteExisting);
        bool Unregister(IClassificationType classificationType);
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation
{
    public class HighlightingStyle : IHighlightingStyle
    {
        public HighlightingStyle() { }

        public HighlightingStyle(Brush foreground)
            : this(foreground, null)
        {
        }

        public HighlightingStyle(Brush foreground, Brush background)
        {
            Foreground = foreground;
            Background = background;
        }

        public Brush Foreground { get; set; }
        public Brush Background { get; set; }
        public bool? Bold { get; set; }
        public bool? Italic { get; set; }
    }

    public class HighlightingStyleRegistry : IHighlightingStyleRegistry
    {
        private readonly Dictionary<string, KeyValuePair<IClassificationType, IHighlightingStyle>> _styles =
            new Dictionary<string, KeyValuePair<IClassificationType, IHighlightingStyle>>();

        public IHighlightingStyle this[IClassificationType classificationType]
        {
            get
            {
                KeyValuePair<IClassificationType, IHighlightingStyle> entry;
                return classificationType != null && _styles.TryGetValue(classificationType.Key, out entry) ? entry.Value : null;
            }
        }

        public IEnumerable<IClassificationType> ClassificationTypes
        {
            get { foreach (var entry in _styles.Values) yield return entry.Key; }
        }

        public bool Register(IClassificationType classificationType, IHighlightingStyle style)
        {
            return Register(classificationType, style, false);
        }

        /// <summary>Adds the style; an existing style of the type stays unless overwriteExisting. True where the style was set.</summary>
        public bool Register(IClassificationType classificationType, IHighlightingStyle style, bool overwriteExisting)
        {
            if (classificationType == null) throw new ArgumentNullException("classificationType");
            if (style == null) throw new ArgumentNullException("style");
            if (_styles.ContainsKey(classificationType.Key) && !overwriteExisting) return false;
            _styles[classificationType.Key] = new KeyValuePair<IClassificationType, IHighlightingStyle>(classificationType, style);
            return true;
        }

        public bool Unregister(IClassificationType classificationType)
        {
            return classificationType != null && _styles.Remove(classificationType.Key);
        }
    }

    /// <summary>The registry every editor uses unless it is given another.</summary>
    public class AmbientHighlightingStyleRegistry : HighlightingStyleRegistry
    {
        private static readonly AmbientHighlightingStyleRegistry _instance = new AmbientHighlightingStyleRegistry();

        public static AmbientHighlightingStyleRegistry Instance { get { return _instance; } }
    }
}
