using System.Collections.Generic;
using System.Linq;
using ColorCode;
using ColorCode.Common;
using ColorCode.Parsing;
using GarbeNix.DocumentGen.Enumerations;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Base of the highlighters that use a ColorCode language definition: the code is parsed into
    /// ColorCode scopes, and each scope becomes a span in the matching style.
    /// </summary>
    public abstract class ColorCodeHighlighter : ICodeHighlighter
    {
        private static readonly Dictionary<string, HighlightingStyle> ScopeStyles = new Dictionary<string, HighlightingStyle>
            {
                { ScopeName.Keyword, HighlightingStyle.Keyword },
                { ScopeName.ControlKeyword, HighlightingStyle.Keyword },
                { ScopeName.PreprocessorKeyword, HighlightingStyle.Keyword },
                { ScopeName.PseudoKeyword, HighlightingStyle.Keyword },
                { ScopeName.Comment, HighlightingStyle.Comment },
                { ScopeName.XmlComment, HighlightingStyle.Comment },
                { ScopeName.HtmlComment, HighlightingStyle.Comment },
                { ScopeName.XmlDocComment, HighlightingStyle.Comment },
                { ScopeName.XmlDocTag, HighlightingStyle.Comment },
                { ScopeName.String, HighlightingStyle.String },
                { ScopeName.StringCSharpVerbatim, HighlightingStyle.String },
                { ScopeName.XmlAttributeValue, HighlightingStyle.String },
                { ScopeName.XmlCDataSection, HighlightingStyle.String },
                { ScopeName.Number, HighlightingStyle.Number },
                { ScopeName.Operator, HighlightingStyle.Operator },
                { ScopeName.XmlDelimiter, HighlightingStyle.Operator },
                { ScopeName.XmlAttributeQuotes, HighlightingStyle.Operator },
                { ScopeName.ClassName, HighlightingStyle.Identifier },
                { ScopeName.Type, HighlightingStyle.Identifier },
                { ScopeName.XmlName, HighlightingStyle.Identifier },
                { ScopeName.XmlAttribute, HighlightingStyle.Identifier },
                { ScopeName.BuiltinFunction, HighlightingStyle.Function },
                { ScopeName.SqlSystemFunction, HighlightingStyle.Function }
            };

        public abstract string TypeIdentifier { get; }

        /// <summary>
        /// Gets the ColorCode language definition.
        /// </summary>
        protected abstract ILanguage Language { get; }

        public IEnumerable<TextSpan> GetFormattedTextSpans(string input)
        {
            var spans = new List<TextSpan>();
            new ScopeCollector(spans).Parse(input ?? string.Empty, this.Language);
            return spans;
        }

        /// <summary>
        /// Cuts the parsed code into spans: text outside any scope is unstyled, nested scopes
        /// override the style of the scope they sit in.
        /// </summary>
        private sealed class ScopeCollector : CodeColorizerBase
        {
            private readonly List<TextSpan> _spans;

            public ScopeCollector(List<TextSpan> spans)
                : base(null, null)
            {
                _spans = spans;
            }

            public void Parse(string code, ILanguage language)
            {
                languageParser.Parse(code, language, this.Write);
            }

            protected override void Write(string parsedSourceCode, IList<Scope> scopes)
            {
                var end = this.AddSpans(parsedSourceCode, scopes, 0, HighlightingStyle.Unknown);
                this.AddSpan(parsedSourceCode, end, parsedSourceCode.Length, HighlightingStyle.Unknown);
            }

            private int AddSpans(string code, IEnumerable<Scope> scopes, int position, HighlightingStyle outerStyle)
            {
                foreach (var scope in scopes.OrderBy(x => x.Index))
                {
                    HighlightingStyle style;
                    if (!ScopeStyles.TryGetValue(scope.Name, out style))
                        style = outerStyle;

                    this.AddSpan(code, position, scope.Index, outerStyle);
                    position = this.AddSpans(code, scope.Children, System.Math.Max(position, scope.Index), style);
                    this.AddSpan(code, position, scope.Index + scope.Length, style);
                    position = System.Math.Max(position, scope.Index + scope.Length);
                }

                return position;
            }

            private void AddSpan(string code, int start, int end, HighlightingStyle style)
            {
                if (end > start)
                    _spans.Add(new TextSpan(style, code.Substring(start, end - start)));
            }
        }
    }
}
