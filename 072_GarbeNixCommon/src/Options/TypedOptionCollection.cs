/*
 * Typed collection of IOption<T> entries, keyed by each option's ElementName, through which
 * callers read and write option values, or the separate DirtyValue, by name. Add registers each
 * name once. The indexer and GetDirtyValue require that the name exists, while the two Try methods
 * report absence by returning false with default(T).
 */
namespace GarbeNix.Common.Options
{
    using System;
    using System.Collections.Generic;

    public class TypedOptionCollection<T> : ITypedOptionCollection<T>
    {
        private readonly Dictionary<string, IOption<T>> _options = new Dictionary<string, IOption<T>>();

        public TypedOptionCollection()
        {
        }

        public void Add(IOption<T> option)
        {
            if (option == null)
            {
                throw new ArgumentNullException("option");
            }

            // Dictionary.Add throws ArgumentException for a second option with the same
            // ElementName and ArgumentNullException for a null ElementName.
            _options.Add(option.ElementName, option);
        }

        public T this[string elementName]
        {
            // An unknown name throws KeyNotFoundException. The setter writes through to the stored
            // option's Value instead of replacing the entry.
            get { return _options[elementName].Value; }

            set { _options[elementName].Value = value; }
        }

        public bool ContainsOption(string elementName)
        {
            return _options.ContainsKey(elementName);
        }

        public bool TryGetOption(string elementName, out T value)
        {
            IOption<T> option;
            if (_options.TryGetValue(elementName, out option))
            {
                value = option.Value;
                return true;
            }

            // On a miss the value is default(T), such as 0 for int or null for a reference type,
            // so only the returned flag signals absence.
            value = default(T);
            return false;
        }

        public bool TryGetOptionDirtyValue(string elementName, out T value)
        {
            IOption<T> option;
            if (_options.TryGetValue(elementName, out option))
            {
                value = option.DirtyValue;
                return true;
            }

            value = default(T);
            return false;
        }

        public T GetDirtyValue(string elementName)
        {
            // Like the indexer, this throws KeyNotFoundException for an unknown name, and it
            // returns DirtyValue instead of Value.
            return this._options[elementName].DirtyValue;
        }

        /// <summary>
        /// Reports T, the value type of the options held.
        /// </summary>
        public Type ChildType
        {
            get { return typeof(T); }
        }
    }
}
