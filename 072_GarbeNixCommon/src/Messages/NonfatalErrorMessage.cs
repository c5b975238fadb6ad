/*
 * Message holding three strings, stored unchecked. The constructor takes them in title, content,
 * caption order.
 */
namespace GarbeNix.Common.Messages
{
    public class NonfatalErrorMessage
    {
        public NonfatalErrorMessage(string title, string content, string caption)
        {
            this.Title = title;
            this.Content = content;
            this.Caption = caption;
        }

        public string Caption { get; private set; }

        public string Content { get; private set; }

        public string Title { get; private set; }
    }
}
