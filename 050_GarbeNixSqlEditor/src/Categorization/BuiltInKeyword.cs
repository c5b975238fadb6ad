/*
 * Holds a built-in SQL keyword's name, word type, parameter list and plain description, and lazily
 * builds two markup strings for IntelliPrompt display: a title and a full description that adds a
 * parameters section. Both strings are cached on first read, so later changes to Parameters or
 * PlainDescription are not reflected once built.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml.Serialization;
using GarbeNix.Common.Helper;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.IntelliPrompt;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.Categorization
{
    public class BuiltInKeyword
    {
        private List<string> _parameters;
        private string _title;
        private string _fullDescription;

        /// <summary>
        /// Initializes a new instance of the BuiltInKeyword class.
        /// </summary>
        public BuiltInKeyword(string name, TokenWordType wordType)
        {
            // An empty name also throws ArgumentNullException, not only a null one.
            if (string.IsNullOrEmpty(name)) throw new ArgumentNullException("name");

            Name = name;
            WordType = wordType;
        }

        #region Properties

        public IList<string> Parameters
        {
            // The list is created on first access, so keywords without parameters allocate no
            // list; Description reads the field directly so it does not force that allocation.
            get { return _parameters ?? (_parameters = new List<string>(4)); }
        }

        public string Name { get; private set; }

        public TokenWordType WordType { get; private set; }

        /// <summary>
        /// Excluded from XML serialization because it is derived from WordType and Name.
        /// </summary>
        [XmlIgnore]
        public string Title
        {
            get
            {
                return _title ?? (_title =
                    IntelliPromptCache.Image(SqlImageHelper.GetImageIndex(WordType)) + " " +
                    IntelliPromptCache.Heading(WordType.GetNoun()) + "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" + Name);
            }
        }

        public string PlainDescription { get; set; }

        [XmlIgnore]
        public string Description
        {
            get
            {
                if (_fullDescription == null)
                {
                    var sb = new StringBuilder(256);
                    sb.Append(IntelliPromptCache.Image(SqlImageHelper.GetImageIndex(WordType)));
                    sb.Append(" ");
                    sb.Append(IntelliPromptCache.Heading(WordType.GetNoun()));
                    sb.Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;");
                    sb.Append(PlainDescription);

                    // The parameters section is added only when at least one parameter exists; for
                    // example, two parameters give a heading followed by two indented lines, each
                    // after its own break.
                    if (_parameters != null && _parameters.Count > 0)
                    {
                        sb.Append("<br/><br/>").Append(IntelliPromptCache.Heading("Parameters:", false));
                        foreach (var parm in _parameters)
                        {
                            sb.Append("<br/>").Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;").Append(parm);
                        }
                    }
                    _fullDescription = sb.ToString();
                }
                return _fullDescription;
            }
        }

        #endregion
    }
}
