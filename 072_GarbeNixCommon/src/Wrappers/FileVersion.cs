using System;
using System.Collections.Generic;
using System.Globalization;

namespace GarbeNix.Common.Wrappers
{
    /// <summary>
    /// Compare file versions.
    /// </summary>
    public class FileVersion : IComparable<FileVersion>
    {
        /// <summary>
        /// Always exactly four parts; versions given with fewer parts keep zeroes in the missing
        /// trailing places, so "1.2" holds 1.2.0.0.
        /// </summary>
        private int[] _parts = new int[4];

        #region Constructors

        /// <summary>
        /// Initializes a new instance with a default value of 0.0.0.0.
        /// </summary>
        public FileVersion()
        {
        }

        /// <summary>
        /// Initializes a new instance.
        /// </summary>
        /// <param name="version">file version as string</param>
        public FileVersion(string version)
        {
            if (string.IsNullOrEmpty(version))
            {
                // An empty string is rejected here along with null, before any parsing.
                throw new ArgumentNullException("version");
            }

            _parts = SplitFileVersion(version);
        }

        /// <summary>
        /// Initializes a new instance.
        /// </summary>
        /// <param name="version">Another version to compare to.</param>
        public FileVersion(FileVersion version)
        {
            if (version == null)
            {
                throw new ArgumentNullException("version");
            }

            // Copies into this instance's own array, so later changes through either object's
            // Parts do not affect the other.
            version._parts.CopyTo(_parts, 0);
        }

        #endregion

        /// <summary>
        /// Produces the version with each part padded with leading zeroes to five characters.
        /// </summary>
        /// <returns>String in the format nnnnn.nnnnn.nnnnn.nnnnn</returns>
        public string ToPaddedString()
        {
            return string.Format(CultureInfo.InvariantCulture, "{0:d5}.{1:d5}.{2:d5}.{3:d5}", _parts[0], _parts[1], _parts[2], _parts[3]);
        }

        #region IComparable<FileVersion> Implementation

        /// <summary>
        /// Compares the current version to the version passed into method.
        /// </summary>
        /// <param name="other">Another version to compare to.</param>
        /// <returns>Returns an int comparing the two versions. 
        /// A negative return value indicates that the current object version is older than the object compared to, and vice-versa.
        /// A return value 0 indicates that both objects are the same version.
        /// </returns>
        public int CompareTo(FileVersion other)
        {
            // A null argument sorts before any version, in line with the IComparable convention.
            if (other == null)
            {
                return 1;
            }

            // This relies on every part staying within 0 to 65535. A larger value written through
            // Parts would produce more than five digits and break the ordering.
            return string.CompareOrdinal(ToPaddedString(), other.ToPaddedString());
        }

        #endregion

        #region Overrides of Object

        /// <summary>
        /// This produces the version value in the same format the OS 
        /// store it.
        /// </summary>
        /// <returns>String representing the version in the OS stored format.</returns>
        public override string ToString()
        {
            // Each part is an int, so this gives the same digits in every culture. That keeps
            // GetHashCode consistent with Equals, which compares the padded form.
            return string.Format(CultureInfo.CurrentCulture, "{0}.{1}.{2}.{3}", _parts[0], _parts[1], _parts[2], _parts[3]);
        }

        /// <summary>
        /// see MSDN
        /// </summary>
        /// <param name="obj">object to compare to this</param>
        /// <returns>true when objects are the same, false when they are not</returns>
        public override bool Equals(object obj)
        {
            var other = obj as FileVersion;

            if (other != null)
            {
                return ToPaddedString().Equals(other.ToPaddedString());
            }

            return false;
        }

        /// <summary>
        /// This returns the hash code output for the current version.  It is the
        /// same value as the hash code for the ToString method.
        /// </summary>
        /// <returns>Integer representing the hash code for the current version object.</returns>
        public override int GetHashCode()
        {
            // Versions that are equal always have the same four parts, so they always produce the
            // same string here and therefore the same hash.
            return ToString().GetHashCode();
        }

