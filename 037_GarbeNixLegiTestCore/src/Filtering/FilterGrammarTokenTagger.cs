namespace GarbeNix.LegiTest.Core.Filtering
{
    using System.Collections.Generic;
    using ActiproSoftware.Text;
    using ActiproSoftware.Text.Implementation;
    using ActiproSoftware.Text.Lexing;
    using ActiproSoftware.Text.Tagging;
    using ActiproSoftware.Text.Tagging.Implementation;

    /// <summary>
    /// Class for tagging tokens of the filter grammar.
    /// </summary>
    public class FilterGrammarTokenTagger : TokenTagger
    {
        /// <summary>
        /// Backing field for classification types
        /// </summary>
        private readonly Dictionary<string, IClassificationType> _classificationTypes =
            new Dictionary<string, IClassificationType>();

        /// <summary>
        /// Ensure we are registering our token names
        /// </summary>
        /// <param name="document">The <see cref="ActiproSoftware.Text.ICodeDocument"/> being tagged.</param>
        public FilterGrammarTokenTagger(ICodeDocument document) : base(document)
        {
            // Classification Types
            _classificationTypes.Add("string", StringType);
            // Keys must match the terminal names in FilterGrammar, such as
            // FilterGrammar.NumberLiteral, or those tokens get no colour.
            _classificationTypes.Add("number", NumberType);
            _classificationTypes.Add("comment", CommentType);
            // Block and line comments map to the same classification so both show in the comment
            // colour.
            _classificationTypes.Add("line_comment", CommentType);

            // Mappings between tokens the lexer emits and the token types we have defined
            _classificationTypes.Add("(", PunctuationType);
            _classificationTypes.Add(")", PunctuationType);
            _classificationTypes.Add(",", PunctuationType);
            // Keyword keys are upper case as the grammar defines them; lookups compare token keys
            // exactly.
            _classificationTypes.Add("AND", KeywordType);
            _classificationTypes.Add("OR", KeywordType);
            _classificationTypes.Add("NOT", KeywordType);
            _classificationTypes.Add("BETWEEN", KeywordType);
            _classificationTypes.Add("IN", KeywordType);
            _classificationTypes.Add("LIKE", KeywordType);
            _classificationTypes.Add("=", OperatorType);
            _classificationTypes.Add(">", OperatorType);
            _classificationTypes.Add("<", OperatorType);
            _classificationTypes.Add(">=", OperatorType);
            _classificationTypes.Add("<=", OperatorType);
            _classificationTypes.Add("<>", OperatorType);
            _classificationTypes.Add("!=", OperatorType);
            _classificationTypes.Add("!<", OperatorType);
            _classificationTypes.Add("!>", OperatorType);
            // Matches FilterGrammar.FieldReference, the key given to the field identifier
            // terminal.
            _classificationTypes.Add("id_simple", IdentifierType);
            // End-of-input and error tokens are mapped to the string type so they still receive a
            // style.
            _classificationTypes.Add("EOF", StringType);
            _classificationTypes.Add("SYNTAX_ERROR", StringType);
        }

        /// <summary>
        /// Backing field for CommentType
        /// </summary>
        private static readonly ClassificationType _commentType =
            new ClassificationType("comment");

        /// <summary>
        /// Backing field for StringType
        /// </summary>
        private static readonly ClassificationType _stringType =
            new ClassificationType("string");

        /// <summary>
        /// Backing field for NumberType
        /// </summary>
        private static readonly ClassificationType _numberType =
            new ClassificationType("number");

        /// <summary>
        /// Backing field for PunctuationType
        /// </summary>
        private static readonly ClassificationType _punctuationType =
            new ClassificationType("punctuation");

        /// <summary>
        /// Backing field for OperatorType
        /// </summary>
        private static readonly ClassificationType _operatorType =
            new ClassificationType("operator");

        /// <summary>
        /// Backing field for KeywordType
        /// </summary>
        private static readonly ClassificationType _keywordType =
            new ClassificationType("keyword");

        /// <summary>
        /// Backing field for IdentifierType
        /// </summary>
        private static readonly ClassificationType _identifierType =
            new ClassificationType("identifier");

        /// <summary>
        /// Gets the comment classification type.
        /// </summary>
        public static ClassificationType CommentType
        {
            get { return _commentType; }
        }

        /// <summary>
        /// Gets the string classification type.
        /// </summary>
        public static ClassificationType StringType
        {
            get { return _stringType; }
        }

        /// <summary>
        /// Gets the number classification type.
        /// </summary>
        public static ClassificationType NumberType
        {
            get { return _numberType; }
        }

        /// <summary>
        /// Gets the punctuation classification type.
        /// </summary>
        public static ClassificationType PunctuationType
        {
            get { return _punctuationType; }
        }

        /// <summary>
        /// Gets the operator classification type.
        /// </summary>
        public static ClassificationType OperatorType
        {
            get { return _operatorType; }
        }

        /// <summary>
        /// Gets the keyword classification type.
        /// </summary>
        public static ClassificationType KeywordType
        {
            get { return _keywordType; }
        }

        /// <summary>
        /// Gets the identifier classification type.
        /// </summary>
        public static ClassificationType IdentifierType
        {
            get { return _identifierType; }
        }

        /// <summary>
        /// Returns the classification type to apply to a given token.
        /// </summary>
        /// <param name="token">The token whose classification type is requested.</param> 
        /// <returns>
        /// The classification type to apply to the <paramref name="token"/>.
        /// </returns> 
        public override IClassificationType ClassifyToken(IToken token)
        {
            if (token == null)
            {
                // A null token, like an unknown key, yields null, which leaves the token without a
                // classification.
                return null;
            }

            IClassificationType result;
            // Any token whose key was not registered in the constructor falls through to null
            // here.
            if (!_classificationTypes.TryGetValue(token.Key, out result))
            {
                return null;
            }

            return result;
        }
    }
}
