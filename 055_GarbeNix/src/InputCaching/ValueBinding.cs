namespace InputCaching
{
    /// <summary>
    /// Plain holder for one column mapping; no validation, every string may be null.
    /// </summary>
    internal class ValueBinding
    {
        /// <summary>
        /// Literal means Mapping names an input column; Variable means it names a package variable.
        /// </summary>
        public enum MappingKind { Literal, Variable };

        public string Mapping { get; set; }
        public MappingKind MappingType { get; set; }
        public string DefaultValue { get; set; }

        public string UseValue { get; set; }

        public string FixedValue { get; set; }
    }
}