        #endregion

        #region Properties 

        /// <summary>
        /// Gets the list of int containing the component parts of a version.
        /// </summary>
        public IList<int> Parts
        {
            // Returns the live backing array. Assigning an element changes this version, and
            // because that changes its hash, the version must not be mutated while it is held as a
            // key in a hash-based collection.
            get { return _parts; }
        }

        /// <summary>
        /// This is the version number as a string represented with dot delimiters 
        /// where each delimeted part of the version number will be padded with 
        /// leading zeroes so that all parts of the version are five characters long.
        /// This value will be updated anytime the underlying parts object is updated.
        /// This allows for performing simple string comparisons to see if one version
        /// is less than, greater than, or equal to, another.
        /// 
        /// The format of the padded version is nnnnn.nnnnn.nnnnn.nnnnn
        /// </summary>
        public string PaddedString
        {
            get { return ToPaddedString(); }
            // Accepts the same text as the string constructor, padded or not, because leading
            // zeroes parse away; "00001.00002" becomes 1.2.0.0.
            set { _parts = SplitFileVersion(value); }
        }

        /// <summary>
        /// This constructs a new instance of the FileVersion class that has
        /// a value of 65535.65535.65535.65535.
        /// </summary>
        public static FileVersion MaxValue
        {
            // Each call builds a new instance, so callers can change its Parts without affecting
            // later calls.
            get { return new FileVersion("65535.65535.65535.65535"); }
        }

        #endregion

        #region Operator Overloads

        /// <summary>
        /// Less than operator for version comparison.
        /// </summary>
        /// <param name="leftHandSide">Version to left of the operator.</param>
        /// <param name="rightHandSide">Version to right of the operator.</param>
        /// <returns>True if left hand side version is less than right hand side version, false if otherwise.</returns>
        public static bool operator <(FileVersion leftHandSide, FileVersion rightHandSide)
        {
            // The ordering operators throw on null, unlike CompareTo, which ranks null lowest.
            if (leftHandSide == null)
            {
                throw new ArgumentNullException("leftHandSide");
            }

            if (rightHandSide == null)
            {
                throw new ArgumentNullException("rightHandSide");
            }

            return string.CompareOrdinal(leftHandSide.ToPaddedString(), rightHandSide.ToPaddedString()) < 0;
        }

        /// <summary>
        /// Greater than operator for version comparison.
        /// </summary>
        /// <param name="leftHandSide">Version to left of the operator.</param>
        /// <param name="rightHandSide">Version to right of the operator.</param>
        /// <returns>True if the left hand side version is greater than the right hand side version, false if otherwise.</returns>
        public static bool operator >(FileVersion leftHandSide, FileVersion rightHandSide)
        {
            if (leftHandSide == null)
            {
                throw new ArgumentNullException("leftHandSide");
            }

            if (rightHandSide == null)
            {
                throw new ArgumentNullException("rightHandSide");
            }

            return string.CompareOrdinal(leftHandSide.ToPaddedString(), rightHandSide.ToPaddedString()) > 0;
        }

        /// <summary>
        /// Greater than or equal to operator for version comparison.
        /// </summary>
        /// <param name="leftHandSide">Version to left of the operator.</param>
        /// <param name="rightHandSide">Version to right of the operator.</param>
        /// <returns>True if the left hand sides version is greater than or equal to the right hand side version, false if otherwise.</returns>
        public static bool operator >=(FileVersion leftHandSide, FileVersion rightHandSide)
        {
            if (leftHandSide == null)
            {
                throw new ArgumentNullException("leftHandSide");
            }

            if (rightHandSide == null)
            {
                throw new ArgumentNullException("rightHandSide");
            }

            // Using Equals rather than == keeps this from re-entering the equality operator.
            return (leftHandSide > rightHandSide) || (leftHandSide.Equals(rightHandSide));
        }

