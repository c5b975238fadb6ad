/*
 * Keeps weighted values of T, draws them at random in proportion to their weights, and round-trips
 * the entries to XML with caller-supplied string conversions. Add and Clear change the weight
 * dictionary and mark it dirty. The next PickItem then rebuilds a compact array of cumulative
 * weights, reduced by their greatest common divisor, and binary-searches it with a random number
 * below the total.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.DataGeneration.Profiling
{
    public class Histogram<T> : IXElementSerializable
    {
        /// <summary>
        /// One prepared entry. CumulativeWeight is the running total of the weights up to and
        /// including this item.
        /// </summary>
        [DebuggerDisplay("Item: {Item}, Weight: {CumulativeWeight}")]
        private struct WeightedItem
        {
            public T Item;
            public int CumulativeWeight;
        }

        private readonly Func<T, String> _serializeValue;
        private readonly Func<String, T> _deserializeValue;

        internal const String ElementName = "Histogram";
        internal const String EntryName = "Entry";
        internal const String ValueAttributeName = "value";
        internal const String WeightAttributeName = "weight";
        
        /// <summary>
        /// Maps each distinct value, as judged by the constructor's comparer, to its summed weight.
        /// </summary>
        private readonly Dictionary<T, int> _items;
        private WeightedItem[] _preparedItems = new WeightedItem[0];
        private int _totalWeight;
        /// <summary>
        /// Starts true so the first PickItem builds the prepared array.
        /// </summary>
        private bool _dirty = true;


        public Histogram(Func<T, String> serializeValue, Func<String, T> deserializeValue)
            : this(serializeValue, deserializeValue, EqualityComparer<T>.Default)
        {
        }

        public Histogram(Func<T, String> serializeValue, Func<String, T> deserializeValue, IEqualityComparer<T> comparer)
        {
            if (serializeValue == null)
            {
                throw new ArgumentNullException("serializeValue");   
            }
            if (deserializeValue == null)
            {
                throw new ArgumentNullException("deserializeValue");
            }
            if (comparer == null)
            {
                throw new ArgumentNullException("comparer");
            }

            _serializeValue = serializeValue;
            _deserializeValue = deserializeValue;
            _items = new Dictionary<T, int>(comparer);
        }

        public IEnumerable<T> Items
        {
            get { return _items.Select(x => x.Key); }
        }

        public int Count
        {
            get { return _items.Count; }
        }

        public void Add(T item, int relativeWeight)
        {
            int weight;
            if (_items.TryGetValue(item, out weight))
            {
                // Adding a value that is already present sums the weights instead of replacing
                // them.
                _items[item] = weight + relativeWeight;
            }
            else
            {
                _items[item] = relativeWeight;
            }
            _dirty = true;
        }

        public T PickItem(Random random)
        {
            if (random == null)
            {
                throw new ArgumentNullException("random");
            }

            if (_dirty)
            {
                Prepare();
                _dirty = false;
            }

            // An empty histogram yields default(T). Otherwise the remainder is a number from 0 to
            // the total weight minus one.
            return _preparedItems.Length == 0 ? default(T) : FindItem(random.Next() % _totalWeight);
        }

        /// <summary>
        /// Returns the first entry whose cumulative weight exceeds searchWeight. For weights 2 and
        /// 3 the cumulative array is [2, 5]: search values 0 and 1 select the first item, and 2 to
        /// 4 select the second.
        /// </summary>
        private T FindItem(int searchWeight)
        {
            var lowerBound = 0;
            var upperBound = _preparedItems.Length - 1;

            while (lowerBound <= upperBound)
            {
                var index = (lowerBound + upperBound) / 2;

                if (_preparedItems[index].CumulativeWeight > searchWeight)
                {
                    if ((index == 0) || (_preparedItems[index - 1].CumulativeWeight <= searchWeight))
                    {
                        return _preparedItems[index].Item;
                    }
                    upperBound = index - 1;
                }
                else
                {
                    lowerBound = index + 1;
                }
            }
            // Reached only if no entry exceeds searchWeight; it then returns the last entry.
            return _preparedItems[_preparedItems.Length - 1].Item;
        }

        public T PickItem(Random random, T defaultItem)
        {
            // Checks the dictionary first, so an empty histogram returns the caller's default
            // instead of default(T).
            if (_items.Any())
            {
                return PickItem(random);
            }
            return defaultItem;
        }

        /// <summary>
        /// Euclid's algorithm by repeated subtraction. For 4 and 6 it steps to 4 and 2, then to 2
        /// and 2, and returns 2.
        /// </summary>
        private static int GetGreatestCommonDivisor(int first, int second)
        {
            while (first != second)
            {
                if (first > second)
                {
                    first -= second;
                }
                if (second > first)
                {
                    second -= first;
                }
            }
            return first;
        }

        private void Prepare()
        {
            _preparedItems = new WeightedItem[_items.Count];

            // Dividing every weight by their common divisor shrinks the total without changing the
            // proportions. For example, weights 4 and 6 become 2 and 3, with a total of 5.
            var divisor = _items.Count == 0 ? 1 : _items.Values.Aggregate(GetGreatestCommonDivisor);

            var index = 0;
            _totalWeight = 0;

            // Entries follow the dictionary's enumeration order; only the proportions matter for
            // picking.
            foreach (var item in _items)
            {
                _preparedItems[index].Item = item.Key;
                var weight = item.Value / divisor;
                _totalWeight += weight;
                _preparedItems[index].CumulativeWeight = _totalWeight;
                index++;
            }
        }

        public void Clear()
        {
            _items.Clear();
            _dirty = true;
        }

        public XElement ToXElement()
        {
            var root = new XElement(ElementName);

            foreach (var item in _items)
            {
                root.Add(new XElement(EntryName,
                                      _serializeValue(item.Key).ToXAttribute(ValueAttributeName),
                                      item.Value.ToXAttribute(WeightAttributeName)));
            }

            return root;
        }

        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            foreach (var child in element.Elements(EntryName))
            {
                // Each Entry child supplies an invariant-culture integer weight and a value. A
                // value already present takes the weight read here, replacing the earlier one, and
                // entries missing from the XML are kept.
                int weight = Int32.Parse(child.GetChildAttributeValue(WeightAttributeName), NumberStyles.Integer, CultureInfo.InvariantCulture);
                T value = _deserializeValue(child.GetChildAttributeValue(ValueAttributeName));
                _items[value] = weight;
            }
        }
    }
}
