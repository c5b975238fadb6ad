namespace GarbeNix.Common.Sql.Parsing
{
    /// <summary>
    /// One token of a SQL script: its kind, its text and the offset of its first character.
    /// </summary>
    public class SqlToken
    {
        public SqlToken(SqlTokenId kind, string value, int offset)
        {
            Kind = kind;
            Value = value;
            Offset = offset;
        }

        public SqlTokenId Kind { get; private set; }

        public int Offset { get; private set; }

        public string Value { get; private set; }

        /// <summary>
        /// Adds text to the end of the token's value.
        /// </summary>
        public void Append(string text)
        {
            Value += text;
        }

        public override string ToString()
        {
            return Kind + ": " + Value;
        }
    }
}
