using System;
using System.Collections.Generic;
using System.Linq;
using App.Support;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// The root of a document: holds the top-level topics and the pages they are placed on.
    /// </summary>
    public class Document : DocumentObject
    {
        private readonly List<Topic> _topicList = new List<Topic>();
        private List<DocumentPage> _pages = new List<DocumentPage>();

        public Document(string title)
        {
            this.Title = title;
        }

        public override DocumentObjectType ObjectType
        {
            get { return DocumentObjectType.Document; }
        }

        /// <summary>
        /// Gets the pages built by the last <see cref="Repaginate"/>.
        /// </summary>
        public IEnumerable<DocumentPage> Pages
        {
            get { return _pages; }
        }

        public string Title { get; set; }

        /// <summary>
        /// Gets the outlined top-level topics, in the order they were added.
        /// </summary>
        public IList<Topic> TopicList
        {
            get { return _topicList; }
        }

        /// <summary>
        /// A document holds topics only.
        /// </summary>
        public override bool ItemIsAValidChild(DocumentObject document)
        {
            if (document == null)
                throw new ArgumentNullException("document");

            return document.ObjectType == DocumentObjectType.Topic;
        }

        /// <summary>
        /// Places the topics on pages and numbers them again.
        /// </summary>
        public void Repaginate()
        {
            _pages = new PageAssigner().BuildPages(this);
        }

        /// <summary>
        /// Counts the topics of the whole document, nested ones included.
        /// </summary>
        public int TopicCount()
        {
            return CountTopics(this);
        }

        internal override void PostRender(IRenderer rendererObject, RenderState state)
        {
        }

        internal override void PreRender(IRenderer rendererObject, RenderState state)
        {
        }

        protected override void AddTopic(Topic topic)
        {
            if (topic.IsOutlined)
                _topicList.Add(topic);
        }

        private static int CountTopics(DocumentObject parent)
        {
            return parent.OfType<Topic>().Sum(x => 1 + CountTopics(x));
        }
    }
}
