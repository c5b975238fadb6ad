/*
 * Represents one completion list entry: the displayed text, an image index, an optional
 * description, a tag, a priority flag, and the text to insert before and after the caret. Every
 * shorter constructor chains down to the full constructor. Along the way the pre-text defaults to
 * the display text, and the post-text and tag default to null. The description and image providers
 * are not stored; a new provider is built each time one is read.
 */
namespace GarbeNix.SqlEditor.IntelliPrompt
{
    using System.Diagnostics.CodeAnalysis;

    using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;

    using GarbeNix.SqlEditor.Helper;
    using GarbeNix.SqlEditor.IntelliPrompt.Completion;

    public class IntelliPromptMemberListItem : ISqlCompletionItem
    {
        /// <summary>
        /// For example, ("Orders", 3) yields display text and pre-text "Orders", a null
        /// description, post-text and tag, and a priority of false.
        /// </summary>
        public IntelliPromptMemberListItem(string text, int imageIndex)
            : this(text, imageIndex, null)
        {
        }

        public IntelliPromptMemberListItem(string text, int imageIndex, string description)
            : this(text, imageIndex, description, text, null)
        {
        }

        /// <summary>
        /// Passes null post-text and tag explicitly so the priority flag can be given; pre-text
        /// still falls back to the display text.
        /// </summary>
        public IntelliPromptMemberListItem(string text, int imageIndex, string description, bool isHighPriority)
            : this(text, imageIndex, description, text, null, null, isHighPriority)
        {
        }

        /// <summary>
        /// Inserts the given text before the caret and nothing after it.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "PreText", Justification="Is correct.")]
        public IntelliPromptMemberListItem(string text, int imageIndex, string description, string autoCompletePreText)
            : this(text, imageIndex, description, autoCompletePreText, null)
        {
        }

        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "PreText", Justification="Is correct.")]
        public IntelliPromptMemberListItem(string text, int imageIndex, string description, string autoCompletePreText, string autoCompletePostText)
            : this(text, imageIndex, description, autoCompletePreText, autoCompletePostText, null, false)
        {
        }

        /// <summary>
        /// This is the only constructor that assigns state, and it checks none of its arguments, so
        /// null text or descriptions are stored as given.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "PreText", Justification="Is correct.")]
        public IntelliPromptMemberListItem(string text, int imageIndex, string description, string autoCompletePreText, string autoCompletePostText, object tag, bool isHighPriority = false)
        {
            this.ImageIndex = imageIndex;
            this.Description = description;
            this.Text = text;
            this.AutoCompletePreText = autoCompletePreText;
            this.AutoCompletePostText = autoCompletePostText;
            this.Tag = tag;
            this.IsHighPriority = isHighPriority;
        }

        /// <summary>
        /// Apart from Tag, this is the only property with a public setter, so priority can change
        /// after construction.
        /// </summary>
        public bool IsHighPriority { get; set; }

        public string AutoCompletePostText { get; private set; }

        public string AutoCompletePreText { get; private set; }

        /// <summary>
        /// A null, empty or whitespace-only description gives null, so no description content
        /// appears; otherwise each read creates a fresh provider from the description text.
        /// </summary>
        public IContentProvider DescriptionProvider
        {
            get
            {
                if (string.IsNullOrWhiteSpace(this.Description))
                {
                    return null;
                }

                return ContentProviderFactory.CreateContentProvider(this.Description);
            }
        }

        public IImageSourceProvider ImageSourceProvider
        {
            get
            {
                // Each read wraps the deferred image for ImageIndex in a new provider instead of
                // caching it.
                return new DeferredImageSourceProvider(SqlImageHelper.GetDeferredImage(this.ImageIndex));
            }
        }

        public object Tag { get; set; }

        public string Text { get; private set; }

        /// <summary>
        /// ImageIndex and Description are get-only, so only the constructor can set them.
        /// </summary>
        public int ImageIndex { get; }

        public string Description { get; }
    }
}
