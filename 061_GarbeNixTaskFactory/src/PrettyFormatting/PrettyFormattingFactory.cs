/*
 * Maps a format enum value to its IPrettyFormat implementation, creating a new instance on every
 * call.
 */
namespace GarbeNix.TaskFactory.PrettyFormatting
{
    public class PrettyFormattingFactory
    {
        public enum PrettyFormatTypeEnum
        {
            Json = 1,
            Xml = 2,
        }

        public static IPrettyFormat GetPrettyFormat(PrettyFormatTypeEnum type)
        {
            switch (type)
            {
                case PrettyFormatTypeEnum.Json:
                    return new JsonPrettyFormatting();

                case PrettyFormatTypeEnum.Xml:
                    return new XmlPrettyFormatting();

                // Any value outside the enum, including the default 0, falls back to the XML
                // formatter.
                default:
                    return new XmlPrettyFormatting();

            }
        }
    }
}
