namespace App.Support
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using GarbeNix.DocumentGen;
    using GarbeNix.DocumentGen.Renderers;

    /// <summary>
    /// Distributes the topics of a document across pages and assigns their outline numbers.
    /// </summary>
    internal class PageAssigner
    {
        /// <summary>
        /// The page currently receiving topics.
        /// </summary>
        private DocumentPage _currentPage;

        /// <summary>
        /// The pages built so far.
        /// </summary>
        private List<DocumentPage> _pages;

        /// <summary>
        /// Starts a new page and makes it the current page.
        /// </summary>
        internal void NewPage()
        {
            // Pages are numbered from one in creation order; the first page gets 1.
            this._currentPage = new DocumentPage(this._pages.Count + 1);
            // The new page becomes current, so every topic assigned after this lands on it until
            // the next page starts.
            this._pages.Add(this._currentPage);
        }

        /// <summary>
        /// Builds the pages of the specified document.
        /// </summary>
        /// <param name="document">The document.</param>
        /// <returns>The pages holding the document's topics.</returns>
        /// <exception cref="ArgumentNullException">The <paramref name="document"/> parameter is <c>null</c>.</exception>
        internal List<DocumentPage> BuildPages(Document document)
        {
            // This method must run before any page is added, because NewPage reads the list that
            // is created here.
            if (document == null)
            {
                throw new ArgumentNullException("document");
            }

            // A fresh list and no current page on each call, so the first topic always opens a
            // page in the returned list.
            this._pages = new List<DocumentPage>();
            this._currentPage = null;

            // An empty topic list yields an empty page list.
            for (var index = 0; index < document.TopicList.Count; index++)
            {
                var topic = document.TopicList[index];

                // Top-level topics are numbered from one
                topic.IndexString = (index + 1).ToString(CultureInfo.InvariantCulture);
                // Depth 1 marks a top-level topic; children are one level deeper than their
                // parent.
                topic.IndexDepth = 1;

                // Top-level topics and all their descendants are placed in document order, so
                // pages follow a preorder walk.
                this.AssignPages(topic);
            }

            return this._pages;
        }

        /// <summary>
        /// Places the topic and its subtopics on pages, numbering the subtopics below their parent.
        /// </summary>
        /// <param name="topic">The topic.</param>
        private void AssignPages(Topic topic)
        {
            // A new page starts when the topic asks for one or when no page exists yet, so the
            // first topic always opens a page.
            if (topic.IsNewPageTopic || this._currentPage == null)
            {
                this.NewPage();
            }

            if (this._currentPage == null)
            {
                return;
            }

            // The topic is added before its children, so a parent precedes its subtopics on the
            // same page unless a child forces a new page.
            this._currentPage.Add(topic);

            // The parent's number becomes the child's prefix: the second child of topic "3.1" is
            // numbered "3.1.2".
            var prefix = topic.IndexString + ".";
            var depth = topic.IndexDepth + 1;
            IList<Topic> children = topic.TopicList;

            // A null child list is treated as having no children.
            if (children != null)
            {
                for (var index = 0; index < children.Count; index++)
                {
                    var child = children[index];
                    // Children are numbered from one within each parent, and these numbers are
                    // overwritten on every pagination.
                    child.IndexString = prefix + (index + 1).ToString(CultureInfo.InvariantCulture);
                    child.IndexDepth = depth;

                    this.AssignPages(child);
                }
            }
        }
    }
}
