/*
 * Holds one search term string in a settable property.
 */
namespace GarbeNix.DocxPressConnector.TransferObjects
{
    public class SearchTermContainer
    {
        public string SearchTerm { get; set; }
    }
}
