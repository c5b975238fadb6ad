using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using App.Support;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Represents a topic element in a document.
    /// </summary>
    public class Topic : DocumentObject
    {
        private string _relativePath;
        private List<Topic> _topicList;
        private string _indexString;
        private DocumentPage _pageObject;
        private object _tag;
        private string _title;
        private TopicImage _topicImage;

        /// <summary>
        /// Initializes a new instance of the <see cref="Topic"/> class.
        /// </summary>
        public Topic()
            : this(string.Empty, false, true)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Topic"/> class.
        /// </summary>
        /// <param name="title">
        /// The title.
        /// </param>
        public Topic(string title)
            : this(title, false, true)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Topic"/> class.
        /// </summary>
        /// <param name="title">
        /// The title.
        /// </param>
        /// <param name="isNewPageTopic">
        /// if set to <c>true</c> [is new page topic].
        /// </param>
        public Topic(string title, bool isNewPageTopic)
            : this(title, isNewPageTopic, true)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Topic"/> class.
        /// </summary>
        /// <param name="title">
        /// The title.
        /// </param>
        /// <param name="isNewPageTopic">
        /// if set to <c>true</c> [is new page topic].
        /// </param>
        /// <param name="isOutlined">
        /// if set to <c>true</c> [is outlined topic].
        /// </param>
        public Topic(string title, bool isNewPageTopic, bool isOutlined)
        {
            // Children default to being listed, so nested topics appear unless this is turned off.
            this.IncludeChildrenInToc = true;
            this.Title = title;
            this.IsNewPageTopic = isNewPageTopic;
            this.IsOutlined = isOutlined;
        }

        /// <summary>
        /// Gets or sets a value indicating whether to include children [in the toc].
        /// </summary>
        /// <value>
        /// <c>true</c> if [include children in toc]; otherwise, <c>false</c>.
        /// </value>
        public bool IncludeChildrenInToc { get; set; }

        /// <summary>
        /// Gets the index depth.
        /// </summary>
        /// <value>
        /// The index depth.
        /// </value>
        public int IndexDepth { get; internal set; }

        /// <summary>
        /// Gets or sets the index string.
        /// </summary>
        /// <value>
        /// The index string.
        /// </value>
        public string IndexString
        {
            get { return _indexString; }
            // Set only inside the library, so callers cannot change the numbering the document
            // gives.
            internal set { _indexString = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [is new page topic].
        /// </summary>
        /// <value>
        /// <c>true</c> if [is new page topic]; otherwise, <c>false</c>.
        /// </value>
        public bool IsNewPageTopic { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="Topic"/> is outlined.
        /// </summary>
        /// <value>
        /// <c>true</c> if outlined; otherwise, <c>false</c>.
        /// </value>
        public bool IsOutlined { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is structural.
        /// </summary>
        public bool IsStructural { get; set; }

        /// <summary>
        /// Specifies what type of object the current <see cref="DocumentObject"/> is.
        /// </summary>
        public override DocumentObjectType ObjectType
        {
            get { return DocumentObjectType.Topic; }
        }

        /// <summary>
        /// Gets or sets the page object.
        /// </summary>
        /// <value>
        /// The page object.
        /// </value>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Specific type sub-class.")]
        public DocumentPage PageObject
        {
            get { return _pageObject; }
            set { _pageObject = value; }
        }

        /// <summary>
        /// Gets the path element's name.
        /// </summary>
        /// <value>
        /// The name of the path element.
        /// </value>
        public override string PathElementName
        {
            // The title names the topic's path element, so two sibling topics with the same title
            // produce the same element name.
            get { return Title; }
        }

        /// <summary>
        /// Gets or sets the relative path.
        /// </summary>
        /// <value>
        /// The relative path.
        /// </value>
        public string RelativePath
        {
            get
            {
                return _relativePath;
            }

            set
            {
                // Assigning null is ignored and keeps the previous path; it never clears it.
                if (value != null)
                {
                    // Forward slashes are turned into backslashes so the rest of the cleanup only
                    // deals with one separator.
                    string path = value.Replace("/", "\\");

                    // Leading separators are stripped to make the path relative, but one is kept
                    // if it is the whole string; "\\\\docs" becomes "docs".
                    while (path.StartsWith("\\", StringComparison.Ordinal))
                    {
                        if (path.Length <= 1)
                        {
                            break;
                        }
                        else
                        {
                            path = path.Substring(1);
                        }
                    }

                    // Doubled separators are collapsed repeatedly, so "a\\\\\\b" becomes "a\\b"; a
                    // value of two characters or fewer is left alone.
                    while (path.Contains("\\\\") && path.Length > 2)
                    {
                        path = path.Replace("\\\\", "\\");
                    }

                    // The stored path always ends in one separator; "docs/api" is stored as
                    // "docs\\api\\".
                    if (path.EndsWith("\\", StringComparison.Ordinal))
                        _relativePath = path;
                    else
                        _relativePath = path + "\\";
                }
            }
        }

        /// <summary>
        /// Gets or sets the tag.
        /// </summary>
        /// <value>
        /// The tag.
        /// </value>
        public object Tag
        {
            get { return _tag; }
            set { _tag = value; }
        }

        /// <summary>
        /// Gets or sets the title.
        /// </summary>
        /// <value>
        /// The title.
        /// </value>
        public string Title
        {
            get { return _title; }
            set { _title = value; }
        }

        /// <summary>
        /// Gets or sets the topic image.
        /// </summary>
        /// <value>
        /// The topic image.
        /// </value>
        public TopicImage TopicImage
        {
            get { return _topicImage; }
            set { _topicImage = value; }
        }

        /// <summary>
        /// Gets the topic list.
        /// </summary>
        /// <value>
        /// The topic list.
        /// </value>
        public IList<Topic> TopicList
        {
            get { return this._topicList; }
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
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="document"/> is null.</para> 
        /// </exception>
        public override bool ItemIsAValidChild(DocumentObject document)
        {
            if (document == null)
                throw new ArgumentNullException("document");

            return
                Topic._validTopicChildObjectTypes.Contains(document.ObjectType);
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
            rendererObject.PreRender(this);
        }

        /// <summary>
        /// Called when a topic is added.
        /// </summary>
        /// <param name="topic">
        /// The topic.
        /// </param>
        protected override void AddTopic(Topic topic)
        {
            // Null topics and topics that are not outlined are ignored, so this list only holds
            // outlined direct additions.
            if ((topic != null) && (topic.IsOutlined))
            {
                // The list is created on the first outlined topic; until then TopicList returns
                // null rather than an empty list.
                if (_topicList == null)
                    _topicList = new List<Topic>();

                _topicList.Add(topic);
            }
        }

        /// <summary>
        /// Topics may nest other topics and contents lists; table rows and cells must go inside a
        /// table instead.
        /// </summary>
        private static readonly ObjectTypeSet _validTopicChildObjectTypes = new ObjectTypeSet
            {
                DocumentObjectType.CodeSegment,
                DocumentObjectType.Header,
                DocumentObjectType.Image,
                DocumentObjectType.List,
                DocumentObjectType.Paragraph,
                DocumentObjectType.Table,
                DocumentObjectType.TableOfContents,
                DocumentObjectType.Topic,
                DocumentObjectType.TopicLink,
                DocumentObjectType.Placeholder
            };
    }
}
