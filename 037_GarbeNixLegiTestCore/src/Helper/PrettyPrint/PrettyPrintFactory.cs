using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.Core.Helper.PrettyPrint
{
    /// <summary>
    /// Factory object, it returns the correct IPrettyPrint concrete type.
    /// </summary>
    public static class PrettyPrintFactory
    {
        /// <summary>
        /// Returns an object based on the above interfaces IPrettyPrint Type.
        /// </summary>
        /// <param name="type">PrettyPrintEnum</param>
        /// <returns></returns>
        public static IPrettyPrint GetPrettyFormat(PrettyPrintTypeEnum type)
        {
            // Xml is also the fallback: any value not defined in the enum gets the XML formatter,
            // never null.
            switch (type)
            {
                case PrettyPrintTypeEnum.Json:
                    return new JsonPrettyPrint();

                case PrettyPrintTypeEnum.Xml:
                default:
                    return new XmlPrettyPrint();
            }
        }

        /// <summary>
        /// Defines Enum for Pretty Print Types.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue")]
        public enum PrettyPrintTypeEnum
        {
            /// <summary>
            /// Json Type
            /// </summary>
            Json = 1,

            /// <summary>
            /// Xml Format
            /// </summary>
            Xml = 2
        }
    }
}
