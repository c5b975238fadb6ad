/*
 * Holds the SSIS namespace URI that the serialization attribute mappings share.
 */
namespace GarbeNix.Common.Providers.Ssis2017.Serialization {
    public class XmlNamespaces {
        public const string Ssis = "www.microsoft.com/SqlServer/SSIS";
    }
}