        /// <summary>
        /// Less than or equal to operator for version comparison.
        /// </summary>
        /// <param name="leftHandSide">Version to left of the operator.</param>
        /// <param name="rightHandSide">Version to right of the operator.</param>
        /// <returns>True if the left hand sides version is less than or equal to the right hand side version, false if otherwise.</returns>
        public static bool operator <=(FileVersion leftHandSide, FileVersion rightHandSide)
        {
            if (leftHandSide == null)
            {
                throw new ArgumentNullException("leftHandSide");
            }

            if (rightHandSide == null)
            {
                throw new ArgumentNullException("rightHandSide");
            }

            return (leftHandSide < rightHandSide) || leftHandSide.Equals(rightHandSide);
        }

        /// <summary>
        /// Equal to operator for version comparison.
        /// </summary>
        /// <param name="leftHandSide">Version to left of the operator.</param>
        /// <param name="rightHandSide">Version to right of the operator.</param>
        /// <returns>True if the left hand sides version is equal to the right hand side version, false if otherwise.</returns>
        public static bool operator ==(FileVersion leftHandSide, FileVersion rightHandSide)
        {
            // ReferenceEquals is used because comparing with == null here would call this operator
            // recursively. If exactly one side is null, the result is unequal.
            if ((ReferenceEquals(leftHandSide, null)) != (ReferenceEquals(rightHandSide, null)))
            {
                return false;
            }

            // Both sides being null counts as equal.
            return ReferenceEquals(leftHandSide, null) || leftHandSide.Equals(rightHandSide);
        }

        /// <summary>
        /// Not equal to operator for version comparison.
        /// </summary>
        /// <param name="leftHandSide">Version to left of the operator.</param>
        /// <param name="rightHandSide">Version to right of the operator.</param>
        /// <returns>True if the left hand sides version is not equal to the right hand side version, false if otherwise.</returns>
        public static bool operator !=(FileVersion leftHandSide, FileVersion rightHandSide)
        {
            if ((ReferenceEquals(leftHandSide, null)) != (ReferenceEquals(rightHandSide, null)))
            {
                return true;
            }

            // Kept as the exact negation of the == operator for every null combination.
            return !ReferenceEquals(leftHandSide, null) && (!leftHandSide.Equals(rightHandSide));
        }

        #endregion

        /// <summary>
        /// This splits the version string into it's four constituent parts.  
        /// Each part must be an integer between 0 and 65535 and there can be 
        /// a maximum of four parts.
        /// </summary>
        /// <param name="version">Version as a string.</param>
        /// <returns>An array of four (4) constituent parts of the version.</returns>
        private static int[] SplitFileVersion(string version)
        {
            var parts = new int[4];
            // A string with only spaces trims to one empty token and fails the blank-part check
            // below. A trailing dot, as in "1.2.", likewise produces an empty token.
            var tokenizedVersion = version.Trim().Split(new[] {'.'});

            // Checked before the loop so that the four-element parts array can never overflow.
            if (tokenizedVersion.Length > 4)
            {
                throw new FormatException("Version can have at most four (4) parts.");
            }

            int index = 0;

            foreach (var tempPart in tokenizedVersion)
            {
                if (string.IsNullOrEmpty(tempPart))
                {
                    throw new FormatException("Version can not have a blank part.");
                }

                int numericValue;

                // Also fails for values beyond the int range, so those are reported as bad format
                // rather than out of range.
                if (!int.TryParse(tempPart, out numericValue))
                {
                    throw new FormatException("A version part must only consist of numerals 0 to 9.");
                }

                // Signed input such as "-1" parses successfully and is rejected here. The upper
                // bound keeps every part within five digits for the padded comparison.
                if (numericValue < 0 || numericValue > 65535)
                {
                    throw new FormatException("A version part must be between 0 at 65535.");
                }

                parts[index++] = numericValue;
            }

            return parts;
        }
    }
}
