/*
 * Generic base for a single named setting, holding its current value, a dirty copy, a fixed
 * default and at most one load warning. Values move to and from XML as a value attribute on an
 * element named ElementName, converted by the Serialize and Deserialize delegates. These default
 * to invariant-culture Convert.ChangeType, and subclasses may replace them. FromXElement does not
 * throw on a bad value: it falls back to DefaultValue and records a warning, which LoadWarnings
 * then exposes.
 */
namespace GarbeNix.Common.Options
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;
    using System.Linq;
    using System.Xml.Linq;

    using GarbeNix.Common.Serialization;
    using GarbeNix.Common.Helper;

    public abstract class Option<T> : IOption<T>
    {
        private readonly string _elementName;
        private readonly string _title;
        private readonly string _description;
        private readonly T _defaultValue;
        /// <summary>
        /// Holds only the latest warning; SetLoadWarning and FromXElement overwrite it, and nothing
        /// here clears it.
        /// </summary>
        private LoadWarning _loadWarning;

        protected Func<T, string> Serialize { get; set; }

        protected Func<string, T> Deserialize { get; set; }

        public abstract void Accept(IOptionVisitor visitor);

        public abstract void AddToGroup(IOptionGroup group);

        protected Option([Localizable(false)] string elementName, string title, string description, T defaultValue)
        {
            _elementName = elementName;
            _title = title;
            _description = description;
            // DirtyValue is not set here, so it keeps default(T) until FromXElement runs or a
            // caller assigns it.
            _defaultValue = Value = defaultValue;

            // Invariant culture makes text such as 1.5 parse the same under any user locale. Text
            // that cannot convert, such as abc for int, throws FormatException, which FromXElement
            // catches.
            Deserialize = s => (T)Convert.ChangeType(s, typeof(T), CultureInfo.InvariantCulture);
            Serialize = v => (string)Convert.ChangeType(v, typeof(string), CultureInfo.InvariantCulture);
        }

        protected void SetLoadWarning(LoadWarning warning)
        {
            _loadWarning = warning;
        }

        public IEnumerable<LoadWarning> LoadWarnings
        {
            get
            {
                if (_loadWarning == null)
                {
                    return Enumerable.Empty<LoadWarning>();
                }

                // Yields a one-element sequence at most, because only one warning is stored.
                return new[] { _loadWarning };
            }
        }

        [Localizable(false)]
        public string ElementName
        {
            get { return _elementName; }
        }

        public string Title
        {
            get { return _title; }
        }

        public string Description
        {
            get { return _description; }
        }

        public virtual XElement ToXElement()
        {
            return new XElement(ElementName, Serialize(Value).ToXAttribute("value"));
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Default value to be applied on any error condition.")]
        public virtual void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            var valueElement = element.Attributes("value").FirstOrDefault();

            if (valueElement != null)
            {
                try
                {
                    // Value and DirtyValue are set together, so both start from the loaded value.
                    Value = DirtyValue = Deserialize(valueElement.Value);
                }
                catch
                {
                    Value = DirtyValue = DefaultValue;
                    // Records the raw attribute text and the default's string form. By contrast, a
                    // missing attribute below sets the default without any warning.
                    _loadWarning = new LoadWarning(ElementName, typeof(T), valueElement.Value, DefaultValue.ToString());
                }

                return;
            }

            Value = DirtyValue = DefaultValue;
        }

        public T Value { get; set; }

        public T DirtyValue { get; set; }

        public T DefaultValue
        {
            get { return _defaultValue; }
        }
    }
}
