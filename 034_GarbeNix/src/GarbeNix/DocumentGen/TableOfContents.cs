using System;
using System.Collections.Generic;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Events;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Represents a Table of Contents.
    /// </summary>
    public class TableOfContents : DocumentObject
    {
        private readonly string _title;
        /// <summary>
        /// Filled afresh on every pre-render pass and read by the renderer, so it is only
        /// meaningful during and after that pass.
        /// </summary>
        private readonly List<Topic> _topicList = new List<Topic>();

        /// <summary>
        /// Initializes a new instance of the <see cref="TableOfContents"/> class.
        /// </summary>
        /// <param name="title">
        /// The title.
        /// </param>
        public TableOfContents(string title)
        {
            _title = title;
        }

        /// <summary>
        /// Specifies what type of object the current <see cref="DocumentObject"/> is.
        /// </summary>
        public override DocumentObjectType ObjectType
        {
            get { return DocumentObjectType.TableOfContents; }
        }

        /// <summary>
        /// Gets the title.
        /// </summary>
        public string Title
        {
            get { return _title; }
        }

        internal List<Topic> TopicList
        {
            get { return _topicList; }
        }

        /// <summary>
        /// Determines if a given document object is a valid child of the current instance.
        /// </summary>
        /// <param name="document">
        /// The document object to test.
        /// </param>
        /// <returns>
        /// A <see cref="bool"/> indicating if the given document object is a
        /// valid child of the current instance.
        /// </returns>
        public override bool ItemIsAValidChild(DocumentObject document)
        {
            // The contents list is built from the document's topics, not from children, so nothing
            // may be added to it.
            return false;
        }

        internal override void PostRender(
            IRenderer rendererObject,
            RenderState state)
        {
            rendererObject.PostRender(this);
        }

        internal override void PreRender(
            IRenderer rendererObject,
            RenderState state)
        {
            // The state is required because the whole document is walked from it.
            if (state == null)
                throw new ArgumentNullException("state");

            // we don't want any duplicates, so we clear it first
            _topicList.Clear();

            // recurse all the topics
            Recursor<DocumentObject> recursor = new Recursor<DocumentObject>();
            // The handler fills the list while the walk runs, so it must be attached before
            // Recurse is called.
            recursor.PreRecurseItem += this.TocRecursorPreRecurseItem;
            recursor.Recurse(state.Document);

            // The renderer is called only after the list is complete, so it always sees every
            // outlined topic.
            rendererObject.PreRender(this);
        }

        /// <exclude />
        private void TocRecursorPreRecurseItem(object sender, PreRecurseEventArgs<DocumentObject> e)
        {
            if (e.Item is Topic)
            {
                Topic item = (e.Item as Topic);

                // Topics that are not outlined are left out of the list, but their children are
                // still visited unless the next check skips them.
                if (item.IsOutlined)
                    _topicList.Add(item);

                // Skipping children hides every nested topic from the list, even outlined ones,
                // while the topic itself may still be listed.
                if (!item.IncludeChildrenInToc)
                    e.SkipChildren = true;
            }
        }
    }
}
