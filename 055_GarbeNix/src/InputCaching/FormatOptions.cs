/*
 * Holds a mutable set of formatting settings: a key, value, prefix, suffix, format string, value
 * type and an enabled flag. Each public property simply reads and writes a private auto-property
 * that acts as its backing field, with no validation and no shared state.
 */
using System;

namespace InputCaching
{
    internal class FormatOptions
    {
        #region Class variables
        private string _Key { get; set; } = string.Empty;
        private string _Value { get; set; } = string.Empty;
        private string _Prefix { get; set; } = string.Empty;
        private string _Suffix { get; set; } = string.Empty;
        private string _Format { get; set; } = string.Empty;
        /// <summary>
        /// Defaults to string; nothing here checks that Value matches this type.
        /// </summary>
        private Type _ValueType { get; set; } = typeof(string);
        /// <summary>
        /// New instances start enabled.
        /// </summary>
        private bool _IsEnabled { get; set; } = true;
        #endregion

        #region Get/set
        /// <summary>
        /// Setters store whatever they are given, so assigning null replaces the empty-string
        /// defaults.
        /// </summary>
        public bool IsEnabled
        {
            get { return _IsEnabled; }
            set { _IsEnabled = value; }
        }
        public string Key
        {
            get { return _Key; }
            set { _Key = value; }
        }
        public Type ValueType
        {
            get { return _ValueType; }
            set { _ValueType = value; }
        }
        public string Value
        {
            get { return _Value; }
            set { _Value = value; }
        }
        public string Prefix
        {
            get { return this._Prefix; }
            set { this._Prefix = value; }
        }
        public string Suffix
        {
            get { return _Suffix; }
            set { _Suffix = value; }
        }
        /// <summary>
        /// Stored exactly as given; nothing here parses or applies it.
        /// </summary>
        public string Format
        {
            get { return _Format; }
            set { _Format = value; }
        }
        #endregion
}
}
