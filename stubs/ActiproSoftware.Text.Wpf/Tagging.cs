// Stand-in for Actipro's tagging API (ActiproSoftware.Text.Tagging.Implementation: TokenTagger, ParseErrorTagger,
// TokenTaggerProvider, CodeDocumentTaggerProvider): taggers classify a document's tokens; providers make a
// tagger for a document.
using System;
using ActiproSoftware.Text.Lexing;

namespace ActiproSoftware.Text.Tagging
{
    public interface ITagger
    {
    }

    public interface ITag
    {
    }

    public interface IClassificationTag : ITag
    {
        IClassificationType ClassificationType { get; }
    }

    public interface ITokenTag : IClassificationTag
    {
        Lexing.IToken Token { get; }
    }

    /// <summary>A tagger that gives tags of type T.</summary>
    public interface ITagger<T> : ITagger where T : ITag
    {
    }

    public interface ICodeDocumentTaggerProvider
    {
        ITagger GetTagger(ICodeDocument document);
    }
}

namespace ActiproSoftware.Text.Tagging.Implementation
{
    using ActiproSoftware.Text.Tagging;

    public abstract class TaggerBase : ITagger
    {
        protected TaggerBase(ICodeDocument document)
        {
            Document = document;
        }

        public ICodeDocument Document { get; private set; }
    }

    /// <summary>Gives each token of the document a classification type.</summary>
    public class TokenTagger : TaggerBase, ITagger<ITokenTag>
    {
        public TokenTagger(ICodeDocument document)
            : base(document)
        {
        }

        public virtual IClassificationType ClassifyToken(IToken token)
        {
            return null;
        }
    }

    /// <summary>Tags the parse errors of the document's last parse data.</summary>
    public class ParseErrorTagger : TaggerBase
    {
        public ParseErrorTagger(ICodeDocument document)
            : base(document)
        {
        }
    }

    /// <summary>Makes a tagger of type T for a document (through its ICodeDocument constructor).</summary>
    public class CodeDocumentTaggerProvider<T> : ICodeDocumentTaggerProvider where T : ITagger
    {
        private readonly Type _taggerType;

        public CodeDocumentTaggerProvider()
            : this(typeof(T))
        {
        }

        public CodeDocumentTaggerProvider(Type taggerType)
        {
            if (taggerType == null) throw new ArgumentNullException("taggerType");
            _taggerType = taggerType;
        }

        public ITagger GetTagger(ICodeDocument document)
        {
            return (ITagger)Activator.CreateInstance(_taggerType, document);
        }

        /// <summary>The document's tagger of the provider's type, made once and kept in the document's properties.</summary>
        public ITagger<TTag> GetTagger<TTag>(ICodeDocument document) where TTag : ITag
        {
            if (document == null) throw new ArgumentNullException("document");
            object tagger;
            if (!document.Properties.TryGetValue(_taggerType, out tagger))
            {
                tagger = GetTagger(document);
                document.Properties[_taggerType] = tagger;
            }
            return tagger as ITagger<TTag>;
        }
    }

    public class TokenTaggerProvider<T> : CodeDocumentTaggerProvider<T> where T : class, ITagger<ITokenTag>
    {
        public TokenTaggerProvider()
            : base(typeof(T))
        {
        }
    }
}
