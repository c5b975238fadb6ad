/*
 * Holds a reference from one carbon object to another as a path string, a reference type and a key
 * name, and resolves that path to the target object on demand. The target is looked up through
 * Parent.GetObjectByPath the first time Reference is read and is cached afterwards, unless the
 * object was supplied to the constructor. Equality and hashing use only Path and ReferenceType, so
 * references with different keys or parents compare equal when those two match.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using CarbonComparison;
using GarbeNix.CarbonFramework.ExpressionEval;

namespace GarbeNix.CarbonFramework
{
    [Localizable(false)]
    public class CarbonObjectReference : ICarbonObjectReference, IEquatable<ICarbonObjectReference>
    {
        /// <summary>
        /// Only the integer from TypeNameIndex.GetByName is kept; ReferenceKey turns it back into a
        /// name on every read.
        /// </summary>
        private readonly int _referenceKey;
        /// <summary>
        /// Null means not yet resolved or resolution failed; a non-null value is returned by
        /// Reference without consulting Parent or Path again.
        /// </summary>
        private ICarbonObject _cachedReference;
        private ICarbonObject _parent;
        private string _path;
        private string _referenceType;

        ///<exception cref="ArgumentNullException"><paramref name="referenceKey"/> is null or empty.</exception>
        public CarbonObjectReference(string referenceKey, ICarbonObject referencedObject, string referenceType) : this(referenceKey, ObjectPathResolver.GetObjectPath(referencedObject), referenceType)
        {
            // The path is computed by ObjectPathResolver before the chained constructor runs, so
            // that happens even when referenceKey is empty; seeding the cache here lets Reference
            // return this object without Parent being set.
            _cachedReference = referencedObject;
        }

        ///<exception cref="ArgumentNullException"><paramref name="referenceKey"/> is null or empty.</exception>
        public CarbonObjectReference(string referenceKey, string referencedObjectPath, string referenceType)
        {
            if (String.IsNullOrEmpty(referenceKey))
            {
                throw new ArgumentNullException("referenceKey");
            }

            Path = referencedObjectPath;
            _referenceKey = TypeNameIndex.GetByName(referenceKey);
            ReferenceType = referenceType;
        }

        public bool IsValid
        {
            get
            {
                // A null Path counts as invalid without calling the factory.
                if (Path == null)
                {
                    return false;
                }

                try
                {
                    // The created selector is discarded; only whether parsing throws
                    // PathParseException matters, and other exception types reach the caller.
                    PathSelectorFactory.Create(Path);
                    return true;
                }
                catch (PathParseException)
                {
                    return false;
                }
            }
        }

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Carbon object property.")]
        public ICarbonObject Parent
        {
            get
            {
                return _parent;
            }

            set
            {
                _parent = value;
            }
        }

        public string Path
        {
            get
            {
                return _path;
            }

            private set
            {
                _path = value;
            }
        }

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Carbon object property.")]
        public ICarbonObject Reference
        {
            get
            {
                if (_cachedReference != null)
                {
                    return _cachedReference;
                }

                if (Path == null)
                {
                    return null;
                }

                // When nothing is cached, Parent must be set before this runs, because the lookup
                // goes through it. A parse failure yields null, and a null result is not
                // remembered, so the next read tries the lookup again.
                try
                {
                    _cachedReference = Parent.GetObjectByPath(Path);
                }
                catch (PathParseException)
                {
                    _cachedReference = null;
                }

                return _cachedReference;
            }
        }

        public string ReferenceKey
        {
            get
            {
                return TypeNameIndex.GetName(_referenceKey);
            }
        }

        public string ReferenceType
        {
            get
            {
                return _referenceType;
            }

            set
            {
                _referenceType = value;
            }
        }

        ///<summary>
        /// Implements the operator !=.
        ///</summary>
        ///<param name="left">The left.</param>
        ///<param name="right">The right.</param>
        public static bool operator !=(CarbonObjectReference left, CarbonObjectReference right)
        {
            // The static object.Equals handles null on either side and otherwise calls
            // left.Equals(object), which routes to the interface overload.
            return !Equals(left, right);
        }

        ///<summary>
        /// Implements the operator ==.
        ///</summary>
        ///<param name="left">The left.</param>
        ///<param name="right">The right.</param>
        public static bool operator ==(CarbonObjectReference left, CarbonObjectReference right)
        {
            if (ReferenceEquals(left, right))
            {
                //references are identical
                return true;
            }

            //null check
            if ((object)left == null)
            {
                return false;
            }

            //compare values
            return left.Equals(right);
        }

        public bool Equals(ICarbonObjectReference other)
        {
            // Here other is typed as the interface, so != is a plain reference comparison rather
            // than this class's operator; ReferenceKey, Parent and the cached object take no part.
            return other != null && other.Path == Path && other.ReferenceType == ReferenceType;
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as ICarbonObjectReference);
        }

        public override int GetHashCode()
        {
            // Combines the same two fields Equals compares, each null counted as 0, so equal
            // references hash alike; both fields null gives 0.
            return (Path != null ? Path.GetHashCode() : 0) ^ (ReferenceType != null ? ReferenceType.GetHashCode() : 0);
        }
    }
}
