using System.Drawing;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// The large and small icon of a topic; the repeat keys let renderers store each image once.
    /// </summary>
    public class TopicImage
    {
        public TopicImage(Image largeImage, Image smallImage, string repeatKey)
        {
            this.LargeImage = largeImage;
            this.SmallImage = smallImage;
            this.LargeRepeatKey = repeatKey + ".Large";
            this.SmallRepeatKey = repeatKey + ".Small";
        }

        public Image LargeImage { get; private set; }

        public string LargeRepeatKey { get; private set; }

        public Image SmallImage { get; private set; }

        public string SmallRepeatKey { get; private set; }
    }
}
