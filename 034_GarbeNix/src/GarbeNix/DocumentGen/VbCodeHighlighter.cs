using System;
using System.Diagnostics.CodeAnalysis;
using ColorCode;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Provides VisualBasic Highlighter.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Vb", Justification = "Is correct.")]
    [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "Vb", Justification = "Is correct.")]
    public class VbCodeHighlighter : ColorCodeHighlighter
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="VbCodeHighlighter"/> class.
        /// </summary>
		public VbCodeHighlighter() 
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
				return "VB";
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
                // The colouring rules come from ColorCode's built-in Visual Basic definition.
                return Languages.VbDotNet;
			}
		}
    }
}
