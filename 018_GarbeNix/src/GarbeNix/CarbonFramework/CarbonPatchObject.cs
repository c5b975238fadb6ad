/*
 * Applies a tree of object patches to a tree of carbon objects and, while doing so, builds a
 * second patch tree that undoes what was done. Each node carries an action: Add builds a new
 * object under the parent, Remove detaches the matched object, and Change rewrites properties,
 * references and type in place. Any other action leaves the object alone and only walks into the
 * children. Child patches are matched to child objects by unique name and applied recursively,
 * with the current object acting as their parent collection. For example, applying a Remove for
 * child "X" returns an Add node holding a full snapshot of "X" with its properties, references and
 * children.
 */
#define CODE_ANALYSIS

using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using CarbonComparison;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Helper;

namespace GarbeNix.CarbonFramework
{
    [System.ComponentModel.Localizable(false)]
    public class CarbonPatchObject : Tree<CarbonPatchObject>
    {
        #region Private Fields
        private string _objectName;
        private string _objectType;
        private IList<CarbonPatchProperty> _properties;
        private IList<CarbonPatchReference> _references;
        #endregion

        #region Constructors and Destructors
        /// <summary>
        /// objectName is required, and null or empty throws; objectType may be empty, as None and
        /// Remove nodes pass string.Empty.
        /// </summary>
        internal CarbonPatchObject(string objectName, string objectType, CarbonPatchAction action)
        {
            if (string.IsNullOrEmpty(objectName))
            {
                throw new ArgumentNullException("objectName");
            }

            ObjectType = objectType;
            Action = action;
            ObjectName = objectName;

            // Property and reference lists are created only for actions other than Remove and the
            // enum's zero value; for those two they stay null, and the code that fills or reads
            // the lists works on Add or Change nodes.
            if (action != CarbonPatchAction.Remove && action != default(CarbonPatchAction))
            {
                Properties = new List<CarbonPatchProperty>();
                References = new List<CarbonPatchReference>();
            }
        }
        #endregion

        #region Public Properties
        public CarbonPatchAction Action { get; private set; }

        public string ObjectName
        {
            get { return _objectName; }
            private set { _objectName = value; }
        }

        public string ObjectType
        {
            get { return _objectType; }
            private set { _objectType = value; }
        }

        public IList<CarbonPatchProperty> Properties
        {
            get { return _properties; }
            private set { _properties = value; }
        }

        public IList<CarbonPatchReference> References
        {
            get { return _references; }
            private set { _references = value; }
        }
        #endregion

        #region Public Methods and Operators
        public static CarbonPatchObject Add(ICarbonObject @object)
        {
            if (@object == null)
            {
                throw new ArgumentNullException("object");
            }

            return new CarbonPatchObject(ObjectUniqueNameExtensions.GetUniqueName(@object), @object.ObjectType, CarbonPatchAction.Add);
        }

        public static CarbonPatchObject Change(ICarbonObject @object)
        {
            if (@object == null)
            {
                throw new ArgumentNullException("object");
            }

            return new CarbonPatchObject(ObjectUniqueNameExtensions.GetUniqueName(@object), @object.ObjectType, CarbonPatchAction.Change);
        }

        public static CarbonPatchObject None(ICarbonObject @object)
        {
            if (@object == null)
            {
                throw new ArgumentNullException("object");
            }

            // A None node carries an empty type because it changes nothing itself and only
            // collects the results of its child patches.
            return new CarbonPatchObject(ObjectUniqueNameExtensions.GetUniqueName(@object), string.Empty, CarbonPatchAction.None);
        }

        public static CarbonPatchObject Remove(ICarbonObject @object)
        {
            if (@object == null)
            {
                throw new ArgumentNullException("object");
            }

            return Remove(ObjectUniqueNameExtensions.GetUniqueName(@object));
        }

        /// <summary>
        /// Passes no parent collection, so a root node whose action is Add or Remove throws
        /// InvalidOperationException; only Change and other actions can be applied at the root.
        /// </summary>
        public CarbonPatchObject ApplyTo(ICarbonObject @object)
        {
            return this.ApplyTo(@object, null);
        }

