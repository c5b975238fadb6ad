// Stand-in for Actipro's WinForms MarkupLabel (ActiproSoftware.MarkupLabel): a label that renders
// a small markup language. This version understands <b>, <i>, <u>, <br/> and the XML character
// entities, wraps words at MaxWidth and ignores other tags.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace ActiproSoftware.MarkupLabel
{
    public class MarkupLabel : Control
    {
        private static readonly Regex TagPattern = new Regex(@"<\s*(/?)\s*([a-zA-Z]+)[^>]*?(/?)\s*>", RegexOptions.Compiled);
        private const TextFormatFlags MeasureFlags = TextFormatFlags.NoPadding | TextFormatFlags.NoPrefix | TextFormatFlags.SingleLine;
        private readonly List<Placed> _placed = new List<Placed>();
        private int _maxWidth;

        public MarkupLabel()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
        }

        /// <summary>
        /// The width at which lines wrap; 0 means no wrapping.
        /// </summary>
        public int MaxWidth
        {
            get { return _maxWidth; }
            set
            {
                _maxWidth = Math.Max(0, value);
                UpdateLayout();
            }
        }

        /// <summary>
        /// Places the label at the given bounds.
        /// </summary>
        public void Arrange(Rectangle bounds)
        {
            Bounds = bounds;
        }

        /// <summary>
        /// The size the markup needs when wrapped at MaxWidth.
        /// </summary>
        public Size GetPreferredSize()
        {
            return Layout(_maxWidth, null);
        }

        /// <summary>
        /// Lays the markup out again for the current width.
        /// </summary>
        public void UpdateLayout()
        {
            _placed.Clear();
            Layout(_maxWidth > 0 ? _maxWidth : Width, _placed);
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            foreach (Placed run in _placed)
            {
                using (Font font = new Font(Font, run.Style))
                {
                    TextRenderer.DrawText(e.Graphics, run.Text, font, run.Location, ForeColor, MeasureFlags);
                }
            }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            UpdateLayout();
        }

        private static IEnumerable<Token> Tokenize(string markup)
        {
            var style = FontStyle.Regular;
            int position = 0;
            foreach (Match tag in TagPattern.Matches(markup ?? string.Empty))
            {
                foreach (Token word in Words(markup.Substring(position, tag.Index - position), style))
                {
                    yield return word;
                }

                position = tag.Index + tag.Length;
                bool closing = tag.Groups[1].Value == "/";
                FontStyle flag;
                switch (tag.Groups[2].Value.ToLowerInvariant())
                {
                    case "br":
                        yield return Token.LineBreak;
                        continue;
                    case "b":
                        flag = FontStyle.Bold;
                        break;
                    case "i":
                        flag = FontStyle.Italic;
                        break;
                    case "u":
                        flag = FontStyle.Underline;
                        break;
                    default:
                        continue;
                }

                style = closing ? style & ~flag : style | flag;
            }

            foreach (Token word in Words(markup == null ? string.Empty : markup.Substring(position), style))
            {
                yield return word;
            }
        }

        private static IEnumerable<Token> Words(string text, FontStyle style)
        {
            string decoded = WebUtility.HtmlDecode(Regex.Replace(text, @"\s+", " "));
            var word = new StringBuilder();
            foreach (char c in decoded)
            {
                word.Append(c);
                if (c == ' ')
                {
                    yield return new Token(word.ToString(), style);
                    word.Length = 0;
                }
            }

            if (word.Length > 0)
            {
                yield return new Token(word.ToString(), style);
            }
        }

        private Size Layout(int wrapWidth, List<Placed> placed)
        {
            int x = 0, y = 0, lineHeight = Font.Height, widest = 0;
            foreach (Token token in Tokenize(Text))
            {
                if (token.IsLineBreak)
                {
                    widest = Math.Max(widest, x);
                    x = 0;
                    y += lineHeight;
                    lineHeight = Font.Height;
                    continue;
                }

                Size size;
                using (Font font = new Font(Font, token.Style))
                {
                    size = TextRenderer.MeasureText(token.Text, font, new Size(int.MaxValue, int.MaxValue), MeasureFlags);
                }

                int visibleWidth = size.Width;
                if (wrapWidth > 0 && x > 0 && x + visibleWidth > wrapWidth && token.Text.Trim().Length > 0)
                {
                    widest = Math.Max(widest, x);
                    x = 0;
                    y += lineHeight;
                    lineHeight = Font.Height;
                }

                if (placed != null)
                {
                    placed.Add(new Placed(token.Text, token.Style, new Point(x, y)));
                }

                x += visibleWidth;
                lineHeight = Math.Max(lineHeight, size.Height);
            }

            widest = Math.Max(widest, x);
            return new Size(widest, y + lineHeight);
        }

        private sealed class Placed
        {
            public Placed(string text, FontStyle style, Point location)
            {
                Text = text;
                Style = style;
                Location = location;
            }

            public Point Location { get; private set; }
            public FontStyle Style { get; private set; }
            public string Text { get; private set; }
        }

        private sealed class Token
        {
            public static readonly Token LineBreak = new Token(null, FontStyle.Regular);

            public Token(string text, FontStyle style)
            {
                Text = text;
                Style = style;
            }

            public bool IsLineBreak
            {
                get { return Text == null; }
            }

            public FontStyle Style { get; private set; }
            public string Text { get; private set; }
        }
    }
}
