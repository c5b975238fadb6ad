// Stand-in for Actipro's lexing API (ActiproSoftware.Text.Lexing: ILexer, ILexerTarget, ILexerContext, IToken,
// ITokenIdProvider, lexical states and scopes; ActiproSoftware.Text.Lexing.Implementation: TokenBase).
using System.Collections.Generic;

namespace ActiproSoftware.Text.Lexing
{
    public interface ILexer
    {
        string Key { get; }
        TextRange Parse(TextSnapshotRange snapshotRange, ILexerTarget parseTarget);
    }

    /// <summary>Receives the tokens a lexer reads.</summary>
    public interface ILexerTarget
    {
        ILexerContext OnPreParse(ref int offset);
        bool OnTokenParsed(IToken token, ILexicalScopeStateNode scopeState);
        void OnPostParse(int endOffset);
    }

    public interface ILexerContext
    {
        ILexicalScopeStateNode ScopeState { get; }
    }

    public interface IToken
    {
        int Id { get; }
        string Key { get; }
        int StartOffset { get; }
        int EndOffset { get; }
        int Length { get; }
        TextPosition StartPosition { get; }
        TextPosition EndPosition { get; }
        TextRange TextRange { get; }
        TextPositionRange PositionRange { get; }
    }

    public interface ITokenIdProvider
    {
        int MinId { get; }
        int MaxId { get; }
        bool ContainsId(int id);
        string GetDescription(int id);
        string GetKey(int id);
    }

    public interface ILexicalScopeStateNode
    {
        ILexicalScope LexicalScope { get; }
        ILexicalState LexicalState { get; }
        ILexicalScopeStateNode Parent { get; }
    }

    public interface ILexicalState
    {
        int Id { get; }
        string Key { get; }
        int DefaultTokenId { get; set; }
        ILexer Lexer { get; }
        ILexicalStateCollection ChildLexicalStates { get; }
        ILexicalScopeCollection LexicalScopes { get; }
        ILexicalStateTransition Transition { get; set; }
    }

    public interface ILexicalScope
    {
        ILexicalState LexicalState { get; }
    }

    public interface ILexicalStateTransition
    {
        ILexicalState LexicalState { get; }
    }

    public interface ILexicalStateCollection : IList<ILexicalState>
    {
    }

    public interface ILexicalScopeCollection : IList<ILexicalScope>
    {
    }
}

namespace ActiproSoftware.Text.Lexing.Implementation
{
    /// <summary>A token with its offsets and positions; subclasses give its id and key.</summary>
    public abstract class TokenBase : IToken
    {
        protected TokenBase(int startOffset, int length, TextPosition startPosition, TextPosition endPosition)
        {
            StartOffset = startOffset;
            Length = length;
            StartPosition = startPosition;
            EndPosition = endPosition;
        }

        public abstract int Id { get; }
        /// <summary>The token's key; by default its id as text.</summary>
        public virtual string Key { get { return Id.ToString(System.Globalization.CultureInfo.InvariantCulture); } }
        public int StartOffset { get; private set; }
        public int Length { get; private set; }
        public int EndOffset { get { return StartOffset + Length; } }
        public TextPosition StartPosition { get; private set; }
        public TextPosition EndPosition { get; private set; }
        public TextRange TextRange { get { return new TextRange(StartOffset, EndOffset); } }
        public TextPositionRange PositionRange { get { return new TextPositionRange(StartPosition, EndPosition); } }

        public override string ToString()
        {
            return Key + " " + TextRange;
        }
    }
}
