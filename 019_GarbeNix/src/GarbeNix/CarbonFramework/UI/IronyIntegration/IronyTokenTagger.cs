/*
 * Colours tokens by looking up each token's Key, the Irony terminal name, in a per-instance map
 * from names to classification types. The seven classification types are static and are created
 * once by the static constructor before any instance builds its map. Null tokens and keys absent
 * from the map get no classification and therefore no highlight style.
 */
namespace GarbeNix.CarbonFramework.UI.IronyIntegration
{
    using ActiproSoftware.Text;
    using ActiproSoftware.Text.Implementation;
    using ActiproSoftware.Text.Lexing;
    using ActiproSoftware.Text.Tagging;
    using ActiproSoftware.Text.Tagging.Implementation;
    using System;
    using System.Collections.Generic;

    public class IronyTokenTagger : TokenTagger
    {
        #region Classification Types

        public static ClassificationType StringType { get; private set; }
        /// <summary>
        /// The names passed here are the classification keys, and IronySyntaxLanguage registers a
        /// highlighting style against each of these objects.
        /// </summary>
        static IronyTokenTagger()
        {
            StringType = new ClassificationType("string");
            PunctuationType = new ClassificationType("punctuation");
            OperatorType = new ClassificationType("operator");

            ObjectType = new ClassificationType("object");
            PropertyType = new ClassificationType("property");

            ObjectFunctionType = new ClassificationType("objectFunction");
            PropertyFunctionType = new ClassificationType("propertyFunction");
        }

        public static ClassificationType PunctuationType { get; private set; }
        public static ClassificationType OperatorType { get; private set; }

        public static ClassificationType ObjectType { get; private set; }

        public static ClassificationType PropertyType { get; private set; }
        public static ClassificationType ObjectFunctionType { get; private set; }
        /// <summary>
        /// Unlike the others, this setter is public, and a new value reaches only taggers
        /// constructed afterwards, because each tagger copies the current value into its map.
        /// </summary>
        public static ClassificationType PropertyFunctionType { get; set; }
        /// <summary>
        /// Keys compare with the default case-sensitive string comparer, and Add throws on a
        /// duplicate key, so each token name may appear only once.
        /// </summary>
        private readonly Dictionary<string, IClassificationType> _classificationTypes = new Dictionary<string, IClassificationType>();

        #endregion ## Classification Types ##

        public IronyTokenTagger(ICodeDocument document)
            : base(document)
        {
            // Build our map from token names to classification types

            this._classificationTypes.Add("String", StringType);

            this._classificationTypes.Add("PathElement", ObjectType);
            this._classificationTypes.Add("PropertyElement", PropertyType);

            // Several names can share a type; here both name() and type() are coloured as object
            // functions.
            this._classificationTypes.Add("name()", ObjectFunctionType);
            this._classificationTypes.Add("type()", ObjectFunctionType);

            this._classificationTypes.Add(".name()", PropertyFunctionType);
            this._classificationTypes.Add(".value()", PropertyFunctionType);
            this._classificationTypes.Add(".type()", PropertyFunctionType);

            this._classificationTypes.Add("(", PunctuationType);
            this._classificationTypes.Add(")", PunctuationType);
            this._classificationTypes.Add("[", PunctuationType);
            this._classificationTypes.Add("]", PunctuationType);
            this._classificationTypes.Add(".", PunctuationType);
            this._classificationTypes.Add("..", PunctuationType);
            this._classificationTypes.Add("*", PunctuationType);
            this._classificationTypes.Add("/", PunctuationType);
            this._classificationTypes.Add("//", PunctuationType);
            this._classificationTypes.Add("^", PunctuationType);
            this._classificationTypes.Add("\"", PunctuationType);

            this._classificationTypes.Add("==", OperatorType);
            this._classificationTypes.Add("!=", OperatorType);
            this._classificationTypes.Add("!", OperatorType);

            this._classificationTypes.Add("&&", OperatorType);
            this._classificationTypes.Add("||", OperatorType);

            this._classificationTypes.Add("->", OperatorType);
            this._classificationTypes.Add(".contains(", OperatorType);

            // The end-of-document token from IronyToken.DocumentEnd carries the key "EOF" and,
            // like SYNTAX_ERROR, is styled as a string.
            this._classificationTypes.Add("EOF", StringType);
            this._classificationTypes.Add("SYNTAX_ERROR", StringType);
        }

        public override IClassificationType ClassifyToken(IToken token)
        {
            if (token == null) return null;
            // For a token with key "==" this returns OperatorType, and for a key not added in the
            // constructor it returns null.
            return this._classificationTypes.TryGetValue(token.Key, out IClassificationType ctype) ? ctype : null;
        }
    }
}