        /// <summary>
        /// Pre-order walk: yields this node, then each child's descendants recursively through the
        /// Tree base's enumeration, so a root with children A and B, where A has child C, yields
        /// root, A, C, B. The SuppressMessage attributes are kept only because CODE_ANALYSIS is
        /// defined at the top.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Not appropriate here.")]
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Descendents", Justification = "Is correct.")]
        public IEnumerable<CarbonPatchObject> GetAllDescendents()
        {
            yield return this;

            foreach (CarbonPatchObject child in this.SelectMany(x => x.GetAllDescendents()))
            {
                yield return child;
            }
        }
        #endregion

        #region Static Methods
        /// <summary>
        /// Builds an Add patch that recreates the object as it is now: every property and reference
        /// becomes an Add entry and every child becomes a nested Create result, so the snapshot
        /// covers the whole subtree and can undo a Remove.
        /// </summary>
        private static CarbonPatchObject Create(ICarbonObject @object)
        {
            CarbonPatchObject result = Add(@object);

            @object.Properties.Select(CarbonPatchProperty.Add).Each(result.Properties.Add);
            @object.References.Select(CarbonPatchReference.Add).Each(result.References.Add);

            @object.Each(x => result.Add(Create(x)));

            return result;
        }

        private static CarbonPatchObject Remove(string objectName)
        {
            return new CarbonPatchObject(objectName, string.Empty, CarbonPatchAction.Remove);
        }
        #endregion

        #region Methods
        /// <summary>
        /// Returns the undo patch for this node; Add and Remove return early, so only Change and
        /// other actions reach the child loop at the end, while Add handles its own children.
        /// </summary>
        private CarbonPatchObject ApplyTo(ICarbonObject @object, ICollection<ICarbonObject> parentObjects)
        {
            CarbonPatchObject result;
            switch (Action)
            {
                case CarbonPatchAction.Add:
                    if (parentObjects == null)
                    {
                        throw new InvalidOperationException("Cannot perform Add operation at the root level");
                    }

                    // The undo of an Add is a plain Remove by name with no children, because
                    // removing the new object also drops everything built beneath it.
                    result = Remove(ObjectName);
                    ICarbonObject newObject = new CarbonObject(ObjectName, ObjectType);

                    // The undo patches returned by these property, reference and child
                    // applications are discarded, since the single Remove result already reverses
                    // all of them.
                    Properties.Each(x => x.ApplyTo(newObject.Properties));
                    References.Each(x => x.ApplyTo(newObject));

                    parentObjects.Add(newObject);

                    // Child patches get null as their object because nothing exists yet, and they
                    // get the new object as their parent collection.
                    this.Each(patch => patch.ApplyTo(null, newObject));

                    return result;
                case CarbonPatchAction.Remove:
                    if (parentObjects == null)
                    {
                        throw new InvalidOperationException("Cannot perform Remove operation at the root level");
                    }

                    // The snapshot is taken before the object is detached, so the undo patch
                    // reflects the object exactly as it was.
                    result = Create(@object);
                    parentObjects.Remove(@object);

                    return result;
                case CarbonPatchAction.Change:
                    // Change(@object) copies the current ObjectType, so the undo node keeps the
                    // old type while the assignment below overwrites it with the patch's type.
                    result = Change(@object);
                    // A compressed property set is expanded for the duration of the property
                    // changes and compressed again afterwards; each property patch's return value
                    // goes into the undo node.
                    if (@object.Properties.IsCompressed)
                    {
                        @object.DecompressProperties();
                        Properties.Each(x => result.Properties.Add(x.ApplyTo(@object.Properties)));
                        @object.CompressProperties();
                    }
                    else
                    {
                        Properties.Each(x => result.Properties.Add(x.ApplyTo(@object.Properties)));
                    }

                    References.Each(x => result.References.Add(x.ApplyTo(@object)));

                    @object.ObjectType = this.ObjectType;

                    break;
                default:
                    result = None(@object);
                    break;
            }

            // Each child patch is paired with the first child object whose unique name equals the
            // patch's ObjectName. If none matches, the child patch receives null, which an Add
            // patch ignores because it builds its own object. Child results nest under this node's
            // result, mirroring the patch tree.
            this.Each(
                patch =>
                    {
                        ICarbonObject child =
                            @object.FirstOrDefault(x => ObjectUniqueNameExtensions.GetUniqueName(x) == patch.ObjectName);

                        CarbonPatchObject childResult = patch.ApplyTo(child, @object);
                        result.Add(childResult);
                    });

            return result;
        }
        #endregion
    }
}
