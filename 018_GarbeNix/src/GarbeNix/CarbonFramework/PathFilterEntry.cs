using System;
using System.IO;
using System.Xml.Linq;
using CarbonComparison;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Represents a specific object within a specific path that may be enabled or disabled.
    /// </summary>
    public class PathFilterEntry : IEquatable<PathFilterEntry>, IXElementSerializable
    {
        private string m_objectName;
        private string m_objectParentPath;

        /// <summary>
        /// Instantiates a new PathFilterEntry.
        /// </summary>
        /// <param name="objectParentPath">Carbon style path to the parent object.</param>
        /// <param name="objectName">The name of the object.</param>
        /// <param name="exclusionState">Whether to inlcude or exclude this object path.</param>
        /// <exception cref="ArgumentNullException"><paramref name="objectName"/> is <see langword="null"/>.</exception>
        public PathFilterEntry(string objectParentPath, string objectName, ExclusionState exclusionState)
        {
            // An empty name is rejected too, and reported as a null argument, so every entry has a
            // name that GetHashCode and ToXElement can rely on.
            if (String.IsNullOrEmpty(objectName))
            {
                throw new ArgumentNullException("objectName");
            }
            // A null or empty parent path is allowed and means the object has no parent;
            // ToXElement then writes no objectParentPath attribute.
            ExclusionState = exclusionState;
            ObjectName = objectName;
            ObjectParentPath = objectParentPath;
        }

        /// <summary>
        /// Instantiates a new PathFilterEntry.
        /// </summary>
        /// <param name="object">A Carbon object in a block to exclude.</param>
        /// <exception cref="ArgumentNullException"><paramref name="object"/> is <see langword="null"/>.</exception>
        public PathFilterEntry(ICarbonObjectNameTree @object)
        {
            if (@object == null)
            {
                throw new ArgumentNullException("object");
            }
            // ExclusionState is never set here, so it keeps the default value of the enumeration.
            ObjectName = @object.ObjectName;
            // A root object has no parent, so ObjectParentPath stays null, which equality treats
            // as different from an empty path.
            if (@object.ObjectParent != null)
            {
                ObjectParentPath = ObjectPathResolver.GetObjectPath(@object.ObjectParent);
            }
        }

        /// <summary>
        /// Used when loading saved filters. It throws InvalidDataException if the objectName or
        /// exclusionState attribute is missing.
        /// </summary>
        internal PathFilterEntry(XElement element)
        {
            FromXElement(element);
        }

        /// <summary>
        /// Whether to include or exlcude this object within its path
        /// </summary>
        public ExclusionState ExclusionState { get; private set; }

        /// <summary>
        /// The name of the object that this rule applies to.
        /// </summary>
        public string ObjectName
        {
            get
            {
                return m_objectName;
            }
            private set
            {
                m_objectName = value;
            }
        }

        ///<summary>
        /// returns a string denoting the path to the parent object
        ///</summary>
        public string ObjectParentPath
        {
            get
            {
                return m_objectParentPath;
            }
            private set
            {
                m_objectParentPath = value;
            }
        }

        public static bool operator !=(PathFilterEntry left, PathFilterEntry right)
        {
            return !(left == right);
        }

        public static bool operator ==(PathFilterEntry left, PathFilterEntry right)
        {
            // Two null references are equal. A null left side with a non-null right side is not
            // equal, and Equals is never called on null.
            return ReferenceEquals(left, right) || (!ReferenceEquals(left, null) && left.Equals(right));
        }

        /// <summary>
        /// Determines whether the specified <see cref="GarbeNix.CarbonFramework.PathFilterEntry"/> is equal to the current <see cref="GarbeNix.CarbonFramework.PathFilterEntry"/>.
        /// </summary>
        /// <returns>
        /// <c>true</c> if the specified <see cref="System.Object"/> is equal to the current <see cref="GarbeNix.CarbonFramework.PathFilterEntry"/>; otherwise, <c>false</c>.
        /// </returns>
        /// <param name="other">
        /// The <see cref="GarbeNix.CarbonFramework.PathFilterEntry"/> to compare with the current <see cref="GarbeNix.CarbonFramework.PathFilterEntry"/>.
        /// </param>
        public bool Equals(PathFilterEntry other)
        {
            // Identity is the parent path plus the name, compared without regard to case.
            // ExclusionState is left out, so two entries that differ only in state are equal.
            return !ReferenceEquals(other, null) && string.Equals(other.ObjectParentPath, ObjectParentPath, StringComparison.OrdinalIgnoreCase) &&
                   string.Equals(other.ObjectName, ObjectName, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Determines whether the specified object is equal to the current object.
        /// </summary>
        /// <returns>
        /// true if the specified object  is equal to the current object; otherwise, false.
        /// </returns>
        /// <param name="obj">The object to compare with the current object. </param>
        public override bool Equals(object obj)
        {
            return Equals(obj as PathFilterEntry);
        }

        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // The name is required because equality and hashing depend on it.
            if (!element.StoreChildAttribute("objectName", x => ObjectName = x))
            {
                throw new InvalidDataException(StringResources.PathFilterEntry_FromXElement_PathFilter_element_contained_no__objectName__attribute_);
            }

            // The parent path is optional, so a missing attribute is not an error. The property
            // keeps any value it already had.
            element.StoreChildAttribute("objectParentPath", x => ObjectParentPath = x);

            if (!element.ParseChildAttribute("exclusionState", XAttributeParsers.Enumeration<ExclusionState>(x => ExclusionState = x)))
            {
                throw new InvalidDataException(StringResources.PathFilterEntry_FromXElement_PathFilter_element_contained_no__exclusionState__attribute_);
            }
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>
        /// A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table. 
        /// </returns>
        public override int GetHashCode()
        {
            // Uses the same case-insensitive comparer as Equals, so entries that differ only in
            // case get the same hash. The XOR means swapping path and name gives the same hash,
            // which is allowed.
            return (ObjectParentPath != null
                       ? StringComparer.OrdinalIgnoreCase.GetHashCode(ObjectParentPath)
                       : 0) ^ StringComparer.OrdinalIgnoreCase.GetHashCode(ObjectName);
        }

        public XElement ToXElement()
        {
            XElement element = new XElement("PathFilter",
                                            ObjectName.ToXAttribute("objectName"),
                                            ExclusionState.ToXAttribute("exclusionState"));
            // The attribute is written only when the path has content, so a null path and an empty
            // path both reload with no parent path.
            if (!String.IsNullOrEmpty(ObjectParentPath))
            {
                element.Add(ObjectParentPath.ToXAttribute("objectParentPath"));
            }
            return element;
        }
    }
}
