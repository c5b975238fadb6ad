/*
 * Builds tooltip HTML as one string through chained calls. Each call appends a fragment and
 * returns the same builder. Headings are bold, in green or dark red, with an optional trailing br.
 * Plain text is escaped with HtmlContentProvider.Escape. Images are img tags whose src is a
 * SqlImageHelper index. The chain starts from a static StartWith factory and ends with ToString or
 * ToContentProvider.
 */
using System.Text;

using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;

using Garvibex.SchemaEngine.Enumerations;

using GarbeNix.SqlEditor.Refactoring;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.Helper
{
    public class TipBuilder
    {
        /// <summary>
        /// The constructor is private, so a builder only comes from the StartWith factories. The
        /// buffer starts with the first fragment and a capacity of 256 characters.
        /// </summary>
        private TipBuilder(string start)
        {
            _builder = new StringBuilder(start, 256);
        }

        public static TipBuilder StartWithFailureHeading(string description)
        {
            return StartWithFailureHeading(description, true);
        }

        /// <summary>
        /// The dark red variant of the heading. With lineBreak false, the next fragment continues
        /// on the same line.
        /// </summary>
        public static TipBuilder StartWithFailureHeading(string description, bool lineBreak)
        {
            return new TipBuilder("<b style=\"color:#800000;\">" + HtmlContentProvider.Escape(description) + (lineBreak ? "</b><br/>" : "</b>"));
        }

        public static TipBuilder StartWithHeading(string description)
        {
            return StartWithHeading(description, true);
        }

        public static TipBuilder StartWithHeading(string description, bool lineBreak)
        {
            return new TipBuilder("<b style=\"color:#006600;\">" + HtmlContentProvider.Escape(description) + (lineBreak ? "</b><br/>" : "</b>"));
        }

        /// <summary>
        /// The src is the bare index number. For example, StartWithImage(TokenWordType.Variable)
        /// produces the tag with src 3.
        /// </summary>
        public static TipBuilder StartWithImage(RefactoringType type)
        {
            return new TipBuilder("<img src=\"" + SqlImageHelper.GetImageIndex(type) + "\"/>");
        }
        public static TipBuilder StartWithImage(DatabaseObjectSubClass subclass)
        {
            return new TipBuilder("<img src=\"" + SqlImageHelper.GetImageIndex(subclass) + "\"/>");
        }

        public static TipBuilder StartWithImage(TokenWordType wordType)
        {
            return new TipBuilder("<img src=\"" + SqlImageHelper.GetImageIndex(wordType) + "\"/>");
        }

        public TipBuilder Heading(string description)
        {
            return Heading(description, true);
        }

        public TipBuilder Heading(string description, bool lineBreak)
        {
            _builder.Append("<b style=\"color:#006600;\">" + HtmlContentProvider.Escape(description) + (lineBreak ? "</b><br/>" : "</b>"));
            return this;
        }

        public TipBuilder FailureHeading(string description)
        {
            return FailureHeading(description, true);
        }

        public TipBuilder FailureHeading(string description, bool lineBreak)
        {
            _builder.Append("<b style=\"color:#800000;\">" + HtmlContentProvider.Escape(description) + (lineBreak ? "</b><br/>" : "</b>"));
            return this;
        }

        public TipBuilder Image(RefactoringType type)
        {
            _builder.Append("<img src=\"" + SqlImageHelper.GetImageIndex(type) + "\"/>");
            return this;
        }
        public TipBuilder Image(DatabaseObjectSubClass subclass)
        {
            _builder.Append("<img src=\"" + SqlImageHelper.GetImageIndex(subclass) + "\"/>");
            return this;
        }
        public TipBuilder Image(TokenWordType wordType)
        {
            _builder.Append("<img src=\"" + SqlImageHelper.GetImageIndex(wordType) + "\"/>"); 
            return this;
        }

        /// <summary>
        /// Reading this property appends a space. It is a side effect of the getter, so every
        /// evaluation, even one made only to inspect the value, changes the output.
        /// </summary>
        public TipBuilder Space
        {
            get
            {
                _builder.Append(" ");
                return this;
            }
        }

        public TipBuilder Indent
        {
            get
            {
                // Seven non-breaking spaces. Unlike ordinary spaces, HTML does not collapse them.
                _builder.Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                return this;
            }
        }

        public TipBuilder InvalidTypeDescription(string description)
        {
            _builder.Append("<span style=\"color:#800000;\">" + HtmlContentProvider.Escape(description) + "</span>");
            return this;
        }

        public TipBuilder TypeDescription(string description)
        {
            _builder.Append("<span style=\"color:#0000AA;\">" + HtmlContentProvider.Escape(description) + "</span>");
            return this;
        }

        public TipBuilder LineBreak
        {
            get
            {
                _builder.Append("<br/>");
                return this;
            }
        }

        public TipBuilder DoubleLineBreak
        {
            get
            {
                _builder.Append("<br/><br/>");
                return this;
            }
        }

        /// <summary>
        /// Text is escaped, so characters such as angle brackets show as text and are not read as
        /// markup.
        /// </summary>
        public TipBuilder Add(string text)
        {
            _builder.Append(HtmlContentProvider.Escape(text));
            return this;
        }

        /// <summary>
        /// Appends the text unescaped, so the caller must pass well-formed HTML.
        /// </summary>
        public TipBuilder AddHtml(string text)
        {
            _builder.Append(text);
            return this;
        }

        /// <summary>
        /// Passes the accumulated HTML to ContentProviderFactory, and the builder's content stays
        /// unchanged.
        /// </summary>
        public IContentProvider ToContentProvider()
        {
            return ContentProviderFactory.CreateContentProvider(_builder.ToString());
        }

        public override string ToString()
        {
            return _builder.ToString();
        }

        private readonly StringBuilder _builder;
    }
}
