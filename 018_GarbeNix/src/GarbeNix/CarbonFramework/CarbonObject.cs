/*
 * Builds a named, typed tree node that holds a property set, lazily created meta properties and an
 * optional list of references to other objects, and sets each added child's or reference's Parent
 * to itself. The type name is stored as an integer key through TypeRegistry and looked up again on
 * every read. The descendant walks yield a node before its children, depth first; the filtered
 * walk drops whole subtrees, while SelectDescendents drops only the rejected nodes.
 * CalculateChecksum combines per-node hashes of name, type and filtered properties in walk order,
 * so reordering children changes the result. Duplicate sibling names can be made distinct by
 * appending index suffixes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics;
using System.Linq;
using System.Globalization;

using GarbeNix.Common.Collections.Generic;
using CarbonComparison;
using GarbeNix.Common.Helper;

namespace GarbeNix.CarbonFramework
{
    [DebuggerDisplay("{ObjectName} ({ObjectType})")]
    [Localizable(false)]
    public class CarbonObject : Tree<ICarbonObject>, ICarbonObject
    {
        private ICarbonPropertySet _metaProperties;
        /// <summary>
        /// Key returned by TypeRegistry for the type name; ObjectType converts it back on every
        /// get.
        /// </summary>
        private int _objectTypeKey;
        /// <summary>
        /// Stays null until the first AddReference, so nodes without references allocate no list.
        /// </summary>
        private List<ICarbonObjectReference> _references;
        private string _objectName;
        private ICarbonObject _parent;
        private ICarbonPropertySet _properties;

        /// <summary>
        /// A null Type passes a null name on, which the string constructor rejects with
        /// ArgumentNullException.
        /// </summary>
        public CarbonObject(
            [Localizable(false)]
            string objectName, Type objectType
            ) :
            this(objectName, objectType != null ? objectType.FullName : null)
        {
        }

        public CarbonObject(string objectName, TypeCode objectTypeCode) :
            this(objectName, objectTypeCode.ToTypeInstance(true))
        {
        }

        /// <summary>
        /// An empty or null name is replaced by "__unknown", but an empty or null type throws.
        /// Properties always starts as an uncompressed PropertySet.
        /// </summary>
        public CarbonObject(string objectName, string objectType)
        {
            if (string.IsNullOrEmpty(objectName))
            {
                objectName = "__unknown";
            }
            if (string.IsNullOrEmpty(objectType))
                throw new ArgumentNullException("objectType");

            _objectTypeKey = TypeRegistry.GetByName(objectType);
            ObjectName = objectName;
            Properties = new PropertySet();
        }

        public ICarbonPropertySet MetaProperties
        {
            get
            {
                // Created on first read, so this getter never returns null.
                return _metaProperties ?? (_metaProperties = new PropertySet());
            }
        }

        /// <summary>
        /// Name of the object as reference exclusively in the referer object since
        /// objects are always represented branches in a tree, they're full path cannot match.
        /// </summary>
        public string ObjectName
        {
            get { return _objectName; }
            private set { _objectName = value; }
        }

        public ICarbonObjectNameTree ObjectParent
        {
            get { return Parent; }
        }

        /// <summary>
        /// Type of object managed as a string name in most cases.
        /// However, because MS objects are strings for object names, it's possible to store these
        /// objects types as an integer key.
        /// </summary>
        public string ObjectType
        {
            get { return TypeRegistry.GetName(_objectTypeKey); }
            // Setting re-resolves the key, so only the key is kept, not the string passed in.
            set { _objectTypeKey = TypeRegistry.GetByName(value); }
        }

        /// <summary>
        /// The parent object of this object if any.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Parent reference needs to be settable to avoid internal casting on each add.")]
        public ICarbonObject Parent
        {
            get { return _parent; }
            set { _parent = value; }
        }

        public ICarbonPropertySet Properties
        {
            get { return _properties; }
            private set { _properties = value; }
        }

        public IEnumerable<ICarbonObjectReference> References
        {
            get
            {
                return _references ?? Enumerable.Empty<ICarbonObjectReference>();
            }
        }

        /// <summary>
        /// Setting Parent after base.Add lets FindRoot, IsAncestorOf and GetObjectPath walk upward
        /// from the child. A null item is rejected before the base list is touched.
        /// </summary>
        public override void Add(ICarbonObject item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }

            base.Add(item);

            item.Parent = this;
        }

        public void AddIfNotNull(ICarbonObject child)
        {
            if (child != null)
            {
                Add(child);
            }
        }

        /// <summary>
        /// Like Add, this sets the reference's Parent to this node, and the list is created on
        /// demand.
        /// </summary>
        public void AddReference(ICarbonObjectReference reference)
        {
            if (reference == null)
            {
                throw new ArgumentNullException("reference");
            }

            if (_references == null)
            {
                _references = new List<ICarbonObjectReference>();
            }

            _references.Add(reference);

            reference.Parent = this;
        }

        /// <summary>
        /// With propertiesOnly only this node is hashed, offset by 799. Otherwise the seed is 17
        /// and each node in the filtered pre-order walk updates total = total * 47 + hash, wrapping
        /// on overflow. For a lone node with hash h both modes give 17 * 47 + h = 799 + h, so they
        /// agree whenever the walk yields just this node.
        /// </summary>
        public long CalculateChecksum(IFilterProvider filterProvider, bool propertiesOnly)
        {
            if (propertiesOnly)
            {
                return 799L + CalculateHashCode(this, filterProvider);
            }

            return GetAllDescendents(filterProvider).Aggregate(
                17L, (total, next) => unchecked(total * 47L + CalculateHashCode(next, filterProvider))
            );
        }

        /// <summary>
        /// A null filter includes every node and every property.
        /// </summary>
        public long CalculateChecksum()
        {
            return CalculateChecksum(null, false);
        }

        /// <summary>
        /// Swaps in a compressed copy of the current set, and does nothing when the set is already
        /// compressed. DecompressProperties mirrors this with a PropertySet copy.
        /// </summary>
        public void CompressProperties()
        {
            if (!Properties.IsCompressed)
            {
                this.Properties = new CompressedPropertySet(Properties);
            }
        }

        public void DecompressProperties()
        {
            if (Properties.IsCompressed)
            {
                this.Properties = new PropertySet(Properties);
            }
        }

        /// <summary>
        /// A parentless node returns itself only if it implements ICarbonObjectRoot. Otherwise the
        /// walk climbs to the topmost ancestor, and the result is null when that ancestor is not a
        /// root type.
        /// </summary>
        public ICarbonObjectRoot FindRoot()
        {
            ICarbonObject parentObject = Parent;
            if (parentObject == null)
            {
                return this as ICarbonObjectRoot;
            }

            while (parentObject.Parent != null)
            {
                parentObject = parentObject.Parent;
            }

            return parentObject as ICarbonObjectRoot;
        }

        /// <summary>
        /// Each level of depth adds a nested iterator, because every child's sequence is re-yielded
        /// by its parent.
        /// </summary>
        public IEnumerable<ICarbonObject> GetAllDescendents()
        {
            yield return this;

            foreach (var item in this.SelectMany(ci => ci.GetAllDescendents()))
            {
                yield return item;
            }
        }

        /// <summary>
        /// Walk down the tree until the exclusion filter returns false for ShouldInclude.
        /// This is so we don't walk instance trees unnecessarily.
        /// </summary>
        public IEnumerable<ICarbonObject> GetAllDescendents(IFilterProvider exclusionFilterProvider)
        {
            // When ShouldInclude rejects a node, none of its descendants are visited, even ones
            // the filter would accept.
            if (exclusionFilterProvider == null || exclusionFilterProvider.ShouldInclude(this))
            {
                yield return this;

                foreach (var item in this.SelectMany(ci => ci.GetAllDescendents(exclusionFilterProvider)))
                {
                    yield return item;
                }
            }
        }

        /// <summary>
        /// Gives the first match from the resolver, or null when nothing matches.
        /// </summary>
        public ICarbonObject GetObjectByPath(string path)
        {
            return ObjectPathResolver.FindObjectsByPath(this, path).FirstOrDefault();
        }

        public string GetObjectPath()
        {
            return ObjectPathResolver.GetObjectPath(this);
        }

        /// <summary>
        /// The walk starts at child itself, so a node counts as its own ancestor, and a null child
        /// returns false. Matching uses reference equality.
        /// </summary>
        public bool IsAncestorOf(ICarbonObject child)
        {
            for (var cursor = child; (cursor != null); cursor = cursor.Parent)
            {
                if (cursor == this)
                {
                    return true;
                }
            }

            return false;
        }

        public void RemoveReference(string referenceKey)
        {
            if (_references != null)
            {
                // Removes every reference with that key, not just the first. When no reference was
                // ever added, nothing happens.
                _references.RemoveAll(x => x.ReferenceKey == referenceKey);
            }
        }

        public IEnumerable<ICarbonObject> SelectDescendents(IFilterProvider filterProvider)
        {
            // A node is yielded here when the filter is null or when ShouldInclude returns true.
            // Children are always visited, whatever happens to their parent.
            if (filterProvider == null || filterProvider.ShouldInclude(this))
            {
                yield return this;
            }

            foreach (var child in this.SelectMany(ci => ci.SelectDescendents(filterProvider)))
            {
                yield return child;
            }
        }

        /// <summary>
        /// Makes objects based on their list index with a numeric characters appended
        /// to their names.  This could cause a problem with xKey lookups.
        /// </summary>
        public void UniqueifyChildObjectNamesByIndex()
        {
            // The first pass collects names seen more than once. The second pass renames every
            // child with such a name, including the first one. For example, children A, A, B
            // become A_1, A_2, B.
            var distinct = new HashSet<string>();
            var nonUnique = new HashSet<string>();
            this.Each(child =>
            {
                if (!distinct.Add(child.ObjectName))
                {
                    nonUnique.Add(child.ObjectName);
                }
            });

            foreach (var name in nonUnique)
            {
                var index = 1;
                foreach (var child in this.Where(x => String.Equals(x.ObjectName, name)))
                {
                    // The invariant culture keeps the suffix as plain digits regardless of the
                    // thread's culture.
                    child.UniqueifyName(index.ToString(CultureInfo.InvariantCulture));
                    index++;
                }
            }
        }

        public void UniqueifyName(string uniqueExtension)
        {
            this.ObjectName += "_" + uniqueExtension;
        }

        #region Private methods

        /// <summary>
        /// Each step multiplies by 31 and adds the string hash of the name, then the type, then
        /// each included property's key, type name and value in enumeration order. Properties are
        /// filtered by the two-argument ShouldInclude, which sees both the object and the property.
        /// </summary>
        private static long CalculateHashCode(ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            var hashCode = 17L;

            hashCode = (hashCode * 31) + HashString(carbonObject.ObjectName);
            hashCode = (hashCode * 31) + HashString(carbonObject.ObjectType);

            foreach (var item in carbonObject.Properties.Where(item => (filterProvider == null || filterProvider.ShouldInclude(carbonObject, item))))
            {
                hashCode = (hashCode * 31) + HashString(item.PropertyKey);
                hashCode = (hashCode * 31) + HashString(item.TypeName);            // Typename not be required to hash, but there's nothing wrong with the extra resolution.
                hashCode = (hashCode * 31) + HashString(item.Value);
            }

            return hashCode;
        }

        private static int HashString(string s)
        {
            if (s != null)
            {
                // Addition binds tighter than ^, so each step computes ((h << 5) + h + (h >> 27))
                // ^ c. For "A" (char 65) this gives 0 ^ 65 = 65. Both null and empty strings hash
                // to 0.
                return s.Aggregate(0, (current, c) => (current << 5) + current + (current >> 27) ^ c);
            }

            return 0;
        }

        #endregion

    }
}
