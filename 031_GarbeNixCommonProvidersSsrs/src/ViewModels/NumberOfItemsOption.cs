/*
 * Immutable option that pairs a whole number with a display string and compares by value, so two
 * options for the same count are equal.
 */
using System.Globalization;
using GalaSoft.MvvmLight;

namespace GarbeNix.Common.Providers.Ssrs.ViewModels
{
    public class NumberOfItemsOption : ViewModelBase
    {
        private readonly string _display;
        private readonly int _value;

        public NumberOfItemsOption(int value)
        {
            _value = value;
            // The "N0" format with the invariant culture adds group separators and no decimals, so
            // 25000 becomes "25,000" on every machine.
            _display = value.ToString("N0", CultureInfo.InvariantCulture);
        }

        protected bool Equals(NumberOfItemsOption other)
        {
            if (other == null)
            {
                return false;
            }

            return _value == other._value;
        }

        public string Display
        {
            get { return _display; }
        }

        public int Value
        {
            get { return _value; }
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // Because of this exact type check, an instance of a subclass never equals a base
            // instance with the same value.
            if (obj.GetType() != GetType())
            {
                return false;
            }

            return Equals((NumberOfItemsOption) obj);
        }

        public override int GetHashCode()
        {
            // The value itself is the hash, which agrees with Equals comparing only the value.
            return _value;
        }
    }
}
