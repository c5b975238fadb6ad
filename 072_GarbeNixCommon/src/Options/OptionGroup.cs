/*
 * Groups options and sorts each one into a typed sub-collection by its value kind. When an option
 * is added through the inherited Add, ItemAdded calls the option's AddToGroup with this group, and
 * the option itself picks the sub-collection. The string options, for example, add themselves to
 * StringOptions. Built-in value types have fixed collections created in the constructor. Enum,
 * drop-down, dynamic-list, list and composed options get a collection created on the first request
 * for each value type and then cached, so repeated calls with the same type argument return the
 * same instance.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Security;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Options
{
   
   

    public class OptionGroup : OptionContainer<IOption>, IOptionGroup
    {
        /// <summary>
        /// Each of the five lazily filled families has its own Type-keyed map, so
        /// EnumOptions&lt;int&gt;() and DropDownListOptions&lt;int&gt;(), for example, return
        /// distinct collections.
        /// </summary>
        private readonly Dictionary<Type, ITypedOptionCollection>
            _boxedDropDownListOptions = new Dictionary<Type, ITypedOptionCollection>();

        private readonly Dictionary<Type, ITypedOptionCollection>
            _boxedComposedObjectOptions = new Dictionary<Type, ITypedOptionCollection>();

        private readonly Dictionary<Type, ITypedOptionCollection>
            _boxedDynamicListOptions = new Dictionary<Type, ITypedOptionCollection>();

        private readonly Dictionary<Type, ITypedOptionCollection>
            _boxedEnumOptions = new Dictionary<Type, ITypedOptionCollection>();

        private readonly Dictionary<Type, ITypedOptionCollection>
            _boxedListOptions = new Dictionary<Type, ITypedOptionCollection>();

        public OptionGroup(string elementName, string title, string description)
            : base (elementName, title, description)
        {
            ColorOptions = new TypedOptionCollection<Color>();
            StringOptions = new TypedOptionCollection<string>();
            DecimalOptions = new TypedOptionCollection<decimal>();
            DoubleOptions = new TypedOptionCollection<double>();
            FloatOptions = new TypedOptionCollection<float>();            
            Int64Options = new TypedOptionCollection<long>();            
            Int32Options = new TypedOptionCollection<int>();
            Int16Options = new TypedOptionCollection<short>();
            BoolOptions = new TypedOptionCollection<bool>();
            FontOptions = new TypedOptionCollection<Font>();
            SecureStringOptions = new TypedOptionCollection<SecureString>();
        }

        /// <summary>
        /// Runs after the base has stored the option by name. The option then registers itself in
        /// the typed collection of its choice, so it can be reached both by name and by type.
        /// </summary>
        protected override void ItemAdded(IOption item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }
            item.AddToGroup(this);
        }

        #region IOptionGroup Members

        public ITypedOptionCollection<bool> BoolOptions { get; private set; }

        // short == Int16
        public ITypedOptionCollection<short> Int16Options { get; private set; }

        // int == Int32
        public ITypedOptionCollection<int> Int32Options { get; private set; }

        // long == Int64
        public ITypedOptionCollection<long> Int64Options { get; private set; }

        public ITypedOptionCollection<float> FloatOptions { get; private set; }

        public ITypedOptionCollection<double> DoubleOptions { get; private set; }

        public ITypedOptionCollection<decimal> DecimalOptions { get; private set; }

        public ITypedOptionCollection<string> StringOptions { get; private set; }

        public ITypedOptionCollection<SecureString> SecureStringOptions { get; private set; }

        public ITypedOptionCollection<Color> ColorOptions { get; private set; }

        public ITypedOptionCollection<Font> FontOptions { get; private set; }

        public ITypedOptionCollection<T> EnumOptions<T>()
        {
            return GetCollection<T>(_boxedEnumOptions);
        }

        public ITypedOptionCollection<T> DropDownListOptions<T>()
        {
            return GetCollection<T>(_boxedDropDownListOptions);
        }

        public ITypedOptionCollection<T> DynamicListOptions<T>()
        {
            return GetCollection<T>(_boxedDynamicListOptions);
        }

        /// <summary>
        /// The cache key is the closed List&lt;T&gt; type, so ListOptions&lt;string&gt;() is stored
        /// under typeof(List&lt;string&gt;) and yields a collection whose values are whole lists.
        /// </summary>
        public ITypedOptionCollection<List<T>> ListOptions<T>()
        {
            return GetCollection<List<T>>(_boxedListOptions);
        }

        public ITypedOptionCollection<T> ComposedOptions<T>()
        {        
            return GetCollection<T>(_boxedComposedObjectOptions);
        }

        private static ITypedOptionCollection<T> GetCollection<T>(Dictionary<Type, ITypedOptionCollection> options)
        {
            ITypedOptionCollection<T> option;

            // On a miss, a new empty collection is created and stored under typeof(T), so later
            // calls for the same T return it and do not create another.
            if (!options.TryGetValueAs(typeof (T), out option))
            {
                option = new TypedOptionCollection<T>();
                options.Add(typeof (T), option);
            }
            return option;
        }      

        #endregion
    }
}
