using System;

namespace GarbeNix.Common.Sql.Parsing
{
    /// <summary>
    /// Splits a T-SQL script into tokens, one at a time. Every character of the script belongs to
    /// exactly one token, so the token values put together give the script back. Words take their
    /// kind from <see cref="SqlWordIdentifier"/>.
    /// </summary>
    public class SqlStringTokenizer
    {
        private const string OperatorCharacters = "+-*/%=<>!&|^~";
        private const string PunctuationCharacters = ",.;:";

        private readonly string _sql;
        private int _position;

        public SqlStringTokenizer(string sql)
        {
            if (sql == null)
            {
                throw new ArgumentNullException("sql");
            }

            _sql = sql;
        }

        /// <summary>
        /// Returns the next token, or null at the end of the script.
        /// </summary>
        public SqlToken Next()
        {
            if (_position >= _sql.Length)
            {
                return null;
            }

            var start = _position;
            var c = _sql[start];
            SqlTokenId kind;

            if (c == '\r' || c == '\n')
            {
                _position += c == '\r' && Peek(1) == '\n' ? 2 : 1;
                kind = SqlTokenId.LineTerminator;
            }
            else if (char.IsWhiteSpace(c))
            {
                while (_position < _sql.Length && char.IsWhiteSpace(_sql[_position]) && _sql[_position] != '\r' && _sql[_position] != '\n')
                {
                    _position++;
                }

                kind = SqlTokenId.WhiteSpace;
            }
            else if (c == '-' && Peek(1) == '-')
            {
                while (_position < _sql.Length && _sql[_position] != '\r' && _sql[_position] != '\n')
                {
                    _position++;
                }

                kind = SqlTokenId.LineComment;
            }
            else if (c == '/' && Peek(1) == '*')
            {
                ReadBlockComment();
                kind = SqlTokenId.MultilineComment;
            }
            else if (c == '\'' || ((c == 'N' || c == 'n') && Peek(1) == '\''))
            {
                _position += c == '\'' ? 0 : 1;
                ReadDelimited('\'', '\'');
                kind = SqlTokenId.String;
            }
            else if (c == '[')
            {
                ReadDelimited('[', ']');
                kind = SqlTokenId.Identifier;
            }
            else if (c == '"')
            {
                ReadDelimited('"', '"');
                kind = SqlTokenId.Identifier;
            }
            else if (c == '@')
            {
                var system = Peek(1) == '@';
                _position += system ? 2 : 1;
                ReadWordCharacters();
                kind = system ? SqlTokenId.SystemVariable : SqlTokenId.Variable;
            }
            else if (char.IsDigit(c) || (c == '.' && char.IsDigit(Peek(1))))
            {
                ReadNumber();
                kind = SqlTokenId.Number;
            }
            else if (IsWordStart(c))
            {
                ReadWordCharacters();
                kind = SqlWordIdentifier.GetTokenId(_sql.Substring(start, _position - start));
            }
            else if (c == '(')
            {
                _position++;
                kind = SqlTokenId.OpenParenthesis;
            }
            else if (c == ')')
            {
                _position++;
                kind = SqlTokenId.CloseParenthesis;
            }
            else if (OperatorCharacters.IndexOf(c) >= 0)
            {
                while (_position < _sql.Length && OperatorCharacters.IndexOf(_sql[_position]) >= 0
                       && !(_sql[_position] == '-' && Peek(1) == '-') && !(_sql[_position] == '/' && Peek(1) == '*'))
                {
                    _position++;
                }

                kind = SqlTokenId.Operator;
            }
            else if (PunctuationCharacters.IndexOf(c) >= 0)
            {
                _position++;
                kind = SqlTokenId.Punctuation;
            }
            else
            {
                _position++;
                kind = SqlTokenId.Invalid;
            }

            return new SqlToken(kind, _sql.Substring(start, _position - start), start);
        }

        private static bool IsWordStart(char c)
        {
            return char.IsLetter(c) || c == '_' || c == '#';
        }

        private char Peek(int ahead)
        {
            var index = _position + ahead;
            return index < _sql.Length ? _sql[index] : '\0';
        }

        /// <summary>
        /// Block comments nest in T-SQL; an unclosed comment runs to the end of the script.
        /// </summary>
        private void ReadBlockComment()
        {
            var depth = 0;
            while (_position < _sql.Length)
            {
                if (_sql[_position] == '/' && Peek(1) == '*')
                {
                    depth++;
                    _position += 2;
                }
                else if (_sql[_position] == '*' && Peek(1) == '/')
                {
                    depth--;
                    _position += 2;
                    if (depth == 0)
                    {
                        return;
                    }
                }
                else
                {
                    _position++;
                }
            }
        }

        /// <summary>
        /// Reads from an opening delimiter to its closing one; a doubled closing delimiter stands
        /// for itself. An unclosed token runs to the end of the script.
        /// </summary>
        private void ReadDelimited(char open, char close)
        {
            _position++;
            while (_position < _sql.Length)
            {
                if (_sql[_position] == close)
                {
                    if (Peek(1) == close)
                    {
                        _position += 2;
                        continue;
                    }

                    _position++;
                    return;
                }

                _position++;
            }
        }

        private void ReadNumber()
        {
            if (_sql[_position] == '0' && (Peek(1) == 'x' || Peek(1) == 'X'))
            {
                _position += 2;
                while (_position < _sql.Length && Uri.IsHexDigit(_sql[_position]))
                {
                    _position++;
                }

                return;
            }

            while (_position < _sql.Length && (char.IsDigit(_sql[_position]) || _sql[_position] == '.'))
            {
                _position++;
            }

            if (_position < _sql.Length && (_sql[_position] == 'e' || _sql[_position] == 'E')
                && (char.IsDigit(Peek(1)) || ((Peek(1) == '+' || Peek(1) == '-') && char.IsDigit(Peek(2)))))
            {
                _position += 2;
                while (_position < _sql.Length && char.IsDigit(_sql[_position]))
                {
                    _position++;
                }
            }
        }

        private void ReadWordCharacters()
        {
            while (_position < _sql.Length && (char.IsLetterOrDigit(_sql[_position]) || _sql[_position] == '_' || _sql[_position] == '#' || _sql[_position] == '$' || _sql[_position] == '@'))
            {
                _position++;
            }
        }
    }
}
