using System.Diagnostics.CodeAnalysis;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Represents a link to another topic.
    /// </summary>
    public class TopicLink : DocumentObject
    {
        private Topic _topic;
        private string _text;

        /// <summary>
        /// Initializes a new instance of the <see cref="TopicLink"/> class.
        /// </summary>
        /// <param name="targetObject">
        /// The target object.
        /// </param>
        public TopicLink(Topic targetObject)
            : this(targetObject != null ? targetObject.Title : string.Empty, targetObject)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TopicLink"/> class.
        /// </summary>
        /// <param name="text">
        /// The text.
        /// </param>
        /// <param name="targetObject">
        /// The target object.
        /// </param>
        public TopicLink(string text, Topic targetObject)
        {
            // The text is copied now, so renaming the target topic later does not change this
            // link's text.
            this.Text = text;
            // A null target is accepted here; nothing in this class checks that the link points
            // somewhere.
            this.TargetObject = targetObject;
        }

        /// <summary>
        /// Specifies what type of object the current <see cref="DocumentObject"/> is.
        /// </summary>
        public override DocumentObjectType ObjectType
        {
            get { return DocumentObjectType.TopicLink; }
        }

        /// <summary>
        /// Gets or sets the target object.
        /// </summary>
        /// <value>
        /// The target object.
        /// </value>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Specific type sub-class.")]
        public Topic TargetObject
        {
            get { return _topic; }
            set { _topic = value; }
        }

        /// <summary>
        /// Gets or sets the text.
        /// </summary>
        /// <value>
        /// The text.
        /// </value>
        public string Text
        {
            get { return _text; }
            set { _text = value; }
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
            // A link is a leaf and never holds child objects.
            return false;
        }

        internal override void PostRender(
            IRenderer rendererObject,
            RenderState state)
        {
            rendererObject.PostRender(this);
        }

        /// <summary>
        /// The link has no children, so both passes are just the renderer's hooks for this object.
        /// </summary>
        internal override void PreRender(
            IRenderer rendererObject,
            RenderState state)
        {
            rendererObject.PreRender(this);
        }
    }
}
