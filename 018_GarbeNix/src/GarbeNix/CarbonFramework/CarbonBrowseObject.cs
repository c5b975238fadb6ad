namespace GarbeNix.CarbonFramework
{
    using System;

    using CarbonComparison;

    using GarbeNix.Common.Collections.Generic;

    /// <summary>
    /// Class CarbonBrowseObject
    /// </summary>
    public class CarbonBrowseObject : Tree<CarbonBrowseObject>, ICarbonObjectNameTree
    {
        /// <summary>
        /// The type is held as a registry key, not as a string; ObjectType converts in both
        /// directions through TypeRegistry.
        /// </summary>
        private int _objectTypeKey;
        private string _objectName;
        /// <summary>
        /// Set only by Add on the parent node; a root node keeps null here.
        /// </summary>
        private ICarbonObjectNameTree _masterParent;

        /// <summary>
        /// Initializes CarbonBrowseObject
        /// </summary>
        public CarbonBrowseObject(string objectName, string objectType)
        {
            // Both name and type must be non-empty, so Sort and the type registry never receive an
            // empty value from construction.
            if (string.IsNullOrEmpty(objectName))
            {
                throw new ArgumentNullException("objectName");
            }
            if (string.IsNullOrEmpty(objectType))
            {
                throw new ArgumentNullException("objectType");
            }
            // ObjectType has a public setter, so the type can change after construction while the
            // name cannot.
            ObjectType = objectType;
            ObjectName = objectName;
        }


        /// <summary>
        /// Gets the name of the object- Immutable
        /// </summary>
        /// <value>The name of the object.</value>
        /// <returns>Will return the name of the object</returns>
        /// <remarks>Called to display the name of the object</remarks>
        public string ObjectName 
        { 
            get
            {
                return this._objectName;
            }
            private set
            {
                this._objectName = value;
            }
        }

        /// <summary>
        /// Gets the master parent of this carbon task EVEN if the object is in the browse tree.
        /// </summary>
        /// <value>The object parent.</value>
        /// <returns>Will return the parent of this carbon task.</returns>
        /// <remarks>Called to get the parent of this carbon task.</remarks>
        public ICarbonObjectNameTree ObjectParent
        { 
            get
            {
                return this._masterParent;
            }
            private set
            {
                this._masterParent = value;
            }
        }

        /// <summary>
        /// Gets the of the task
        /// </summary>
        /// <value>The task type.</value>
        /// <returns>Will return the type of the task.</returns>
        /// <remarks>Called to get the type of the object</remarks>
        public string ObjectType 
        { 
            get
            {
                // The returned name is the one the registry stores for the key, not necessarily
                // the exact string passed in.
                return TypeRegistry.GetName(this._objectTypeKey);
            }
            set
            {
                this._objectTypeKey = TypeRegistry.GetByName(value);
            }
        }

        /// <summary>
        /// Adds the specified item.
        /// </summary>
        /// <param name="item">The item.</param>
        public override void Add(CarbonBrowseObject item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }
            // The node is added to the base tree first; the parent link is set only after that
            // call returns without throwing.
            base.Add(item);
            // This records the browse parent as the object parent, so a node moved by a later Add
            // points to its newest parent.
            item.ObjectParent = this;
        }

        /// <summary>
        /// Sorts this instance.
        /// </summary>
        public void Sort()
        {
            // Ordering ignores case and culture; for example "alpha" sorts before "Beta", and
            // "Item" and "item" compare equal, so their relative order is left to the base Sort.
            base.Sort((left, right) => string.Compare(left.ObjectName, right.ObjectName, StringComparison.OrdinalIgnoreCase));
        }
    }
}
