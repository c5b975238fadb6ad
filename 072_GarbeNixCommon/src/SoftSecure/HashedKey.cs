namespace GarbeNix.Common.SoftSecure
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Globalization;
    using System.Linq;
    using System.Security.Cryptography;
    using System.Text;

    /// <summary>
    /// Designates a licensing key.  This is a set of key parts, followed by a check
    /// sequence.  All are separated by the '-' character.  Each key part can contain most
    /// printable characters.
    /// </summary>
    public class HashedKey : IComparable<HashedKey>, IComparable
    {
        /// <summary>
        /// Characters forming the valid character set for license keys.
        /// </summary>
        private static readonly char[] _characterSet =
            new char[]
        {
            'A', 'B', 'C', 'D', 'E', 'F', 'G', 'H', 'J', 'K', 'L', 'M', 'N', 'P', 'Q',
            'R', 'S', 'T', 'U', 'V', 'W', 'X', 'Y', 'Z', '2', '3', '4', '5', '6', '7',
            '8', '9'
        };

        /// <summary>
        /// The character that separates key parts.
        /// </summary>
        private const char KeySeparator = '-';

        /// <summary>
        /// The license key parts.
        /// </summary>
        private readonly Collection<string> _parts = new Collection<string>();

        /// <summary>
        /// Initializes a new instance of the <see cref="HashedKey"/> class.
        /// </summary>
        /// <param name="parts">
        /// The parts to construct this key from.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// Thrown when the given collection is null.
        /// </exception>
        public HashedKey(IEnumerable<string> parts)
        {
            if (parts == null)
            {
                throw new ArgumentNullException("parts");
            }

            foreach (var part in parts)
            {
                this._parts.Add(part);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="HashedKey"/> class.
        /// </summary>
        /// <param name="key">
        /// Key to construct this key from.
        /// </param>
        public HashedKey(string key)
        {
            if (string.IsNullOrEmpty(key))
            {
                throw new ArgumentNullException("key");
            }

            var all = key.Split(new [] { KeySeparator }, StringSplitOptions.RemoveEmptyEntries);
            for (var i = 0; i < all.Length; ++i)
            {
                if (i != all.Length - 1)
                {
                    this._parts.Add(all[i].Trim());
                }
                else if (ComputeHash(this._parts) != all[i].Trim())
                {
                    throw new FormatException("The license key was invalid");
                }
            }
        }

        /// <summary>
        /// Tests a given key to see if it is valid or not.
        /// </summary>
        /// <param name="key">
        /// Key to test.
        /// </param>
        /// <returns>
        /// True if the key has at least one part followed by a matching check sequence.
        /// </returns>
        public static bool IsValid(string key)
        {
            if (key == null)
            {
                return false;
            }

            var all = key.Split(new [] { KeySeparator }, StringSplitOptions.RemoveEmptyEntries);
            return all.Length >= 2 && ComputeHash(new List<string>(all.Take(all.Length - 1).Select(s => s.Trim()))) == all[all.Length - 1].Trim();
        }

        /// <summary>
        /// Makes a key out of the parts given.
        /// </summary>
        /// <param name="parts">
        /// The parts to use when constructing the key.
        /// </param>
        /// <returns>
        /// The given parts all distilled into a key.  All invalid characters in the parts are
        /// replaced by characters from the valid character set.
        /// </returns>
        public static HashedKey Make(IEnumerable<string> parts)
        {
            if (parts == null)
            {
                throw new ArgumentNullException("parts");
            }

            var copied = new Collection<string>();
            foreach (var part in parts)
            {
                var rebuilt = new StringBuilder(part.Length);
                foreach (var c in part)
                {
                    if (Array.IndexOf(_characterSet, c) == -1)
                    {
                        rebuilt.Append(_characterSet[c & (_characterSet.Length - 1)]);
                    }
                    else
                    {
                        rebuilt.Append(c);
                    }
                }

                copied.Add(rebuilt.ToString());
            }

            return new HashedKey(copied);
        }

        /// <summary>
        /// Gets a representation of this key as a hashed byte array.
        /// </summary>
        public string Hash
        {
            get
            {
                using (SHA1Managed sha1 = new SHA1Managed())
                {
                    return Convert.ToBase64String(sha1.ComputeHash(new ASCIIEncoding().GetBytes(this.ToString())));
                }
            }
        }

        /// <summary>
        /// A string rendering of this key.
        /// </summary>
        /// <returns>
        /// A string-rendering of this key.
        /// </returns>
        public override string ToString()
        {
            var rendering = new StringBuilder();
            foreach (var part in this._parts)
            {
                rendering.Append(part).Append('-');
            }
            rendering.Append(ComputeHash(this._parts));
            return rendering.ToString();
        }

        /// <summary>
        /// Compares two hashed key objects for equality.
        /// </summary>
        /// <param name="first">
        /// Left hand side of equality test.
        /// </param>
        /// <param name="second">
        /// Right hand side of equality test.
        /// </param>
        /// <returns>
        /// True if rendering of the hash are equal.
        /// </returns>
        public static bool operator ==(HashedKey first, HashedKey second)
        {
            if (ReferenceEquals(first, null) && ReferenceEquals(second, null))
            {
                return true;
            }

            if (ReferenceEquals(first, null) || ReferenceEquals(second, null))
            {
                return false;
            }

            return first.CompareTo(second) == 0;
        }

        /// <summary>
        /// Compares two hashed key objects for inequality.
        /// </summary>
        /// <param name="first">
        /// Left hand side of inequality test.
        /// </param>
        /// <param name="second">
        /// Right hand side of inequality test.
        /// </param>
        /// <returns>
        /// True if rendering of the hash isn't equal.
        /// </returns>
        public static bool operator !=(HashedKey first, HashedKey second)
        {
            return !(first == second);
        }

        /// <summary>
        /// Compares two hashed key objects for which one is greater.
        /// </summary>
        /// <param name="first">
        /// Left hand side of greater than test.
        /// </param>
        /// <param name="second">
        /// Right hand side of greater than test.
        /// </param>
        /// <returns>
        /// True if rendering of the hash is greater.
        /// </returns>
        public static bool operator >(HashedKey first, HashedKey second)
        {
            if (first == null && second == null)
            {
                return false;
            }

            if (first == null)
            {
                return false;
            }

            if (second == null)
            {
                return true;
            }

            return first.CompareTo(second) > 0;
        }

        /// <summary>
        /// Compares two hashed key objects for which one is less.
        /// </summary>
        /// <param name="first">
        /// Left hand side of less than test.
        /// </param>
        /// <param name="second">
        /// Right hand side of less than test.
        /// </param>
        /// <returns>
        /// True if rendering of the hash is less.
        /// </returns>
        public static bool operator <(HashedKey first, HashedKey second)
        {
            if (first == null && second == null)
            {
                return false;
            }

            if (first == null)
            {
                return true;
            }

            if (second == null)
            {
                return false;
            }

            return first.CompareTo(second) < 0;
        }

        /// <summary>
        /// Tests if this object is equal to another.
        /// </summary>
        /// <param name="obj">
        /// Object to test equality to.
        /// </param>
        /// <returns>
        /// True if they are equal.
        /// </returns>
        public override bool Equals(object obj)
        {
            return (obj as HashedKey) != null ? this.ToString().Equals(obj.ToString()) : false;
        }

        /// <summary>
        /// Gets a hash code value for this object.
        /// </summary>
        /// <returns>
        /// A hash code for this object.
        /// </returns>
        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }

        /// <summary>
        /// Gets the collection of parts making up this key.
        /// </summary>
        public Collection<string> Parts
        {
            get { return this._parts; }
        }

        /// <summary>
        /// Gets a collection of valid characters for the parts of the license.
        /// </summary>
        public static IList<char> ValidCharacterSet
        {
            get { return _characterSet; }
        }

        /// <summary>
        /// Computes the checksum for then given license key parts.
        /// </summary>
        /// <param name="enumerable">
        /// The parts that should form the license key.
        /// </param>
        /// <returns>
        /// The sum of the parts to use as the checksum.
        /// </returns>
        private static string ComputeHash(IEnumerable<string> enumerable)
        {
            var sum = enumerable.SelectMany(s => s).Aggregate(0, (n, c) => n + c);
            var charOne = _characterSet[(sum & 0xf0f0f0f0) % _characterSet.Length];
            var charTwo = _characterSet[(sum & 0x0f0f0f0f) % _characterSet.Length];

            return charOne.ToString(CultureInfo.InvariantCulture) + charTwo.ToString(CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Compares this hashed key to another object for ordering purposes.
        /// </summary>
        /// <param name="other">
        /// The other object to compare to.
        /// </param>
        /// <returns>
        /// Zero if they are equal.  Less than zero if this object is less than the other and
        /// vice-versa.
        /// </returns>
        public int CompareTo(HashedKey other)
        {
            return other == null
                       ? 1
                       : string.CompareOrdinal(this.ToString(), other.ToString());
        }

        /// <summary>
        /// Compares this hashed key to another object for ordering purposes.
        /// </summary>
        /// <param name="obj">
        /// The other object to compare to.
        /// </param>
        /// <returns>
        /// Zero if they are equal.  Less than zero if this object is less than the other and
        /// vice-versa.
        /// </returns>
        public int CompareTo(object obj)
        {
            return this.CompareTo(obj as HashedKey);
        }
    }
}
