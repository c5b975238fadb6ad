using System;
using System.Collections;
using System.Collections.Generic;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Base of every element of a document: holds the child objects in order, links each child to
    /// its parent and lets the renderers walk the tree.
    /// </summary>
    public abstract class DocumentObject : ICollection<DocumentObject>
    {
        private readonly List<DocumentObject> _children = new List<DocumentObject>();

        /// <summary>
        /// Specifies what type of object the current <see cref="DocumentObject"/> is.
        /// </summary>
        public abstract DocumentObjectType ObjectType { get; }

        /// <summary>
        /// Gets the object this one was added to, or null.
        /// </summary>
        public DocumentObject ParentObject { get; private set; }

        /// <summary>
        /// Gets the nearest topic above this object, or null.
        /// </summary>
        public Topic ParentTopic
        {
            get
            {
                for (var parent = this.ParentObject; parent != null; parent = parent.ParentObject)
                {
                    var topic = parent as Topic;
                    if (topic != null)
                        return topic;
                }

                return null;
            }
        }

        /// <summary>
        /// Gets the path element's name.
        /// </summary>
        public virtual string PathElementName
        {
            get { return this.ObjectType.ToString(); }
        }

        public int Count
        {
            get { return _children.Count; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        /// <summary>
        /// Determines if a given document object is a valid child of the current instance.
        /// </summary>
        public abstract bool ItemIsAValidChild(DocumentObject document);

        /// <summary>
        /// Adds a child; a type the object does not accept throws.
        /// </summary>
        public void Add(DocumentObject item)
        {
            if (item == null)
                throw new ArgumentNullException("item");

            if (!this.ItemIsAValidChild(item))
                throw new ArgumentException(item.ObjectType + " is not a valid child of " + this.ObjectType + ".", "item");

            item.ParentObject = this;
            _children.Add(item);

            var topic = item as Topic;
            if (topic != null)
                this.AddTopic(topic);
        }

        /// <summary>
        /// Removes the children; the children keep their parent links, so topics already placed on
        /// pages still find their ancestors.
        /// </summary>
        public void Clear()
        {
            _children.Clear();
        }

        public bool Contains(DocumentObject item)
        {
            return _children.Contains(item);
        }

        public void CopyTo(DocumentObject[] array, int arrayIndex)
        {
            _children.CopyTo(array, arrayIndex);
        }

        public int IndexOf(DocumentObject item)
        {
            return _children.IndexOf(item);
        }

        public bool Remove(DocumentObject item)
        {
            return _children.Remove(item);
        }

        public IEnumerator<DocumentObject> GetEnumerator()
        {
            return _children.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        internal abstract void PostRender(IRenderer rendererObject, RenderState state);

        internal abstract void PreRender(IRenderer rendererObject, RenderState state);

        /// <summary>
        /// Called when a topic is added as a child.
        /// </summary>
        protected virtual void AddTopic(Topic topic)
        {
        }
    }
}
