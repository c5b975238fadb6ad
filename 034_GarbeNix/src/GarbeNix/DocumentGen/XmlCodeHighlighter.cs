using System;
using ColorCode;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Provides XML Highlighter.
    /// </summary>
    public class XmlCodeHighlighter : ColorCodeHighlighter
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="XmlCodeHighlighter"/> class.
        /// </summary>
		public XmlCodeHighlighter() 
			: base() { }

        /// <summary>
		/// Gets a type identifier.
		/// </summary>
		/// <value>
		/// The type identifier.
		/// </value>
		public override String TypeIdentifier
		{
			get
			{
				// This identifier is how a code block asks for this highlighter; it must stay
				// unique among highlighters.
				return "XML";
			}
		}

		/// <summary>
		/// Gets the language.
		/// </summary>
		/// <value>
		/// The language.
		/// </value>
        protected override ILanguage Language
		{
			get
			{
                // The colouring rules come from ColorCode's built-in XML definition.
                return Languages.Xml;
			}
		}
    }
}
