// Stand-in for Microsoft.SqlServer.Management.SqlParser.Parser.Scanner and ParseOptions (SQL Server SQL parser):
// splits T-SQL text into tokens. GetNext returns the token's id: a single-character token returns its character
// code; the other ids are the ones the callers (057 SqlToTelerikCompositeFilter) compare against.
using System;
using System.Collections.Generic;

namespace Microsoft.SqlServer.Management.SqlParser.Parser
{
    public class ParseOptions
    {
    }

    public class Scanner
    {
        private const int TokenEof = 128;
        private const int TokenIdentifier = 171;
        private const int TokenString = 173;
        private const int TokenNationalString = 174;
        private const int TokenInteger = 180;
        private const int TokenReal = 229;

        private static readonly Dictionary<string, int> Keywords = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase)
        {
            { "OR", 135 },
            { "AND", 136 },
            { "NOT", 137 },
            { "BETWEEN", 205 },
            { "LIKE", 258 },
            { "IN", 265 },
            { "WHERE", 306 },
        };

        private readonly ParseOptions _options;
        private string _source = string.Empty;
        private int _position;

        public Scanner(ParseOptions options)
        {
            _options = options;
        }

        public void SetSource(string source, int offset)
        {
            _source = source ?? string.Empty;
            _position = offset;
        }

        /// <summary>
        /// Reads the next token: start and end are the offsets of its first and last character.
        /// </summary>
        public int GetNext(ref int state, out int start, out int end, out bool isPossibleKeyword, out bool isMatch)
        {
            isPossibleKeyword = false;
            isMatch = false;

            while (_position < _source.Length && char.IsWhiteSpace(_source[_position]))
            {
                _position++;
            }

            start = _position;
            if (_position >= _source.Length)
            {
                end = _position - 1;
                return TokenEof;
            }

            char c = _source[_position];
            int token;

            if ((c == 'N' || c == 'n') && _position + 1 < _source.Length && _source[_position + 1] == '\'')
            {
                _position++;
                ReadQuoted('\'');
                token = TokenNationalString;
            }
            else if (c == '\'')
            {
                ReadQuoted('\'');
                token = TokenString;
            }
            else if (c == '[')
            {
                ReadQuoted(']');
                token = TokenIdentifier;
            }
            else if (c == '"')
            {
                ReadQuoted('"');
                token = TokenIdentifier;
            }
            else if (char.IsDigit(c) || (c == '.' && _position + 1 < _source.Length && char.IsDigit(_source[_position + 1])))
            {
                bool real = false;
                while (_position < _source.Length && (char.IsDigit(_source[_position]) || _source[_position] == '.'))
                {
                    real |= _source[_position] == '.';
                    _position++;
                }

                token = real ? TokenReal : TokenInteger;
            }
            else if (char.IsLetter(c) || c == '_' || c == '@' || c == '#')
            {
                while (_position < _source.Length && (char.IsLetterOrDigit(_source[_position]) || _source[_position] == '_' || _source[_position] == '@' || _source[_position] == '#' || _source[_position] == '$'))
                {
                    _position++;
                }

                string word = _source.Substring(start, _position - start);
                int keyword;
                if (Keywords.TryGetValue(word, out keyword))
                {
                    isPossibleKeyword = true;
                    token = keyword;
                }
                else
                {
                    token = TokenIdentifier;
                }
            }
            else
            {
                _position++;
                token = c;
            }

            end = _position - 1;
            state = token;
            return token;
        }

        // Moves past a quoted run; a doubled closing character stands for itself.
        private void ReadQuoted(char close)
        {
            _position++;
            while (_position < _source.Length)
            {
                if (_source[_position] == close)
                {
                    if (_position + 1 < _source.Length && _source[_position + 1] == close)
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
    }
}
