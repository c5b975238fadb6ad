using System;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.CarbonFramework.Providers
{
    /// <summary>
    /// A node of a browse tree whose children are read from the source only when they are asked for.
    /// </summary>
    public class DynamicCarbonObjectNode : ICarbonObjectNameTree
    {
        private readonly DynamicChildLoader _childLoader;

        /// <summary>
        /// Creates a node.
        /// </summary>
        /// <param name="objectName">The name of the object within its parent.</param>
        /// <param name="objectType">The type of the source object.</param>
        /// <param name="parent">The parent node, or null for the root.</param>
        /// <param name="hasChildren">Whether the node may have children to load.</param>
        /// <param name="childLoader">Reads the children of the node.</param>
        public DynamicCarbonObjectNode(string objectName, Type objectType, DynamicCarbonObjectNode parent, bool hasChildren, DynamicChildLoader childLoader)
        {
            if (string.IsNullOrEmpty(objectName))
            {
                throw new ArgumentNullException("objectName");
            }

            if (objectType == null)
            {
                throw new ArgumentNullException("objectType");
            }

            if (childLoader == null)
            {
                throw new ArgumentNullException("childLoader");
            }

            ObjectName = objectName;
            ObjectType = objectType.FullName;
            Parent = parent;
            HasChildren = hasChildren;
            _childLoader = childLoader;
        }

        /// <summary>
        /// Gets the name of the object within its parent.
        /// </summary>
        public string ObjectName { get; private set; }

        /// <summary>
        /// Gets or sets the full type name of the source object.
        /// </summary>
        public string ObjectType { get; set; }

        /// <summary>
        /// Gets the parent node, or null for the root.
        /// </summary>
        public DynamicCarbonObjectNode Parent { get; private set; }

        /// <summary>
        /// Gets the parent in the name tree.
        /// </summary>
        public ICarbonObjectNameTree ObjectParent
        {
            get { return Parent; }
        }

        /// <summary>
        /// Gets whether the node may have children to load.
        /// </summary>
        public bool HasChildren { get; private set; }

        /// <summary>
        /// Reads the children of the node from the source, leaving out the excluded types.
        /// </summary>
        /// <param name="excludedTypeNames">Full names of the types that are not read.</param>
        public IEnumerable<DynamicCarbonObjectNode> LoadChildren(ISet<string> excludedTypeNames)
        {
            return _childLoader(this, excludedTypeNames ?? new HashSet<string>()) ?? Enumerable.Empty<DynamicCarbonObjectNode>();
        }
    }
}
